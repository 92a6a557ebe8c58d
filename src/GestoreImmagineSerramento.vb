' Turns a window structure, or a single border, into a ProductInformationModeling object made of
' PIM elements that carry drawing commands. GeneraPIM collects the elements to draw, computes
' their bounds, sizes the coordinate manager `_gc` from those bounds, and appends one PIM element
' per element and layer, sorted by drawing level; light names are added last as text. The same
' `_PIM`, `_gc` and `_elementiPerIlDisegno` are shared by the later calls. Hit-testing in
' getOggettoSelezionato walks the elements stored by the last GeneraPIM, so it needs that call
' first. Highlighting for selected or hovered items goes into a separate list, PIMElementsHL.
Imports System.Drawing
Imports Newtonsoft.Json

Public Class GestoreImmagineSerramento

    ''' <summary>
    ''' One instance is cleared and refilled by every generation. The same object is returned by
    ''' both Genera methods and by GetProductInformationModeling.
    ''' </summary>
    Private _PIM As ProductInformationModeling
    Private _pen_bordi As Pen
    ''' <summary>
    ''' Pen for the opening-system arrows. InizializzaStrumenti rebuilds it on every generation from
    ''' the SER_OPZIMG_APERTURA entries of the options passed in.
    ''' </summary>
    Private _pen_bordi_x_SistemaApertura As Pen
    Private _pen_bordi_evidenziati As Pen
    ''' <summary>
    ''' Elements of the last GeneraPIM call. getOggettoSelezionato_in_SubItems iterates this list,
    ''' so it must be filled before any hit-test. GeneraPIM_x_ImmagineBordo leaves it untouched.
    ''' </summary>
    Private _elementiPerIlDisegno As List(Of Elemento)
    ''' <summary>
    ''' Coordinate manager configured by InizializzaGestoreCoordinate. Each drawing command receives
    ''' it to turn model points into image points.
    ''' </summary>
    Private _gc As GestoreCoordinateSER
    ''' <summary>
    ''' Options of the last GeneraPIM call, read as "KEY=value" entries by
    ''' getValoreProprietaFromOpzioni.
    ''' </summary>
    Private _opzioni As List(Of String)

#Region "SEZIONE OPZIONI"
    '-------------------------------------------------------
    'OPZIONI 
    '-------------------------------------------------------
    'Set Opzioni --> OK
    '   Settaggi strumenti 

    'In generazione MAX, non in GDP_COMPONENTE, tengo conto di queste opzioni:
    '   SER_OPZIMG_APERTURA=PEN_NERO_2            -> x disegnare in nero le frecce dei sistemi di apertura
    '   SER_OPZIMG_APERTURA=PEN_RED_2             -> x disegnare in rosso le frecce dei sistemi di apertura
    Public Shared Sub NOTE_Opzioni()
    End Sub

    'Utility che considera le opzioni generali e quelle relative alla generazione degli elementi.
    Private Function getValoreProprietaFromOpzioni(proprieta As String) As String
        ' With no stored options, every property reads as Nothing, and callers fall back to their
        ' defaults.
        If utility.IsNothing(_opzioni) OrElse _opzioni.Count = 0 Then Return Nothing
        ' The "=" belongs to the prefix, so "SP_LINEE2=4" does not match "SP_LINEE". An entry
        ' written as "SP_LINEE=" yields an empty string.
        Dim InizioProprieta As String = proprieta & "="
        Dim prop As String = Nothing
        ' The first matching entry wins. With "SP_LINEE=3" followed by "SP_LINEE=5", the result is
        ' "3".
        For Each opz As String In _opzioni
            If opz.StartsWith(InizioProprieta) = True Then
                prop = opz.Substring(InizioProprieta.Length)
                Exit For
            End If
        Next
        Return prop
    End Function

#End Region
    Public Shared Sub NOTA_NuovaGestioneDrawingCommand_e_Coordinate()
    End Sub

    Public Sub New()
        _PIM = New ProductInformationModeling
        _gc = New GestoreCoordinateSER
    End Sub

    Public Function GetProductInformationModeling() As ProductInformationModeling
        Return _PIM
    End Function
    Const SER_OPZIMG_APERTURA As String = "SER_OPZIMG_APERTURA"

    ''' <summary>
    ''' Steps run in this order: store the options, clear the PIM, copy the position, collect the
    ''' elements, compute the bounds (which also resets each element's InfoDis values), set up
    ''' `_gc`, draw level by level, and finally write the light names. Each step uses state left by
    ''' the one before.
    ''' </summary>
    Public Function GeneraPIM(serramento As StrutturaSerramento, OpzioniSpecificheDelSerramento As List(Of String)) As ProductInformationModeling
        NOTE_Opzioni()

        'Opzioni
        _opzioni = OpzioniSpecificheDelSerramento

        _PIM.ClearAll()
        ' A missing structure returns an emptied PIM whose PosX/PosY are not set by this call.
        If utility.IsNothing(serramento) Then Return _PIM
        _PIM.PosX = serramento.getPosizioneX
        _PIM.PosY = serramento.getPosizioneY

        ' Empties the list from the previous call before the field points at the newly built list.
        If Not utility.IsNothing(_elementiPerIlDisegno) Then _elementiPerIlDisegno.Clear()
        _elementiPerIlDisegno = getElementiDaDisegnare(serramento, OpzioniSpecificheDelSerramento)
        ' With nothing to draw, the PIM holds only the position, and `_gc` keeps its previous
        ' configuration.
        If utility.IsNothing(_elementiPerIlDisegno) OrElse _elementiPerIlDisegno.Count = 0 Then Return _PIM


        '--------------------------------------------------------------------------------------
        'Ok esistono elementi da disegnare e creo il relativo PIM
        Dim estremi As Estremi = GetEstremi_e_InizializzaInfo_DegliElementi(_elementiPerIlDisegno)
        InizializzaGestoreCoordinate(estremi)
        GeneraPIM_x_ElementiDaDisegnare(_elementiPerIlDisegno, OpzioniSpecificheDelSerramento, _gc)

        ' Name labels are appended after all element PIM elements, so they come last in
        ' PIMElements.
        scriviNomiLuci(serramento)

        Return _PIM
    End Function

    ''' <summary>
    ''' Builds a PIM for one element generated from a border. It does not replace `_opzioni`, so the
    ''' SP_LINEE width still comes from the last GeneraPIM, while the opening pen follows the
    ''' `opzioni` passed here.
    ''' </summary>
    Public Function GeneraPIM_x_ImmagineBordo(Bordo As Bordo, opzioni As List(Of String)) As ProductInformationModeling
        _PIM.ClearAll()
        Dim elementiPerIlDisegno As New List(Of Elemento)
        Dim e As Elemento = GeneratoreElementiSerramento.generaElementoDefinitoDaiBordi(Bordo, False)
        elementiPerIlDisegno.Add(e)
        If utility.IsNothing(elementiPerIlDisegno) OrElse elementiPerIlDisegno.Count = 0 Then Return _PIM

        '--------------------------------------------------------------------------------------
        'Ok esistono elementi da disegnare e creo il relativo PIM
        Dim estremi As Estremi = GetEstremi_e_InizializzaInfo_DegliElementi(elementiPerIlDisegno)
        InizializzaGestoreCoordinate(estremi)
        GeneraPIM_x_ElementiDaDisegnare(elementiPerIlDisegno, opzioni, _gc)
        Return _PIM
    End Function

    ''' <summary>
    ''' Result of a hit-test. `isSelezioneInZonaCentrale` is computed only when `isSelezionato` is
    ''' True.
    ''' </summary>
    Public Class selezioneResult
        Public isSelezionato As Boolean = False
        Public elementoSelezionato As Elemento = Nothing
        Public isSelezioneInZonaCentrale As Boolean = False
    End Class
    ''' <summary>
    ''' Returns Nothing for a missing structure, but returns a result with `isSelezionato` False
    ''' when the point hits no element.
    ''' </summary>
    Public Function getOggettoSelezionato(serramento As StrutturaSerramento, x As Integer, y As Integer) As selezioneResult
        If utility.IsNothing(serramento) Then Return Nothing
        Dim Punto As myPoint = New myPoint(x, y)
        Return getOggettoSelezionato_in_SubItems(serramento, Punto)
    End Function

    Public Shared Sub NOTE_SelezioneOggetto()
    End Sub

#Region "SELEZIONE OGGETTO"
    ''' <summary>
    ''' Among all elements whose outline contains the point and that point back to a structure item,
    ''' keeps the one with the highest `_livelloDiAnnidamento`. For example, a frame at level 0 and
    ''' a sash at level 2 both hit, so the sash wins. On equal levels the first hit in list order
    ''' stays, because the comparison is strict.
    ''' </summary>
    Private Function getOggettoSelezionato_in_SubItems(serItem As SerItem, Punto As myPoint) As selezioneResult

        Dim oSel As selezioneResult
        Dim result As selezioneResult = Nothing
        For Each el As Elemento In _elementiPerIlDisegno
            oSel = Me.isElementoSelezionato(el, Punto)
            If oSel.isSelezionato AndAlso Not utility.IsNothing(oSel.elementoSelezionato.rifSerramentoItem) Then
                'trovato
                If utility.IsNothing(result) Then
                    result = oSel
                Else
                    If result.elementoSelezionato.rifSerramentoItem._livelloDiAnnidamento < oSel.elementoSelezionato.rifSerramentoItem._livelloDiAnnidamento Then
                        result = oSel
                    End If
                End If
            End If
        Next
        If utility.IsNothing(result) Then
            result = New selezioneResult
            result.isSelezionato = False
        End If
        Return result

    End Function

    ''' <summary>
    ''' Decides which item a click selects, using the previous selection so that repeated clicks on
    ''' the same spot move through containers. For an affiancato inside a sash frame, with nothing
    ''' selected, the click gives the GruppoAnte. The next click gives the frame, and the one after
    ''' gives the affiancato itself. With the affiancato selected, the next click starts again at
    ''' the GruppoAnte.
    ''' </summary>
    Public Shared Function getItemSelezionabile_ConsiderandoItemPrecedentementeSelezionato(ItemEffettivamentePuntatoDalMouse As SerItem, LastItemSelezionato As SerItem) As SerItem
        Dim result As SerItem = ItemEffettivamentePuntatoDalMouse

        'Da un affiancato si passa al telaio che lo contiene
        If TypeOf ItemEffettivamentePuntatoDalMouse Is Affiancato Then
            Dim aff As Affiancato = DirectCast(ItemEffettivamentePuntatoDalMouse, Affiancato)
            ' An affiancato moves up to the Telaio two parents above it, unless that frame is
            ' already the last selection.
            If TypeOf aff.getParent.getParent Is Telaio Then
                Dim telaioContenitore As Telaio = DirectCast(aff.getParent.getParent, Telaio)
                If utility.IsNothing(LastItemSelezionato) OrElse Not LastItemSelezionato.Equals(telaioContenitore) Then
                    result = telaioContenitore
                End If
            End If
        End If

        ' This check also sees a Telaio produced by the affiancato step above, which is why a
        ' first click can climb two levels at once.
        If TypeOf result Is Telaio Then
            'Dal telaio di un'anta si passa al gruppo ante
            Dim tel As Telaio = DirectCast(result, Telaio)
            If tel.isTelaioDiUnAnta Then
                ' The frame of a sash is expected to sit two parents below a GruppoAnte;
                ' DirectCast throws InvalidCastException if it does not.
                Dim gruppo As GruppoAnte = DirectCast(tel.getParent.getParent, GruppoAnte)
                If utility.IsNothing(LastItemSelezionato) OrElse Not LastItemSelezionato.Equals(gruppo) Then
                    result = gruppo
                End If
            End If
        ElseIf TypeOf result Is Luce AndAlso Not utility.IsNothing(LastItemSelezionato) AndAlso LastItemSelezionato.Equals(result) Then
            'Luce già selezionata: si passa al pannello o alla luce dello strato esterno
            Dim luceSel As Luce = DirectCast(LastItemSelezionato, Luce)
            ' Only an empty light moves on, to the panel of the frame's outer-layer light or, with
            ' no panel, to that light itself. Any other filling keeps the light.
            If luceSel.getTipoRiempimento = Luce.TipoRiempimentoENUM.Vuota Then
                Dim telaioLuce As Telaio = luceSel.getParentTelaio
                If Not utility.IsNothing(telaioLuce) AndAlso Not utility.IsNothing(telaioLuce.getLuceStratoEsterno) Then
                    Dim pann As Pannello = telaioLuce.getLuceStratoEsterno.getPannello
                    If Not utility.IsNothing(pann) Then
                        result = pann
                    Else
                        result = telaioLuce.getLuceStratoEsterno
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds a polygon from the element's outline commands and tests the point against it.
    ''' Elements drawn only while highlighted, and elements described as "APERTURA", never count as
    ''' hits.
    ''' </summary>
    Friend Function isElementoSelezionato(elemento As Elemento, Punto As myPoint) As selezioneResult
        Dim points() As myPoint = Nothing
        Dim result As New selezioneResult

        If elemento.bDisegnaSoloSeElementoEvidenziato Then Return result

        developer.CodiceDaCompletare()

        If elemento.Descrizione = "APERTURA" Then
            result.isSelezionato = False
            Return result
        End If

        For i As Integer = 0 To elemento.getDrawCommandsNumber() - 1
            Dim dc As Elemento.CommandDraw = elemento.getDrawCommand(i)
            ' Only commands with ObjectID not above 1 add points to the outline.
            ' addImageCommandPointsToArray chains each command from the last point already
            ' collected.
            If dc.ObjectID <= 1 Then
                addImageCommandPointsToArray(points, dc)
            End If
        Next

        ' An element with no outline points cannot be hit.
        If utility.IsNothing(points) Then
            result.isSelezionato = False
            Return result
        End If

        ' The array is copied into a list because the utility polygon tests take a List(Of
        ' myPoint).
        Dim listaPunti As New List(Of myPoint)
        For i As Integer = 0 To points.Length - 1
            listaPunti.Add(points(i))
        Next

        result.isSelezionato = utility.isPointInPolygon(listaPunti, Punto)
        If result.isSelezionato Then
            result.elementoSelezionato = elemento
            result.isSelezioneInZonaCentrale = utility.isPointInZonaCentrale(listaPunti, Punto)
        End If
        Return result
    End Function

    Public Function getGestoreCoordinate() As GestoreCoordinateSER
        Return _gc
    End Function

    Public Shared Sub NOTE_SelezioneDegliOggetti()
        '2020-06-14
        'Non va bene considerare luce come la parte Trasparente...è un elemento statico.
    End Sub


#End Region

#Region "EVIDENZIAZIONE ELEMENTI SELEZIONATI"
    ''' <summary>
    ''' Highlight settings. Alpha is the opacity of the red fill: 160 for the selection, 60 for a
    ''' selectable item, 120 for a light behind a selected divider. EvidenziaSoloBordi replaces the
    ''' fill with fully transparent white, leaving only the dark-red outlines.
    ''' </summary>
    Private Class OpzioniPerEvidenziareElementi
        Friend EvidenziaSoloBordi As Boolean = False
        Friend Alpha As Integer
    End Class
#End Region


#Region "METODI PRIVATI"

    ''' <summary>
    ''' Draws elements grouped by their drawing level, lowest first. Elements of the same level keep
    ''' their list order, so later levels are appended after earlier ones in PIMElements.
    ''' </summary>
    Private Sub GeneraPIM_x_ElementiDaDisegnare(elementiDaDisegnare As List(Of Elemento), opzioni As List(Of String), gc As GestoreCoordinateSER)

        '2020-06-25 rimedio
        _gc = gc

        '----------------- INIZIALIZZAZIONE DEGLI STRUMENTI PER IL DISEGNO ----------------
        InizializzaStrumenti(opzioni)
        '------------------------------------------------------------------------


        Dim listaLivelli As New List(Of String)
        Dim elem As Elemento
        Try
            'determinare l'elenco dei livelli presenti
            For Each e As Elemento In elementiDaDisegnare
                Dim LivelloElemento As String = e.getLivelloPerDisegno
                If listaLivelli.Contains(LivelloElemento) = False Then
                    listaLivelli.Add(LivelloElemento)
                End If
            Next
            ' Levels are strings sorted with the default string comparer, not numerically: "10"
            ' comes before "2".
            listaLivelli.Sort()


            'Ciclare su elementi > livello
            For Each _livello As String In listaLivelli
                For Each elem In elementiDaDisegnare
                    If elem.getLivelloPerDisegno = _livello Then
                        DisegnaSingoloElemento(elem, Nothing)
                    End If
                Next
            Next

        Catch ex As Exception
            ' The error is rethrown as a plain Exception whose message is prefixed with a label.
            ' The original exception is not attached as InnerException.
            Throw New Exception("Errore in 'disegnaImmagine':" & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Chooses which elements to draw from the VIS options. The entries are exact strings checked
    ''' in priority order: TELAIETTO, then TELAIO, then GRUPPI_ANTE, and only the first one found is
    ''' used. TELAIETTO reads the cover structure, while every other case reads the main structure.
    ''' </summary>
    Private Function getElementiDaDisegnare(serramento As StrutturaSerramento, OpzioniSpecificheDelSerramento As List(Of String)) As List(Of Elemento)
        Dim listaElementi As List(Of Elemento)

        Dim opzImg_TELAIETTO As Boolean = False
        Dim opzImg_TELAIO_CENTRALE As Boolean = False
        Dim opzImg_GRUPPO_ANTE As Boolean = False

        'vis>
        If Not utility.IsNothing(OpzioniSpecificheDelSerramento) Then
            If OpzioniSpecificheDelSerramento.Contains("VIS=TELAIETTO") = True Then
                opzImg_TELAIETTO = True
            Else
                If OpzioniSpecificheDelSerramento.Contains("VIS=TELAIO") = True Then
                    opzImg_TELAIO_CENTRALE = True
                Else
                    If OpzioniSpecificheDelSerramento.Contains("VIS=GRUPPI_ANTE") = True Then
                        opzImg_GRUPPO_ANTE = True
                    End If
                End If
            End If
        End If


        If opzImg_TELAIETTO = True Then
            Dim opz As New SerItem.Filtro_x_GetListaSubItems
            opz.optStrutturaDaConsiderare = SerItem.Filtro_x_GetListaSubItems.TipoStruttura.SoloLaCover
            listaElementi = serramento.getListaElementiPerIlDisegno(opz)
            ' Only the cover branch replaces a missing list with an empty one.
            If utility.IsNothing(listaElementi) Then listaElementi = New List(Of Elemento)
        Else
            Dim opz As New SerItem.Filtro_x_GetListaSubItems
            opz.optStrutturaDaConsiderare = SerItem.Filtro_x_GetListaSubItems.TipoStruttura.SoloLaStrutturaPrincipale
            listaElementi = serramento.getListaElementiPerIlDisegno(opz)
        End If

        Dim result As New List(Of Elemento)
        For Each e As Elemento In listaElementi
            ' VIS=TELAIO keeps only components of the main frame, and VIS=GRUPPI_ANTE keeps only
            ' the others. In both modes, elements without a structure item are dropped; without a
            ' VIS filter they are kept.
            If opzImg_TELAIO_CENTRALE = True Then
                If utility.IsNothing(e.rifSerramentoItem) OrElse Not e.rifSerramentoItem.isComponenteDelTelaioPrincipale Then
                    Continue For
                End If
            ElseIf opzImg_GRUPPO_ANTE = True Then
                If utility.IsNothing(e.rifSerramentoItem) OrElse e.rifSerramentoItem.isComponenteDelTelaioPrincipale Then
                    Continue For
                End If
            End If
            result.Add(e)
        Next

        Return result
    End Function

#End Region

#Region "SELEZIONE DI UN COMPONENTE (SerItem)"

    Public Sub ResetItemSelezionati()
        ' Empties only the highlight list. The normal drawing in PIMElements stays as it is.
        _PIM.ResetHighLightElements()
    End Sub

    ''' <summary>
    ''' Shows a selection. The previous highlight is cleared, a divider's parent light is outlined
    ''' first, and then the item itself is filled with alpha 160.
    ''' </summary>
    Public Sub AggiornaProductInformationModeling_x_SerItemSelezionato(SerItemSelezionato As SerItem)
        If utility.IsNothing(SerItemSelezionato) = True Then Exit Sub

        _PIM.ResetHighLightElements()

        ' Any error while highlighting the parent light is ignored, so the selected item is still
        ' highlighted.
        Try
            If TypeOf (SerItemSelezionato) Is Divisore AndAlso TypeOf SerItemSelezionato.getParent Is Luce Then
                'Per evidenziare anche la luce
                Dim LuceSel As Luce = SerItemSelezionato.getParent
                Dim opz_luce As New OpzioniPerEvidenziareElementi
                opz_luce.Alpha = 120
                opz_luce.EvidenziaSoloBordi = True
                AggiornaProductInformationModeling_x_SerItemEvidenziato(LuceSel, opz_luce)
            End If
        Catch ex As Exception
            'Nulla
        End Try


        Dim opz As New OpzioniPerEvidenziareElementi
        opz.Alpha = 160

        AggiornaProductInformationModeling_x_SerItemEvidenziato(SerItemSelezionato, opz)
    End Sub

    ''' <summary>
    ''' Hover feedback. It uses the same path as a selection, with a fainter alpha of 60.
    ''' </summary>
    Public Sub AggiornaProductInformationModeling_x_SerItemSelezionabile(SerItemSelezionabile As SerItem)
        If utility.IsNothing(SerItemSelezionabile) = True Then Exit Sub
        _PIM.ResetHighLightElements()

        Dim opz As New OpzioniPerEvidenziareElementi
        opz.Alpha = 60
        AggiornaProductInformationModeling_x_SerItemEvidenziato(SerItemSelezionabile, opz)

    End Sub

    ''' <summary>
    ''' Gathers the elements that show an item, then draws each one once into PIMElementsHL. A light
    ''' is shown by a new element built from its inner border. A sash, frame or sash group is shown
    ''' by the elements of every Affiancato found in its structure, exploring down to the GruppoAnte
    ''' included. Any other item uses its own elements without sub-components.
    ''' </summary>
    Private Sub AggiornaProductInformationModeling_x_SerItemEvidenziato(serItem As SerItem, optPerOggettiSelezionati As OpzioniPerEvidenziareElementi)

        NOTE_SelezioneDegliOggetti()

        Dim listaElementi As New List(Of Elemento)

        If TypeOf (serItem) Is Luce Then
            ' A light without an inner border adds nothing, so after the caller's reset the
            ' highlight list stays empty.
            If utility.IsNothing(serItem.getBordoInterno) Then Exit Sub

            Dim e As Elemento = GeneratoreElementiSerramento.generaElementoDefinitoDaiBordi(serItem.getBordoInterno, False)
            e.rifSerramentoItem = serItem
            e.rifSerramentoItem = Nothing
            e.SetColoreSfondo_FromStr("RGB: 255,255,255")
            ' The description marks the element as a light highlight and includes the light's ID.
            e.Descrizione = "#LUCE(" & serItem.ID & ")"
            listaElementi.Add(e)

        ElseIf TypeOf (serItem) Is Anta OrElse TypeOf (serItem) Is Telaio OrElse TypeOf (serItem) Is GruppoAnte Then
            For Each si As SerItem In serItem.getListaSubItemsDellaStessaStruttura(SerItem.TipoDiEsplorazioneDellaStruttura.EsploraFinoA_GruppoAnte_Incluso)
                If TypeOf (si) Is Affiancato Then
                    listaElementi.AddRange(si.getListaElementiPerIlDisegno_SenzaComponentiSottostanti)
                End If
            Next

        Else
            listaElementi.AddRange(serItem.getListaElementiPerIlDisegno_SenzaComponentiSottostanti)
        End If

        Dim listaElementiStampati As New List(Of Elemento)

        For Each e As Elemento In listaElementi
            ' The same element can be reached from more than one Affiancato, and Contains keeps it
            ' from being added twice.
            If listaElementiStampati.Contains(e) = False Then
                listaElementiStampati.Add(e)
                DisegnaSingoloElemento(e, optPerOggettiSelezionati)
            End If
        Next

    End Sub

#End Region

#Region "UTILITY PER LE COORDINATE"

    ''' <summary>
    ''' Recomputes each element's InfoDis bounds from its non-support draw commands, then merges
    ''' them into overall bounds. For example, commands spanning X 0..500 and 480..1000 give the
    ''' element XMin 0 and XMax 1000. An element with no usable command keeps Nothing and takes no
    ''' part in the overall bounds.
    ''' </summary>
    Private Function GetEstremi_e_InizializzaInfo_DegliElementi(listaElementi As List(Of Elemento)) As Estremi
        Dim result As New Estremi
        For Each elem As Elemento In listaElementi
            ' Reset first, so bounds left over from an earlier generation cannot widen the new
            ' ones.
            elem.InfoDis_XMin = Nothing
            elem.InfoDis_XMax = Nothing
            elem.InfoDis_YMin = Nothing
            elem.InfoDis_YMax = Nothing
            Dim estremiElementoModificato As Boolean = False
            For i As Integer = 0 To elem.getDrawCommandsNumber() - 1
                Try
                    'lasciare il trattamento degli errori estremamente semplice  
                    Dim dc As Elemento.CommandDraw = elem.getDrawCommand(i)

                    If dc.IsDrawingCommandDiSupporto() Then Continue For

                    Dim estremiDC As Estremi = dc.getEstremi
                    ' Each command's bounds are read through .Value, so every command that is not
                    ' a support command must report all four limits.
                    If Not elem.InfoDis_XMin.HasValue OrElse elem.InfoDis_XMin.Value > estremiDC.XMin.Value Then elem.InfoDis_XMin = estremiDC.XMin.Value
                    If Not elem.InfoDis_XMax.HasValue OrElse elem.InfoDis_XMax.Value < estremiDC.XMax.Value Then elem.InfoDis_XMax = estremiDC.XMax.Value
                    If Not elem.InfoDis_YMin.HasValue OrElse elem.InfoDis_YMin.Value > estremiDC.YMin.Value Then elem.InfoDis_YMin = estremiDC.YMin.Value
                    If Not elem.InfoDis_YMax.HasValue OrElse elem.InfoDis_YMax.Value < estremiDC.YMax.Value Then elem.InfoDis_YMax = estremiDC.YMax.Value
                    estremiDC = Nothing
                    estremiElementoModificato = True
                Catch ex As Exception
                    Throw ex
                End Try
            Next
            If estremiElementoModificato = True Then
                If Not result.XMin.HasValue OrElse result.XMin.Value > elem.InfoDis_XMin.Value Then result.XMin = elem.InfoDis_XMin
                If Not result.XMax.HasValue OrElse result.XMax.Value < elem.InfoDis_XMax.Value Then result.XMax = elem.InfoDis_XMax
                If Not result.YMin.HasValue OrElse result.YMin.Value > elem.InfoDis_YMin.Value Then result.YMin = elem.InfoDis_YMin
                If Not result.YMax.HasValue OrElse result.YMax.Value < elem.InfoDis_YMax.Value Then result.YMax = elem.InfoDis_YMax
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Sets up `_gc` for drawing-relative coordinates: scale 1, both origins at 0, conversions off.
    ''' The image size is the span of the bounds plus margins; the origin is not shifted to
    ''' XMin/YMin.
    ''' </summary>
    Private Sub InizializzaGestoreCoordinate(Estremi As Estremi)
        NOTA_NuovaGestioneDrawingCommand_e_Coordinate()

        With _gc
            .OptDisattivaConversioni = True 'questo serve perchè P0 corrisponde all'origine globale. 
            'Quando il disegno non si usa tali coordinate globali, ma sono relative al disegno.

            .fattoreScala = 1.0
            .P0reale.X = 0
            .P0reale.Y = 0
            .P0bitmap.X = 0
            .P0bitmap.Y = 0

            'WIDTH X HEIGHT dell'immagine bitmap
            Dim marginSxDx As Integer = (Estremi.XMax - Estremi.XMin) / 20
            Dim marginInf As Integer = (Estremi.YMax - Estremi.YMin) / 20
            Dim marginSup As Integer = marginInf
            .MargineSx = marginSxDx
            .MargineDx = marginSxDx
            .MargineInf = marginInf
            .MargineSup = marginSup
            .Width = (Estremi.XMax - Estremi.XMin) + (marginSxDx * 2)
            .High = (Estremi.YMax - Estremi.YMin) + .MargineInf + .MargineSup
        End With
    End Sub


#End Region

#Region "INIZIALIZZAZIONE STRUMENTI PER IL DISEGNO"

    ''' <summary>
    ''' Builds the pens for each generation. The line width comes from the stored `_opzioni`, while
    ''' the opening-system pen comes from the `opzioni` parameter.
    ''' </summary>
    Private Sub InizializzaStrumenti(Optional opzioni As List(Of String) = Nothing)

        '-------- Pen per i bordi e la luce -----------
        Dim spessorePenLinee As Integer = 1
        NOTE_Opzioni()

        Dim OPZ As String = getValoreProprietaFromOpzioni("SP_LINEE")
        If String.IsNullOrEmpty(OPZ) = False Then
            ' The text is converted implicitly to Integer: "SP_LINEE=3" gives width 3, while text
            ' that cannot be converted falls back to 1.
            Try : spessorePenLinee = OPZ
            Catch ex As Exception : spessorePenLinee = 1 : End Try
        End If

        _pen_bordi = New Pen(System.Drawing.Color.Black, spessorePenLinee)


        '-------- Pen per i sistemi di apertura -----------

        'da opzione !
        'opzioni disegno immagine
        '   SER_OPZIMG_APERTURA=PEN_NERO_2            -> x disegnare in nero le frecce dei sistemi di apertura
        '   SER_OPZIMG_APERTURA=PEN_RED_2             -> x disegnare in rosso le frecce dei sistemi di apertura

        NOTE_Opzioni()

        ' Without options, or without a matching entry, the pen is red with width 1. PEN_NERO_2 is
        ' checked first, so it wins when both entries are present.
        If utility.IsNothing(opzioni) Then
            _pen_bordi_x_SistemaApertura = New Pen(System.Drawing.Color.Red, 1)
        Else
            'IMPOSTAZIONI DEL PEN PER DISEGNARE I SISTEMI DI APERTURA
            If opzioni.Contains("SER_OPZIMG_APERTURA=PEN_NERO_2") Then
                _pen_bordi_x_SistemaApertura = New Pen(System.Drawing.Color.Black, 2)
            ElseIf opzioni.Contains("SER_OPZIMG_APERTURA=PEN_RED_2") Then
                _pen_bordi_x_SistemaApertura = New Pen(System.Drawing.Color.Red, 2)
            Else
                _pen_bordi_x_SistemaApertura = New Pen(System.Drawing.Color.Red, 1)
            End If
        End If

        '-------- Pen per evidenziare-----------

        _pen_bordi_evidenziati = New Pen(System.Drawing.Color.DarkRed, 2)


    End Sub

#End Region

#Region "DISEGNO VERO E PROPRIO"

    ''' <summary>
    ''' Splits the element's commands by LayerIndex and emits one PIM element per layer, in
    ''' ascending order starting from 1. Each pass collects the commands equal to `idx` and the
    ''' smallest index above it. For indexes 3,1,3,2 the passes give [1], then [2], then [3,3].
    ''' Commands below 1 are never drawn, and the first pass emits a PIM element even when it finds
    ''' nothing.
    ''' </summary>
    Private Sub DisegnaSingoloElemento(elemento As Elemento, optPerEvidenziareElemento As OpzioniPerEvidenziareElementi)
        Dim idx As Integer
        Dim listaCommandDrawingAllaStessaAltezza As New List(Of Elemento.CommandDraw)
        Dim idxSuccessivo As Integer? = 1
        Do
            idx = idxSuccessivo
            idxSuccessivo = Nothing

            listaCommandDrawingAllaStessaAltezza.Clear()

            For i As Integer = 0 To elemento.getDrawCommandsNumber() - 1
                Dim dc As Elemento.CommandDraw = elemento.getDrawCommand(i)
                If dc.LayerIndex >= idx Then
                    If dc.LayerIndex = idx Then
                        listaCommandDrawingAllaStessaAltezza.Add(dc)
                    Else
                        If Not idxSuccessivo.HasValue OrElse idxSuccessivo.Value > dc.LayerIndex Then idxSuccessivo = dc.LayerIndex
                    End If
                End If
            Next

            DisegnaElemento_Sfondo_e_Bordi(elemento, listaCommandDrawingAllaStessaAltezza, optPerEvidenziareElemento)

            ' The normal exit: no higher layer is left. `idxSuccessivo` is always greater than
            ' `idx` whenever it is set.
            If utility.IsNothing(idxSuccessivo) Then Exit Do
        Loop Until idxSuccessivo = idx

    End Sub

    ''' <summary>
    ''' Builds one PIM element for one layer of an element. Without highlight options, it copies the
    ''' element's colors and pen width into PIMElements. With highlight options, it uses a dark-red
    ''' outline, a red fill with the given alpha (or transparent white), and the pen width plus 1,
    ''' into PIMElementsHL. The PIM element is added before its commands are filled; those commands
    ''' are added afterwards to the same element.
    ''' </summary>
    Private Sub DisegnaElemento_Sfondo_e_Bordi(elemento As Elemento, listaDC As List(Of Elemento.CommandDraw), optPerOggettiSelezionati As OpzioniPerEvidenziareElementi)
        Dim pimElement As New ProductInformationModeling.PIMElement
        pimElement.ElementType = elemento.ElementType
        ' Type, ID and part are filled only for elements tied to a structure item. Border-only
        ' elements stay anonymous.
        If Not utility.IsNothing(elemento.rifSerramentoItem) Then
            pimElement.ObjType = elemento.rifSerramentoItem.getTipo
            pimElement.ObjID = elemento.rifSerramentoItem.ID
            pimElement.ObjPart = elemento.ObjPart
        End If
        pimElement.Descrizione = elemento.Descrizione


        'Colori
        Dim foreColorARGB, backColorARGB As Integer

        If utility.IsNothing(optPerOggettiSelezionati) Then
            pimElement.ForeColor = elemento.ForeColor
            pimElement.BackColor = elemento.BackColor
            pimElement.BackColor_x_Alert = elemento.BackColor_x_Anomalia
            pimElement.PenWidth = elemento.PenWidth
            _PIM.PIMElements.Add(pimElement)
        Else
            foreColorARGB = System.Drawing.Color.DarkRed.ToArgb
            If optPerOggettiSelezionati.EvidenziaSoloBordi = True Then
                ' Alpha 0 makes the fill fully transparent, so only the borders stay visible.
                backColorARGB = System.Drawing.Color.FromArgb(0, Color.White).ToArgb
            Else
                backColorARGB = System.Drawing.Color.FromArgb(optPerOggettiSelezionati.Alpha, Color.Red).ToArgb
            End If

            pimElement.ForeColor = foreColorARGB
            pimElement.BackColor = backColorARGB
            pimElement.BackColor_x_Alert = elemento.BackColor_x_Anomalia

            pimElement.PenWidth = elemento.PenWidth + 1
            _PIM.PIMElementsHL.Add(pimElement)
        End If

        pimElement.InfoDis_XMax = RoundDec2(elemento.InfoDis_XMax)
        pimElement.InfoDis_XMin = RoundDec2(elemento.InfoDis_XMin)
        pimElement.InfoDis_YMax = RoundDec2(elemento.InfoDis_YMax)
        pimElement.InfoDis_YMin = RoundDec2(elemento.InfoDis_YMin)

        For Each dc As Elemento.CommandDraw In listaDC
            'crea il drawing command
            Dim listaDrawCommands As List(Of DrawCmd) = dc.GetDrawingCommands(_gc, "AntiAlias")

            If utility.IsNothing(optPerOggettiSelezionati) = False Then
                'evidenzia il drawing command!
                For Each dcd As DrawCmd In listaDrawCommands
                    dcd.ForeColor = foreColorARGB
                    dcd.PenWidth = dcd.PenWidth + 1
                    dcd.BackColor = backColorARGB
                Next
            End If

            pimElement.DrawingCommands.AddRange(listaDrawCommands)

        Next
    End Sub

    ''' <summary>
    ''' Keeps Nothing as Nothing. Decimal Math.Round uses half-to-even rounding, so 1.005 becomes
    ''' 1.00 and 1.015 becomes 1.02.
    ''' </summary>
    Private Function RoundDec2(val As Decimal?) As Decimal?
        If Not val.HasValue Then Return Nothing
        Return Math.Round(val.Value, 2)
    End Function

    ''' <summary>
    ''' Appends a command's image points to the array, which is passed ByRef so it can grow from
    ''' Nothing. The last point already present is passed as the starting point, so consecutive
    ''' commands form one continuous outline. Support commands add nothing.
    ''' </summary>
    Friend Sub addImageCommandPointsToArray(ByRef points() As myPoint, dc As Elemento.CommandDraw)

        If dc.IsDrawingCommandDiSupporto Then Exit Sub

        Dim puntoDiPartenza As myPoint
        If utility.IsNothing(points) OrElse points.Length = 0 Then
            puntoDiPartenza = Nothing
        Else
            puntoDiPartenza = points(points.Length - 1)
        End If

        dc.addImagePointsToList(points, dc, puntoDiPartenza, _gc)

    End Sub

    ''' <summary>
    ''' Approximates a circular arc from endpoints P1 and P2 and apex PF, using the chord P1P2 and
    ''' the rise `freccia` with radius = f/2 + c²/(8f). With c = 200 and f = 50, the radius is 125
    ''' and the center lies 125 below PF. The start angle is acos(100/125), about 36.87°, and each
    ''' half is sampled in ten steps of about 5.31°.
    ''' </summary>
    Private Sub addPoints_X_ArcoPassantePerTrePunti_DISMESSA(ByRef points() As myPoint, dc As Elemento.CommandDraw, puntoDiPartenza As myPoint)
        Dim ele As Elemento = dc.parentElemento
        Dim P1, P2, centro As myPoint
        Dim raggio, angoloPartenza, arco, angoloTempo, angoloStep, P1P2 As Decimal


        P1 = _gc.getImagePoint(dc.points(0))
        P2 = _gc.getImagePoint(dc.points(1))
        Dim PF As myPoint = _gc.getImagePoint(dc.points(2))
        P1P2 = P2.X - P1.X
        Dim freccia As Decimal = -(PF.Y - P1.Y)
        ' A zero rise would divide by zero in the radius formula, so 30 is used instead.
        If freccia = 0 Then freccia = 30
        raggio = (freccia / 2) + (P1P2 * P1P2 / (8 * freccia))

        ' The center shares PF's X coordinate, so PF is taken to lie above the middle of the
        ' chord.
        centro = New myPoint(PF.X, PF.Y + raggio)

        angoloPartenza = Math.Acos(P1P2 / 2 / raggio) * 180 / Math.PI
        arco = 180 + angoloPartenza
        Dim ampiezzaArco As Decimal = 180 - (angoloPartenza * 2)

        'Disegno primo pezzo

        Dim punto As myPoint

        utility.addPointToArray(points, P1)
        angoloStep = (90 - angoloPartenza) / 10
        angoloTempo = arco
        ' The first half runs from 180°+start to 270°. At 270° the sine is -1, which places the
        ' point at the apex PF. The check comes after adding the step, so the last sampled point
        ' can pass 270° slightly.
        Do
            angoloTempo += angoloStep
            punto = New myPoint

            punto.X = centro.X + Math.Cos(angoloTempo / 180 * Math.PI) * raggio
            punto.Y = centro.Y + Math.Sin(angoloTempo / 180 * Math.PI) * raggio

            utility.addPointToArray(points, punto)
        Loop Until angoloTempo >= 270 'Attenzione lavora in gradi Sessadecimali

        utility.addPointToArray(points, PF)

        'Disegno secondo pezzo
        angoloTempo = 270
        ' The second half mirrors the first, from 270° to 360° minus the start angle, and then
        ' closes on P2.
        Do
            angoloTempo += angoloStep
            punto = New myPoint

            punto.X = centro.X + Math.Cos(angoloTempo / 180 * Math.PI) * raggio
            punto.Y = centro.Y + Math.Sin(angoloTempo / 180 * Math.PI) * raggio

            utility.addPointToArray(points, punto)
        Loop Until angoloTempo >= 360 - angoloPartenza 'Attenzione lavora in gradi Sessadecimali

        utility.addPointToArray(points, P2)

    End Sub


    Private Sub disegnaNumerazioneLuciDDX(ser As StrutturaSerramento)
        developer.CodiceDaCompletare()
    End Sub

    ''' <summary>
    ''' Writes each named final light's NOME as blue text, size 10, at the center of its inner
    ''' border's vertex bounds (arcs ignored), one PIM element per name with no type or ID. For
    ''' example, a border spanning 0..800 by 0..1200 puts the label at (400, 600) before conversion
    ''' through `_gc`.
    ''' </summary>
    Private Sub scriviNomiLuci(ser As StrutturaSerramento)

        'Attenzione che le luci diventano Luci stabili la fase finale quando si esplorano tutti 
        'gli annidamenti
        For Each luc As Luce In ser.getTelaio.getListaLuciFinaliDelTelaio_ConEsplorazioneOttimizzata
            Dim nomeLuce As String = luc.NOME

            ' Lights with an empty name get no label, and lights with no inner border are skipped.
            If String.IsNullOrEmpty(nomeLuce) = False Then
                Try
                    Dim b As Bordo = luc.getBordoInterno
                    If utility.IsNothing(b) Then Continue For
                    Dim estremi As Estremi = b.getEstremiDeiVertici_IgnoraBordoArcuato

                    If estremi.XMax Is Nothing OrElse estremi.XMin Is Nothing _
                OrElse estremi.YMax Is Nothing OrElse estremi.YMin Is Nothing Then
                        Stop
                    End If


                    'messa al centro
                    Dim x As Decimal = (estremi.XMax + estremi.XMin) / 2
                    Dim y As Decimal = (estremi.YMax + estremi.YMin) / 2
                    Dim PCentro As New myPoint(x, y)


                    ' The center is converted with the same `_gc` used for the elements, so the
                    ' labels line up with the drawn outlines.
                    Dim P As PointF = _gc.getImagePointF(PCentro)

                    Dim d As New DrawCmd()
                    d.DrawType = "DS"
                    d.Text = nomeLuce
                    d.TextDirection = "O"c
                    d.FontSize = 10
                    d.ForeColor = System.Drawing.Color.Blue.ToArgb

                    'rotazione sempre zero e giustificazione C (x ora)
                    utility.addPointToArray(d.Points, P)

                    Dim pimElementNome As New ProductInformationModeling.PIMElement
                    pimElementNome.DrawingCommands.Add(d)
                    _PIM.PIMElements.Add(pimElementNome)

                Catch ex As Exception
                    Throw ex
                End Try
            End If
        Next


    End Sub

#End Region

End Class
