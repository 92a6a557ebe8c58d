''' <summary>
''' Parses a DDX result string and builds a three-level tree from it: main elements, their
''' sub-elements, and LAV machining entries hung under the ordinary sub-element read just before
''' them. The constructor runs three passes in a fixed order. First the tree is built from
''' DDX_ResultParser nodes, then each node gets its tipo, ddxID and descBreve from its name, and
''' then T_ pieces are moved under the element their R property points to. That last pass finds its
''' targets by ddxID, so it only works after the naming pass. The public getters then filter the
''' tree by type, look nodes up by ddxID, and turn LAV entries into rowLavorazione rows. The nested
''' DDXElementoSerramento reads its properties as "en"-culture decimals and builds Bordo outlines
''' either from a GEOM property or from its F/L/H values.
''' </summary>
Public Class DDX_StrutturaSerramento
    ''' <summary>
    ''' Top level of the tree, one entry per main parser node in parser order; each entry's
    ''' listaElementi holds sub-elements, whose own listaElementi hold LAV entries and, after
    ''' ImpostaTronchetti, the moved T_ pieces.
    ''' </summary>
    Private _StrutturaSer As List(Of DDXElementoSerramento)
    ''' <summary>
    ''' Kept for the object's lifetime but only read while inizializzaStruttura builds the tree.
    ''' </summary>
    Private _parser As DDX_ResultParser

    ''' <summary>
    ''' Property names passed to getValoreProprieta_ByNome, which matches them case-insensitively.
    ''' pFORMA ("R") is read in this file as the name of another element (tronchetto target,
    ''' intersected element), while the shape itself is read from "F" by getForma.
    ''' </summary>
    Private Const pFORMA As String = "R"
    Private Const pLUNGHEZZA As String = "L"
    Private Const pALTEZZA As String = "H"
    Private Const pLUNGHEZZA_GREZZO As String = "LG"
    Private Const pSEZIONE As String = "SZ"
    Private Const pSEZIONE_GREZZO As String = "SZG"
    Private Const pSPESSORE As String = "TH"

    ''' <summary>
    ''' Everything is computed once here; there is no way to reload a different string into the same
    ''' instance.
    ''' </summary>
    Public Sub New(stringaDaElaborare As String)
        _StrutturaSer = New List(Of DDXElementoSerramento)
        _parser = New DDX_ResultParser(stringaDaElaborare)
        ' The order of these three calls is required: ddxIDs do not exist until
        ' impostaNomenclaturaDDX runs, and ImpostaTronchetti looks its targets up by ddxID.
        inizializzaStruttura()
        impostaNomenclaturaDDX()
        ImpostaTronchetti()
    End Sub


    ''' <summary>
    ''' Rebuilds _StrutturaSer from the parser's main nodes. Each sub-node is handled in one of
    ''' three ways. A sub-node whose name occurs inside the main name lends its properties to the
    ''' main element. A LAV sub-node is attached to the most recent ordinary sub-element. Anything
    ''' else becomes a new sub-element.
    ''' </summary>
    Private Sub inizializzaStruttura()
        Dim elemSup As DDXElementoSerramento
        Dim elemSub As New DDXElementoSerramento
        ' Clearing first means a second call rebuilds the tree instead of appending duplicates of
        ' every main element.
        _StrutturaSer.Clear()
        For Each NodoPrinc As DDX_ResultParser.NodoPrincipale In _parser.getLista_ElementiPrincipali
            elemSup = New DDXElementoSerramento
            elemSup.nomeDaDDX = NodoPrinc.nomeDaDDX
            For Each SubNodo As DDX_ResultParser.SubNodo In NodoPrinc.listaSubNodi
                ' String.Contains is case-sensitive. Example: main node "TELAIO" with a sub-node
                ' "TELAIO" makes the sub-node's list the main element's property list. If several
                ' sub-nodes match, the last one assigned wins, since the list is replaced rather
                ' than merged.
                If elemSup.nomeDaDDX.Contains(SubNodo.nomeDaDDX) Then 'hack x bordi che hanno nel nome del SubNode e DDXPrinc.

                    'se contieni il nome del subnodo devo attribuire le sue proprietà al DDXPrinc
                    elemSup.listaProprieta = SubNodo.listaProprieta
                ElseIf SubNodo.nomeDaDDX.StartsWith("LAV") AndAlso Not IsNothing(elemSub) Then
                    'se sono una lavorazione me associo al precedente elemento in quanto sono una lavorazione relativa.
                    Dim lavorazione As New DDXElementoSerramento
                    ' parent records the main element's name even though the LAV entry is stored
                    ' one level deeper, under elemSub.
                    lavorazione.parent = elemSup.nomeDaDDX
                    lavorazione.nomeDaDDX = SubNodo.nomeDaDDX
                    lavorazione.listaProprieta = SubNodo.listaProprieta
                    elemSub.listaElementi.Add(lavorazione)
                Else
                    ' This new sub-element becomes the target for any LAV sub-nodes that follow
                    ' it.
                    elemSub = New DDXElementoSerramento
                    elemSub.parent = elemSup.nomeDaDDX
                    elemSub.nomeDaDDX = SubNodo.nomeDaDDX
                    ' The parser's property list is assigned by reference, so the element and the
                    ' parser node share the same List object.
                    elemSub.listaProprieta = SubNodo.listaProprieta
                    'if it's not a lavorazione.
                    elemSup.listaElementi.Add(elemSub)
                End If
            Next

            'add the elemento Principale to the list. 
            _StrutturaSer.Add(elemSup)
        Next

    End Sub

    ''' <summary>
    ''' Moves each T_ sub-element under the element whose ddxID is "&lt;main name&gt;_&lt;value of
    ''' R&gt;". Example: under main "ANTA1", a sub "T_1" with R = "MONTANTE_SX" is appended to the
    ''' children of ddxID "ANTA1_MONTANTE_SX". If no element has that ddxID, the lookup returns
    ''' Nothing and the Add throws NullReferenceException out of the constructor.
    ''' </summary>
    Private Sub ImpostaTronchetti()
        Dim IDTronchetto As String = ""
        For Each NodoPrinc As DDXElementoSerramento In _StrutturaSer
            For Each NodoSub As DDXElementoSerramento In NodoPrinc.listaElementi
                If NodoSub.nomeDaDDX.StartsWith("T_") Then
                    ' Read fresh for every T_ node, so the value from the previous node is never
                    ' reused.
                    IDTronchetto = NodoSub.getValoreProprieta_ByNome(pFORMA)

                    'l'ID giusto per trovare il montante x merge tronchetto è il nome tronchetto.ID runq il quello del tronchetto è il ruolo. 
                    getElemento_ByDdxID(NodoPrinc.nomeDaDDX & "_" & IDTronchetto).listaElementi.Add(NodoSub)
                End If
            Next
            ' Removal happens after the inner For Each has finished, because removing from
            ' listaElementi while enumerating it would throw InvalidOperationException; the moved
            ' pieces stay reachable through their new parent.
            NodoPrinc.listaElementi.RemoveAll(Function(e) e.nomeDaDDX.StartsWith("T_"))
        Next
    End Sub

    ''' <summary>
    ''' Shared so that the nested element class can use the same test. True for MONTANTE,
    ''' MONTANTINO, TRAVERSO, TRAVERSINO, ZOCCOLO and CENTRALE. VETRO, LUCE, LAVORAZIONE, NON_DEF
    ''' and the remaining enum values give False.
    ''' </summary>
    Private Shared Function isBarraDiLegno(TipoElemento As TipoElementoDDX)
        'il montante in realtà andrà a sostituire il centrale. 
        If TipoElemento = TipoElementoDDX.MONTANTE _
            OrElse TipoElemento = TipoElementoDDX.MONTANTE _
            OrElse TipoElemento = TipoElementoDDX.MONTANTINO _
            OrElse TipoElemento = TipoElementoDDX.TRAVERSO _
            OrElse TipoElemento = TipoElementoDDX.TRAVERSINO _
            OrElse TipoElemento = TipoElementoDDX.ZOCCOLO _
            OrElse TipoElemento = TipoElementoDDX.CENTRALE Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a tab-indented text dump of the whole tree. Each main element is shown by nomeDaDDX
    ''' and type with its properties. Each sub-element is shown by ddxID, type and parent with its
    ''' properties. Third-level children follow one step deeper, and a blank line separates each
    ''' block.
    ''' </summary>
    Public Function getStringaStruttura_ConNomiDdxID() As String
        Dim output As String = ""
        For Each elemPrinc As DDXElementoSerramento In _StrutturaSer

            ' tipo.ToString gives the enum member name, e.g. "[ANTA]", and "[NON_DEF]" for
            ' unrecognised names.
            output = output & elemPrinc.nomeDaDDX & vbTab & vbTab & "[" & elemPrinc.tipo.ToString & "]" & vbNewLine
            For Each prop As DDX_ResultParser.ProprietaElemento In elemPrinc.listaProprieta
                output = output & vbTab & prop.nomeDaDDX & " = " & prop.valore & vbNewLine
            Next
            'a capo
            output = output & vbNewLine

            For Each elemSub As DDXElementoSerramento In elemPrinc.listaElementi
                output = output & vbTab & elemSub.ddxID & vbTab & vbTab & "[" & elemSub.tipo.ToString & "]" & vbNewLine
                output = output & vbTab & "Rif. Padre: " & elemSub.parent & vbNewLine
                For Each prop As DDX_ResultParser.ProprietaElemento In elemSub.listaProprieta
                    output = output & vbTab & vbTab & prop.nomeDaDDX & " = " & prop.valore & vbNewLine
                Next
                ' The third level holds LAV entries and any T_ pieces moved there by
                ' ImpostaTronchetti, so both appear in this block.
                If elemSub.listaElementi.Count > 0 Then
                    'se ci sono lavorazioni:
                    'a capo
                    output = output & vbNewLine
                    For Each Lavorazione As DDXElementoSerramento In elemSub.listaElementi
                        output = output & vbTab & vbTab & Lavorazione.ddxID & vbTab & vbTab & "[" & Lavorazione.tipo.ToString & "]" & vbNewLine
                        For Each prop As DDX_ResultParser.ProprietaElemento In Lavorazione.listaProprieta
                            output = output & vbTab & vbTab & vbTab & vbTab & prop.nomeDaDDX & " = " & prop.valore & vbNewLine
                        Next
                    Next
                End If
                'a capo
                output = output & vbNewLine
            Next
        Next
        Return output
    End Function

    ''' <summary>
    ''' Names main elements before their children because impostaTipo_e_DdxID_sub builds descBreve
    ''' from the parent's descBreve. LAV children are named against their sub-element, so they get
    ''' that sub-element's name as prefix. Example: main "ANTA1", sub "MONTANTE_SX", LAV "LAV1" give
    ''' the IDs "ANTA1_MONTANTE_SX" and "MONTANTE_SX_LAV1". T_ pieces are still sub-elements at this
    ''' point and are named NON_DEF with the main prefix.
    ''' </summary>
    Private Sub impostaNomenclaturaDDX()
        'nomenclatura degli elementi chiave. 
        For Each ElementoPrinc As DDXElementoSerramento In _StrutturaSer
            impostaTipo_e_DdxID_princ(ElementoPrinc)
            'imposta ddxID e Tipo sottoNodi
            For Each elemSub As DDXElementoSerramento In ElementoPrinc.listaElementi
                impostaTipo_e_DdxID_sub(elemSub, ElementoPrinc)
                If elemSub.listaElementi.Count > 0 Then
                    'se ci sono lavorazioni:
                    For Each Lavorazione As DDXElementoSerramento In elemSub.listaElementi
                        impostaTipo_e_DdxID_sub(Lavorazione, elemSub)
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Type is chosen by name prefix, checked in the order ANTA, TELAIO, FORO. ddxID always equals
    ''' nomeDaDDX for main elements, which is why getTelaioPrincipale and getForo can look them up
    ''' by the bare enum name.
    ''' </summary>
    Private Sub impostaTipo_e_DdxID_princ(nodo As DDXElementoSerramento)
        If nodo.nomeDaDDX.StartsWith("ANTA") Then
            nodo.tipo = TipoElementoDDX.ANTA
            nodo.ddxID = nodo.nomeDaDDX
            nodo.descBreve = "ant"
        ElseIf nodo.nomeDaDDX.StartsWith("TELAIO") Then
            nodo.tipo = TipoElementoDDX.TELAIO
            nodo.ddxID = nodo.nomeDaDDX
            nodo.descBreve = "tel"
        ElseIf nodo.nomeDaDDX.StartsWith("FORO") Then
            nodo.tipo = TipoElementoDDX.FORO
            nodo.ddxID = nodo.nomeDaDDX
            nodo.descBreve = nodo.nomeDaDDX
        Else
            nodo.tipo = TipoElementoDDX.NON_DEF
            nodo.ddxID = nodo.nomeDaDDX
            nodo.descBreve = nodo.nomeDaDDX
        End If

    End Sub
    ''' <summary>
    ''' Sets ddxID to "&lt;parent name&gt;_&lt;own name&gt;" and picks the type by prefix. LAV, LUCE
    ''' and unrecognised names leave descBreve unset. ZOCCOLO and CENTRALE get a fixed descBreve
    ''' without the parent's prefix, while the other bar types and VETRO prefix it, e.g. "ant_mont".
    ''' </summary>
    Private Sub impostaTipo_e_DdxID_sub(subNodo As DDXElementoSerramento, nodoPrinc As DDXElementoSerramento)
        ' Example: parent "ANTA1", sub "VETRO" gives ddxID "ANTA1_VETRO", the form
        ' ImpostaTronchetti and getElemento_ByDdxID look for.
        subNodo.ddxID = nodoPrinc.nomeDaDDX & "_" & subNodo.nomeDaDDX

        If subNodo.nomeDaDDX.StartsWith("LAV") Then
            'le lavorazioni dovranno occupare stesso livello. 
            subNodo.tipo = TipoElementoDDX.LAVORAZIONE

        ElseIf subNodo.nomeDaDDX.StartsWith("LUCE") Then
            subNodo.tipo = TipoElementoDDX.LUCE
            'a questo punto l'ho elaborato.

        ElseIf subNodo.nomeDaDDX.StartsWith("VETRO") Then
            subNodo.tipo = TipoElementoDDX.VETRO
            subNodo.descBreve = nodoPrinc.descBreve & "_vet"
        ElseIf subNodo.nomeDaDDX.StartsWith("MONTANTE") Then
            subNodo.tipo = TipoElementoDDX.MONTANTE
            subNodo.descBreve = nodoPrinc.descBreve & "_mont"
        ElseIf subNodo.nomeDaDDX.StartsWith("TRAVERSO") Then
            subNodo.tipo = TipoElementoDDX.TRAVERSO
            subNodo.descBreve = nodoPrinc.descBreve & "_tra"
        ElseIf subNodo.nomeDaDDX.StartsWith("TRAVERSINO") Then
            subNodo.tipo = TipoElementoDDX.TRAVERSINO
            subNodo.descBreve = nodoPrinc.descBreve & "_travc"
        ElseIf subNodo.nomeDaDDX.StartsWith("MONTANTINO") Then
            subNodo.tipo = TipoElementoDDX.MONTANTINO
            subNodo.descBreve = nodoPrinc.descBreve & "_montc"
        ElseIf subNodo.nomeDaDDX.StartsWith("ZOCCOLO") Then
            subNodo.tipo = TipoElementoDDX.ZOCCOLO
            subNodo.descBreve = "_zoc"
        ElseIf subNodo.nomeDaDDX.StartsWith("CENTRALE") Then
            subNodo.tipo = TipoElementoDDX.CENTRALE
            subNodo.descBreve = "_div"
        Else
            subNodo.tipo = TipoElementoDDX.NON_DEF

        End If
    End Sub

    ''' <summary>
    ''' Searches only the main elements and their direct children, not the third level. The
    ''' comparison is case-insensitive and the first match in tree order wins. No match returns
    ''' Nothing, not an exception. A Nothing argument raises inside the Try and comes out as an
    ''' Exception carrying the "Non è stato trovato" message.
    ''' </summary>
    Public Function getElemento_ByDdxID(ddxID As String) As DDXElementoSerramento
        Try
            For Each elemNodoPrinc As DDXElementoSerramento In _StrutturaSer
                ' Elements with no ddxID are skipped instead of compared.
                If Not String.IsNullOrEmpty(elemNodoPrinc.ddxID) Then
                    If elemNodoPrinc.ddxID.ToUpper = ddxID.ToUpper Then
                        Return elemNodoPrinc
                    End If
                End If

                For Each SubNodo As DDXElementoSerramento In elemNodoPrinc.listaElementi
                    If Not String.IsNullOrEmpty(SubNodo.ddxID) Then
                        If SubNodo.ddxID.ToUpper = ddxID.ToUpper Then
                            Return SubNodo
                        End If
                    End If

                Next
            Next
        Catch ex As Exception
            Throw New Exception("Non è stato trovato: " & ddxID)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns main elements of type ANTA in tree order; the result is a new list, but the elements
    ''' in it are the live tree nodes.
    ''' </summary>
    Public Function getListaAnte() As List(Of DDXElementoSerramento)
        Dim Lista As New List(Of DDXElementoSerramento)
        For Each elem As DDXElementoSerramento In _StrutturaSer
            If elem.tipo = TipoElementoDDX.ANTA Then
                Lista.Add(elem)
            End If
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' Unlike getElemento_ByDdxID this compare is case-sensitive, and only main-level ANTA elements
    ''' are considered.
    ''' </summary>
    Public Function getAnta(ddxID As String) As DDXElementoSerramento
        For Each elem As DDXElementoSerramento In _StrutturaSer
            If elem.tipo = TipoElementoDDX.ANTA AndAlso elem.ddxID = ddxID Then
                Return elem
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects VETRO sub-elements from every main element, keeping only those isVetroOK accepts;
    ''' third-level nodes are not searched.
    ''' </summary>
    Public Function getListaVetri() As List(Of DDXElementoSerramento)
        Dim Lista As New List(Of DDXElementoSerramento)

        For Each elem As DDXElementoSerramento In _StrutturaSer
            For Each SubNodo As DDXElementoSerramento In elem.listaElementi
                If SubNodo.tipo = TipoElementoDDX.VETRO AndAlso isVetroOK(SubNodo) Then
                    Lista.Add(SubNodo)
                End If
            Next
        Next
        Return Lista

    End Function
    ''' <summary>
    ''' Accepts a glass only if its DDX name is at most 7 characters long. Example: "VETRO_1" (7) is
    ''' kept and "VETRO_12" (8) is left out.
    ''' </summary>
    Private Function isVetroOK(vetro As DDXElementoSerramento) As Boolean
        'first byte ha tutto dentro. 
        If vetro.nomeDaDDX.Length > 7 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Gathers bar-type sub-elements (per isBarraDiLegno) from all main elements, whatever the main
    ''' element's type; the nested version restricts this to ANTA and TELAIO.
    ''' </summary>
    Public Function getListaAffiancati() As List(Of DDXElementoSerramento)
        'lavorazione direttamente da DDX? 
        Dim Lista As New List(Of DDXElementoSerramento)
        For Each elem As DDXElementoSerramento In _StrutturaSer
            For Each SubNodo As DDXElementoSerramento In elem.listaElementi
                If isBarraDiLegno(SubNodo.tipo) Then
                    Lista.Add(SubNodo)
                End If
            Next
        Next
        Return Lista
    End Function

    Public Function getListaDivisori() As List(Of DDXElementoSerramento)
        'per vetri.
        Dim Lista As New List(Of DDXElementoSerramento)
        Return Lista
    End Function

    ''' <summary>
    ''' Matches only a main element named exactly "TELAIO" (any case), since main ddxIDs equal their
    ''' names and sub ddxIDs always contain "_"; a frame named "TELAIO1" is not found and Nothing is
    ''' returned.
    ''' </summary>
    Public Function getTelaioPrincipale() As DDXElementoSerramento
        Return getElemento_ByDdxID(TipoElementoDDX.TELAIO.ToString)
    End Function

    ''' <summary>
    ''' Same lookup rule as getTelaioPrincipale, with the key "FORO".
    ''' </summary>
    Public Function getForo() As DDXElementoSerramento
        Return getElemento_ByDdxID(TipoElementoDDX.FORO.ToString)
    End Function

#Region "lavorazioni coppie"
    ''' <summary>
    ''' IDelemPrinc is a ddxID found by getElemento_ByDdxID, while IDelemSec is a plain DDX name
    ''' matched among that element's direct children. Each LAV child of the second element becomes
    ''' one row: R names the intersected sibling, SIDE gives posizione, X and Y the axis and tenon
    ''' offsets, and SZ the section. A missing element on either ID raises NullReferenceException.
    ''' </summary>
    Public Function getLavorazioni(IDelemPrinc As String, IDelemSec As String) As List(Of rowLavorazione)
        ' The "en" culture makes "." the decimal separator whatever the machine locale, so "12.5"
        ' parses as 12.5.
        Dim culture As New System.Globalization.CultureInfo("en")

        Dim lista As New List(Of rowLavorazione)
        Dim elemSub As DDXElementoSerramento
        Dim elemPrinc As DDXElementoSerramento

        elemPrinc = getElemento_ByDdxID(IDelemPrinc)
        elemSub = elemPrinc.getElemento_ByNomeDDX(IDelemSec)

        For Each lavorazione As DDXElementoSerramento In elemSub.getLavorazioni
            Dim RigaLavorazione As New rowLavorazione

            Dim IDelem_intersecato As String = lavorazione.getValoreProprieta_ByNome(pFORMA)
            Dim X As String
            Dim Y As String
            ' Looked up among elemPrinc's children by name; if R is missing or names nothing
            ' there, elemIntersecato is Nothing.
            RigaLavorazione.elemIntersecato = elemPrinc.getElemento_ByNomeDDX(IDelem_intersecato)
            RigaLavorazione.posizione = lavorazione.getValoreProprieta_ByNome("SIDE")

            X = lavorazione.getValoreProprieta_ByNome("X")
            ' Convert.ToDecimal returns 0 for a Nothing string, so a missing X gives 0, while a
            ' non-numeric value throws FormatException and aborts the whole list.
            RigaLavorazione.quotaAsse = Convert.ToDecimal(X, culture)


            Y = lavorazione.getValoreProprieta_ByNome("Y")
            RigaLavorazione.quotaTenone = Convert.ToDecimal(Y, culture)

            'chk sezione.
            Dim sezione As String
            sezione = lavorazione.getValoreProprieta_ByNome(pSEZIONE)
            RigaLavorazione.sezione = Convert.ToDecimal(sezione, culture)

            'impostare Lavorato e intersecato. 
            RigaLavorazione.elemLavorato = elemSub

            lista.Add(RigaLavorazione)
        Next

        Return lista
    End Function

    ''' <summary>
    ''' One machining row: the worked piece, the piece it meets, the side text, and the Decimal
    ''' offsets and section stored as Double.
    ''' </summary>
    Public Class rowLavorazione
        Public posizione As String
        Public quotaAsse As Double
        Public quotaTenone As Double
        Public elemLavorato As DDXElementoSerramento
        Public elemIntersecato As DDXElementoSerramento
        Public sezione As Double
    End Class
#End Region
    ''' <summary>
    ''' One node of the tree at any level. A node holds its raw DDX properties and its children, and
    ''' derives its numbers and outlines on demand from those properties. It does not cache parsed
    ''' values.
    ''' </summary>
    Public Class DDXElementoSerramento
        ''' <summary>
        ''' Name of the owning main element; for LAV entries it is also the main element, not the
        ''' sub-element they sit under.
        ''' </summary>
        Public parent As String
        Public ddxID As String
        Public tipo As TipoElementoDDX
        Public nomeDaDDX As String 'è il nome che troviamo questo elemento in DDX.
        Public descBreve As String
        Public listaProprieta As New List(Of DDX_ResultParser.ProprietaElemento)
        ''' <summary>
        ''' Children: sub-elements for a main element, LAV entries and moved T_ pieces for a
        ''' sub-element.
        ''' </summary>
        Public listaElementi As New List(Of DDXElementoSerramento)

        ''' <summary>
        ''' Searches only direct children, case-insensitively; children without a ddxID are skipped,
        ''' and a Nothing argument throws.
        ''' </summary>
        Public Function getElemento_ByDdxID(ddxID As String) As DDXElementoSerramento
            For Each elemNodoPrinc As DDXElementoSerramento In listaElementi
                If Not String.IsNullOrEmpty(elemNodoPrinc.ddxID) Then
                    If elemNodoPrinc.ddxID.ToUpper = ddxID.ToUpper Then
                        Return elemNodoPrinc
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same as getElemento_ByDdxID but keyed on the raw DDX name, so callers can search without
        ''' knowing the parent prefix.
        ''' </summary>
        Public Function getElemento_ByNomeDDX(nomeDDX As String) As DDXElementoSerramento
            For Each elemNodoPrinc As DDXElementoSerramento In listaElementi
                If Not String.IsNullOrEmpty(elemNodoPrinc.nomeDaDDX) Then
                    If elemNodoPrinc.nomeDaDDX.ToUpper = nomeDDX.ToUpper Then
                        Return elemNodoPrinc
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Filters direct children to LAVORAZIONE type; moved T_ pieces are NON_DEF and are left
        ''' out.
        ''' </summary>
        Public Function getLavorazioni() As List(Of DDXElementoSerramento)
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim lista As New List(Of DDXElementoSerramento)
            For Each elemNippleSub As DDXElementoSerramento In listaElementi
                If elemNippleSub.tipo = TipoElementoDDX.LAVORAZIONE Then
                    lista.Add(elemNippleSub)
                End If
            Next
            Return lista
        End Function

        ''' <summary>
        ''' This and the getters below return 0 when the property is absent, because
        ''' Convert.ToDecimal maps a Nothing string to 0; a present but non-numeric value throws
        ''' FormatException.
        ''' </summary>
        Public Function getLunghezzaGrez() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim LG As String = getValoreProprieta_ByNome(pLUNGHEZZA_GREZZO)
            Return Convert.ToDecimal(LG, culture)
        End Function
        Public Function getSezioneGrez() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim SzG As String = getValoreProprieta_ByNome(pSEZIONE_GREZZO)
            Return Convert.ToDecimal(SzG, culture)
        End Function
        Public Function getSpessoreGrez() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim ThG As String = getValoreProprieta_ByNome(pSPESSORE)
            Return Convert.ToDecimal(ThG, culture)
        End Function

        Public Function getLunghezza() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim L As String = getValoreProprieta_ByNome(pLUNGHEZZA)
            getLunghezza = Convert.ToDecimal(L, culture)
        End Function
        Public Function getHMax() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim H As String = getValoreProprieta_ByNome(pALTEZZA)
            getHMax = Convert.ToDecimal(H, culture)
        End Function
        ''' <summary>
        ''' Falls back to getHMax only when S_DX is absent; an empty string is not treated as absent
        ''' and throws, unlike getHBB_DX which also treats empty as missing.
        ''' </summary>
        Public Function getH_DX() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim H As String = getValoreProprieta_ByNome("S_DX")
            If IsNothing(H) Then
                getH_DX = getHMax()
            Else
                getH_DX = Convert.ToDecimal(H, culture)
            End If
        End Function

        Public Function getH_SX() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim H As String = getValoreProprieta_ByNome("S_SX")
            If IsNothing(H) Then
                getH_SX = getHMax()
            Else
                getH_SX = Convert.ToDecimal(H, culture)
            End If
        End Function

        Public Function getSezione() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim sezione As String = getValoreProprieta_ByNome(pSEZIONE)
            getSezione = Convert.ToDecimal(sezione, culture)
        End Function

        Public Function getSpessore() As Decimal
            Dim culture As New System.Globalization.CultureInfo("en")
            Dim spessore As String = getValoreProprieta_ByNome(pSPESSORE)
            getSpessore = Convert.ToDecimal(spessore, culture)
        End Function
        Public Function getForma() As String
            Return getValoreProprieta_ByNome("F")
        End Function
        ''' <summary>
        ''' Defined only for ANTA elements; any other type gets 0 without reading the property.
        ''' </summary>
        Public Function getLBB() As Decimal
            If tipo = TipoElementoDDX.ANTA Then
                Dim culture As New System.Globalization.CultureInfo("en")
                Dim LBB As String = getValoreProprieta_ByNome("LBB")
                getLBB = Convert.ToDecimal(LBB, culture)
            Else
                getLBB = 0
            End If
        End Function
        Public Function getHBB() As Decimal
            If tipo = TipoElementoDDX.ANTA Then
                Dim culture As New System.Globalization.CultureInfo("en")
                Dim hBB As String = getValoreProprieta_ByNome("HBB")
                getHBB = Convert.ToDecimal(hBB, culture)
            Else
                getHBB = 0
            End If
        End Function
        ''' <summary>
        ''' For ANTA, HBB_DX is used when present and non-empty, otherwise HBB; other types get 0.
        ''' </summary>
        Public Function getHBB_DX() As Decimal
            If tipo = TipoElementoDDX.ANTA Then
                Dim culture As New System.Globalization.CultureInfo("en")
                Dim hBB_DX As String = getValoreProprieta_ByNome("HBB_DX")
                If String.IsNullOrEmpty(hBB_DX) Then
                    getHBB_DX = getHBB()
                Else
                    getHBB_DX = Convert.ToDecimal(hBB_DX, culture)
                End If
            Else
                getHBB_DX = 0
            End If
        End Function

        Public Function getHBB_SX() As Decimal
            If tipo = TipoElementoDDX.ANTA Then
                Dim culture As New System.Globalization.CultureInfo("en")
                Dim hBB_SX As String = getValoreProprieta_ByNome("HBB_SX")
                If String.IsNullOrEmpty(hBB_SX) Then
                    getHBB_SX = getHBB()
                Else
                    getHBB_SX = Convert.ToDecimal(hBB_SX, culture)
                End If
            Else
                getHBB_SX = 0
            End If
        End Function
        ''' <summary>
        ''' Only LUCE elements read X; others get 0, which getBordoInterno relies on for its LUCE_P
        ''' child.
        ''' </summary>
        Public Function getX() As Decimal
            If tipo = TipoElementoDDX.LUCE Then
                Dim culture As New System.Globalization.CultureInfo("en")
                Dim X As String = getValoreProprieta_ByNome("X")
                getX = Convert.ToDecimal(X, culture)
            Else
                getX = 0
            End If
        End Function
        Public Function getY() As Decimal
            If tipo = TipoElementoDDX.LUCE Then
                Dim culture As New System.Globalization.CultureInfo("en")
                Dim Y As String = getValoreProprieta_ByNome("Y")
                getY = Convert.ToDecimal(Y, culture)
            Else
                getY = 0
            End If
        End Function
        ''' <summary>
        ''' Parses the whole GEOM string just to test it, so calling hasGEOM and then getGeometria
        ''' parses it twice.
        ''' </summary>
        Public Function hasGEOM() As Boolean
            If Not IsNothing(getGeometria()) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' CENTRALE is always a divider. MONTANTINO and TRAVERSINO are dividers only when RIP is
        ''' exactly "0". A missing RIP compares as an empty string, so it does not count as "0".
        ''' </summary>
        Public Function isDivisore() As Boolean
            If tipo = TipoElementoDDX.CENTRALE Then
                Return True
            ElseIf (tipo = TipoElementoDDX.MONTANTINO Or tipo = TipoElementoDDX.TRAVERSINO) AndAlso getValoreProprieta_ByNome("RIP") = "0" Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the first property whose name matches case-insensitively, or Nothing when none
        ''' does; many getters depend on that Nothing to pick their fallback.
        ''' </summary>
        Public Function getValoreProprieta_ByNome(nome As String) As String
            For Each prop As DDX_ResultParser.ProprietaElemento In listaProprieta
                If prop.nomeDaDDX.ToUpper = nome.ToUpper Then
                    Return prop.valore
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A GEOM property takes precedence; the F/L/H rectangle or trapezoid is built only when
        ''' GEOM is absent.
        ''' </summary>
        Public Function getBordo(ser As StrutturaSerramento) As Bordo
            Dim geomDDX As DDX_ResultParser.Geometria = getGeometria()
            If IsNothing(geomDDX) Then
                getBordo = getBordo_Basic(ser)
            Else
                getBordo = getBordo_da_GEOM(ser, geomDDX)
            End If

        End Function

        ''' <summary>
        ''' Builds four straight-edged vertices from F. For a rectangle they run from the top-left
        ''' clockwise: (0,H), (L,H), (L,0), (0,0); L=800, H=1200 gives (0,1200), (800,1200),
        ''' (800,0), (0,0). A trapezoid uses S_SX and S_DX as the left and right heights. Any other
        ''' F value, including "ARCO" or none, returns Nothing.
        ''' </summary>
        Private Function getBordo_Basic(ser As StrutturaSerramento) As Bordo
            Dim ritorno As New Bordo(ser)
            Dim Forma As String = getForma()
            Select Case Forma
                Case "RETTANGOLARE"
                    Dim v1 As New Bordo.Vertice
                    v1 = ritorno.getNewVertice
                    v1.punto = New myPoint
                    v1.punto.X = 0
                    v1.punto.Y = getHMax()
                    v1.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v1)
                    Dim v2 As New Bordo.Vertice
                    v2 = ritorno.getNewVertice
                    v2.punto = New myPoint
                    v2.punto.X = getLunghezza()
                    v2.punto.Y = getHMax()
                    v2.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v2)
                    Dim v3 As New Bordo.Vertice
                    v3 = ritorno.getNewVertice
                    v3.punto = New myPoint
                    v3.punto.X = getLunghezza()
                    v3.punto.Y = 0
                    v3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v3)
                    Dim v4 As New Bordo.Vertice
                    v4 = ritorno.getNewVertice
                    v4.punto = New myPoint
                    v4.punto.X = 0
                    v4.punto.Y = 0
                    v4.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v4)
                Case "TRAPEZOIDALE"
                    Dim v1 As New Bordo.Vertice
                    v1 = ritorno.getNewVertice
                    v1.punto = New myPoint
                    v1.punto.X = 0
                    v1.punto.Y = getH_SX()
                    v1.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v1)
                    Dim v2 As New Bordo.Vertice
                    v2 = ritorno.getNewVertice
                    v2.punto = New myPoint
                    v2.punto.X = getLunghezza()
                    v2.punto.Y = getH_DX()
                    v2.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v2)
                    Dim v3 As New Bordo.Vertice
                    v3 = ritorno.getNewVertice
                    v3.punto = New myPoint
                    v3.punto.X = getLunghezza()
                    v3.punto.Y = 0
                    v3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v3)
                    Dim v4 As New Bordo.Vertice
                    v4 = ritorno.getNewVertice
                    v4.punto = New myPoint
                    v4.punto.X = 0
                    v4.punto.Y = 0
                    v4.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                    ritorno.addVertice(v4)
                Case Else
                    Return Nothing
            End Select
            getBordo_Basic = ritorno
        End Function
        ''' <summary>
        ''' Creates one vertex per GEOM side at that side's start point. A side without a centre
        ''' becomes a straight segment. A side with a centre becomes an arc, drawn anticlockwise
        ''' when its type is "ESTERNO" and clockwise otherwise.
        ''' </summary>
        Private Function getBordo_da_GEOM(ser As StrutturaSerramento, geom As DDX_ResultParser.Geometria) As Bordo
            'parsing del bordo da dentro il codice DDX.
            Dim bordoElemento As New Bordo(ser)
            Dim v As Bordo.Vertice
            Dim i As Integer = 0
            For Each lato As DDX_ResultParser.Linea In geom.lati
                v = New Bordo.Vertice
                v = bordoElemento.getNewVertice
                v.punto = New myPoint
                'setto punto. 
                v.punto.X = lato.puntoIniziale.X
                v.punto.Y = lato.puntoIniziale.Y

                If IsNothing(lato.centro) Then
                    v.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                Else
                    Dim arco As New Bordo.TrattoDiBordo_Arco
                    v.TrattoDiBordo = arco

                    If lato.nomeTipo = "ESTERNO" Then
                        arco.setBordoArcoRegolare_by_CentroEPunto(lato.puntoIniziale, lato.centro, utility.DirezioneDiPercorrenzaENUM.SensoAntiorario)
                    Else
                        arco.setBordoArcoRegolare_by_CentroEPunto(lato.puntoIniziale, lato.centro, utility.DirezioneDiPercorrenzaENUM.SensoOrario)
                    End If
                End If
                bordoElemento.addVertice(v)
                i += 1
            Next
            getBordo_da_GEOM = bordoElemento
        End Function

        ''' <summary>
        ''' Returns Nothing without GEOM; otherwise a freshly parsed Geometria on every call.
        ''' </summary>
        Public Function getGeometria() As DDX_ResultParser.Geometria
            'bordi
            If IsNothing(getValoreProprieta_ByNome("GEOM")) Then
                Return Nothing
            End If
            getGeometria = DDX_ResultParser.Geometria.getGeometria_FromString(getValoreProprieta_ByNome("GEOM"))
        End Function

        ''' <summary>
        ''' Text description of the GEOM sides for display; returns Nothing when there is no GEOM,
        ''' not an empty string.
        ''' </summary>
        Public Function getInfoGeometria() As String
            Dim ret As String = ""
            Dim geomDDX As DDX_ResultParser.Geometria = getGeometria()
            If IsNothing(geomDDX) Then
                Return Nothing
            End If
            ret = nomeDaDDX & vbNewLine
            ret = ret & "Punto origine: X = " & geomDDX.puntoOrigine.X & " Y = " & geomDDX.puntoOrigine.Y & vbNewLine

            'in realtà con il nuovo algoritmo non dovremo costruire nulla essendo già costruita. 
            For Each lato As DDX_ResultParser.Linea In geomDDX.lati
                If IsNothing(lato.centro) Then
                    ret = ret & "Linea retta di tipo: " & lato.nomeTipo & vbNewLine
                    ret = ret & "Punto iniziale: X = " & lato.puntoIniziale.X & " Y = " & lato.puntoIniziale.Y & vbNewLine
                    ret = ret & "Punto finale: X = " & lato.puntoFinale.X & " Y = " & lato.puntoFinale.Y & vbNewLine
                Else
                    ret = ret & "Linea ad arco di tipo: " & lato.nomeTipo & vbNewLine
                    ret = ret & "Punto iniziale: X = " & lato.puntoIniziale.X & " Y = " & lato.puntoIniziale.Y & vbNewLine
                    ret = ret & "Punto finale: X = " & lato.puntoFinale.X & " Y = " & lato.puntoFinale.Y & vbNewLine
                    ret = ret & "Punto centro circonferenza: X = " & lato.centro.X & " Y = " & lato.centro.Y & vbNewLine
                    ret = ret & "Raggio = " & lato.raggio & vbNewLine
                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Picks the summary text from F, quoting the raw L/H or L/S_SX/S_DX strings unparsed;
        ''' unknown or missing F gives the generic "not available" text.
        ''' </summary>
        Public Function getInfo_Bordo() As String
            Dim info As String = ""
            Select Case getValoreProprieta_ByNome("F")
                Case "TRAPEZOIDALE"
                    info = "Bordo trapezoidale " & vbTab &
                            getValoreProprieta_ByNome("L") & vbTab &
                            getValoreProprieta_ByNome("S_SX") & vbTab &
                            getValoreProprieta_ByNome("S_DX")
                Case "ARCO"
                    info = "Bordo ad arco " & vbTab & "Vedasi allegato."
                Case "RETTANGOLARE"
                    info = "Bordo rettangolare " & vbTab &
                            getValoreProprieta_ByNome("L") & vbTab &
                            getValoreProprieta_ByNome("H")
                Case Else
                    info = "Informazioni del bordo non disponibili, vedasi allegato. "
            End Select
            Return info
        End Function

        ''' <summary>
        ''' Only "TRAPEZOIDALE" lists the separate left and right hardware heights; every other
        ''' shape quotes LBB and HBB.
        ''' </summary>
        Public Function getInfo_DimensioniFerramenta() As String
            Dim info As String = ""

            Select Case getValoreProprieta_ByNome("F")
                Case "TRAPEZOIDALE"
                    info = "LBB: " & getValoreProprieta_ByNome("LBB") &
                    " - HBB_SX: " & getValoreProprieta_ByNome("HBB_SX") &
                    " -  HBB_DX: " & getValoreProprieta_ByNome("HBB_DX")
                Case Else
                    info = "LBB: " & getValoreProprieta_ByNome("LBB") &
                    " - HBB: " & getValoreProprieta_ByNome("HBB")
            End Select
            Return info

        End Function
        ''' <summary>
        ''' Returns bar-type children only for ANTA or TELAIO elements; other types always get an
        ''' empty list.
        ''' </summary>
        Public Function getListaAffiancati() As List(Of DDXElementoSerramento)
            'lavorazione direttamente da DDX? 
            Dim Lista As New List(Of DDXElementoSerramento)


            If tipo = TipoElementoDDX.ANTA Or tipo = TipoElementoDDX.TELAIO Then
                For Each SubNodo As DDXElementoSerramento In listaElementi

                    If isBarraDiLegno(SubNodo.tipo) Then
                        Lista.Add(SubNodo)
                    End If
                Next
            End If

            Return Lista
        End Function

        ''' <summary>
        ''' Same restriction as getListaAffiancati, but filtered by isDivisore, so a MONTANTINO
        ''' counts only with RIP = "0".
        ''' </summary>
        Public Function getListaDivisori() As List(Of DDXElementoSerramento)
            Dim Lista As New List(Of DDXElementoSerramento)


            If tipo = TipoElementoDDX.ANTA Or tipo = TipoElementoDDX.TELAIO Then
                For Each SubNodo As DDXElementoSerramento In listaElementi

                    If SubNodo.isDivisore Then
                        Lista.Add(SubNodo)
                    End If
                Next
            End If

            Return Lista
        End Function

        Public Function getParent() As String

            Return parent
        End Function

        Public Function getDDXID() As String
            Return ddxID
        End Function
        Public Function getDescBreve() As String
            Return descBreve
        End Function

        ''' <summary>
        ''' Builds the inner outline from the child named LUCE_P, or returns Nothing if there is
        ''' none. The vertices run clockwise from bottom-left: (x0,y0), (x0,y0+H_SX),
        ''' (x0+L,y0+H_DX), (x0+L,y0). Example: x0=50, y0=60, L=700 and both heights 1000 give
        ''' (50,60), (50,1060), (750,1060), (750,60).
        ''' </summary>
        Public Function getBordoInterno(ser As StrutturaSerramento) As Bordo
            'è un bordo anche questo
            Dim ritorno As New Bordo(ser)
            Dim LUCEP As DDXElementoSerramento = getElemento_ByNomeDDX("LUCE_P")
            If IsNothing(LUCEP) Then
                Return Nothing
            End If

            Dim v1 As New Bordo.Vertice
            v1 = ritorno.getNewVertice()
            v1.punto = New myPoint
            'se la sua parent è un telaio principale questo significa che ho la sezione montante grezza.
            'altrimenti ho dentro i giusti vertici del bordo.
            If LUCEP.parent = "TELAIO" Then
                v1.punto.X = LUCEP.getX
                v1.punto.Y = LUCEP.getY
            Else
                'troviamo il punto zero nella struttura e lo assumiamo come offset degli altri. 
                v1.punto = trovaPuntoZero()

                v1.punto.X += LUCEP.getX
                v1.punto.Y += LUCEP.getY
            End If
            v1.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
            ritorno.addVertice(v1)

            Dim v2 As New Bordo.Vertice
            v2 = ritorno.getNewVertice()
            v2.punto = New myPoint
            v2.punto.X = v1.punto.X
            v2.punto.Y = v1.punto.Y + LUCEP.getH_SX
            v2.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
            ritorno.addVertice(v2)

            Dim v3 As New Bordo.Vertice
            v3 = ritorno.getNewVertice()
            v3.punto = New myPoint
            v3.punto.X = v1.punto.X + LUCEP.getLunghezza
            v3.punto.Y = v1.punto.Y + LUCEP.getH_DX
            v3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
            ritorno.addVertice(v3)

            Dim v4 As New Bordo.Vertice
            v4 = ritorno.getNewVertice()
            v4.punto = New myPoint
            v4.punto.X = v1.punto.X + LUCEP.getLunghezza
            v4.punto.Y = v1.punto.Y
            v4.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
            ritorno.addVertice(v4)

            Return ritorno
        End Function

        'passo abbastanza ottuso ma non può fare altrimenti.
        Private Function trovaPuntoZero() As myPoint
            ' Returns the GEOM origin point closest to (0,0) among the direct children. If no
            ' child has a GEOM, it returns (0,0), so the light's own X and Y are not offset.
            Dim ritorno As New myPoint
            'cerchiamo il bordo che contiene la geometria più vicina al centro ossia 0,0
            Dim lista_puntiOrigine As New List(Of myPoint)
            'roba geometrica.
            For Each element As DDXElementoSerramento In listaElementi
                If element.hasGEOM Then
                    lista_puntiOrigine.Add(element.getGeometria.puntoOrigine)
                End If
            Next
            ' Sorting by squared distance from the origin puts the nearest origin first; e.g.
            ' (1,1) scores 2 and (3,4) scores 25.
            lista_puntiOrigine.Sort(AddressOf ComparerAscendente)
            If lista_puntiOrigine.Count = 0 Then Return ritorno

            Return lista_puntiOrigine(0)
        End Function
        ''' <summary>
        ''' Compares squared distances from (0,0), which orders points the same way as true
        ''' distances without taking a square root. The sums are rounded to whole numbers first, so
        ''' (0.3,0) scoring 0.09 rounds to 0 and ties with (0,0).
        ''' </summary>
        Private Function ComparerAscendente(first As myPoint, second As myPoint) As Integer
            Dim ritorno As Integer
            Dim Ipot_first As Double = Math.Round((Math.Pow(Convert.ToDouble(first.X), 2)) +
                                                  (Math.Pow(Convert.ToDouble(first.Y), 2)))

            Dim Ipot_second As Double = Math.Round((Math.Pow(Convert.ToDouble(second.X), 2)) +
                                                   (Math.Pow(Convert.ToDouble(second.Y), 2)))

            If Ipot_first = Ipot_second Then
                ritorno = 0
            ElseIf Ipot_first > Ipot_second Then
                ritorno = 1
            ElseIf Ipot_first < Ipot_second Then
                ritorno = -1
            End If


            Return ritorno

        End Function

    End Class

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, so NON_DEF is the default tipo of a new
    ''' element until impostaNomenclaturaDDX sets it. Member names also serve as text: TELAIO and
    ''' FORO are the lookup keys of getTelaioPrincipale and getForo, and every name shows up in the
    ''' text dump.
    ''' </summary>
    Public Enum TipoElementoDDX
        NON_DEF
        VETRO
        TRAVERSO
        MONTANTE
        TRAVERSINO
        MONTANTINO
        'il tronchetto non esiste più.  
        TRONCHETTO
        ANTA
        LUCE
        LAVORAZIONE
        TELAIO
        FORO
        ZOCCOLO
        CENTRALE
        BUGNA
    End Enum
End Class
