' Models one side member of a frame, stored as a SerItem whose section, overlap and joint types
' live in the shared data manager under item-scoped property names. An affiancato built by
' getClone points to another one and reads most values through it, while its setters still write
' only its own storage. Macro commands set the values through applicaMC, and getMacroComandi
' writes them back as "ID.KEY=value" lines with the same keys. Geometry checks compare the
' vertices of its own outer edge against the parent frame's outer edge to tell a side member of
' the main perimeter from an added one.
Imports PelroVan.SerramentoTYPE
Imports Newtonsoft.Json

Public Class Affiancato : Inherits SerItem
    ''' <summary>
    ''' The PR_ constants are data manager property names and always go through getDMPropertyName,
    ''' so each instance reads and writes its own entry.
    ''' </summary>
    Const PR_SEZIONE As String = "PR_SEZIONE"
    Const PR_SORMONTO As String = "PR_SORMONTO"
    Const PR_TIPO_GIUNZIONE1 As String = "PR_TIPO_GIUNZIONE1"
    Const PR_TIPO_GIUNZIONE2 As String = "PR_TIPO_GIUNZIONE2"
    Const PR_TIPO_GIUNZIONE1_VIS As String = "PR_TIPO_GIUNZIONE1_VIS"
    Const PR_TIPO_GIUNZIONE2_VIS As String = "PR_TIPO_GIUNZIONE2_VIS"
    ''' <summary>
    ''' The PAR_ constants are construction parameters read through getParametroCostruttivo_*, not
    ''' values stored on the item.
    ''' </summary>
    Const PAR_INCASTRO As String = "PAR_INCASTRO"
    Const PAR_INCASTRO_INF As String = "PAR_INCASTRO_INF"
    Dim _tipoInternoEsterno As TipoAffiancato
    Dim _posizione As String
    Dim _colore As String
    Dim _linkedAffiancato As Affiancato
    Private utility As utility
    Friend subOrdinamentoPerDisegno As Integer
    ''' <summary>
    ''' The base constructor needs the serramento before setParent runs, and the ID is drawn from
    ''' the serramento only after the parent is attached.
    ''' </summary>
    Public Sub New(parentItem As SerItem)
        MyBase.New(parentItem.getSerramento)
        setParent(parentItem)
        Me.ID = getSerramento.getNewUnusedID
    End Sub

    Const PAR_SEZIONE_NOMINALE As String = "PAR_SEZIONE_NOMINALE"
    Const PAR_SEZIONE_MAX As String = "PAR_SEZIONE_MAX"
    Const PAR_SEZIONE_MIN As String = "PAR_SEZIONE_MIN"
    Friend trattoDiBordoAdiacente_Vertice1 As Bordo.Vertice
    Friend trattoDiBordoAdiacente_Vertice2 As Bordo.Vertice


    Public isZoccolo As Boolean
    Public test_coronaIndex As Integer
    Public Overrides Function getItemTypeCode() As String
        Return "#AFFIANCATO"
    End Function

    ''' <summary>
    ''' Returns the affiancato this clone delegates to, or Nothing for an affiancato not made by
    ''' getClone.
    ''' </summary>
    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedAffiancato
    End Function
    Friend Sub setAsLinkedTo(linkedAffiancato As Affiancato)
        _linkedAffiancato = linkedAffiancato
    End Sub
    ''' <summary>
    ''' Components of the main frame never ask for optimisation, whatever their expression holds.
    ''' Otherwise the raw expression of PR_SEZIONE is checked against the shared marker constant and
    ''' the literal "=#OT".
    ''' </summary>
    Friend Function isRichiestaOttimizzazioneSezione() As Boolean
        If isComponenteDelTelaioPrincipale() Then Return False
        Dim val As String = Me.getDataManager.getSerExpression(getDMPropertyName(PR_SEZIONE))
        Return val = SerItem.EXP_VALORE_DA_OTTIMIZZARE Or val = "=#OT"
    End Function

    ''' <summary>
    ''' Unlike the optimisation check, this one does not exclude components of the main frame.
    ''' </summary>
    Friend Function isSezioneDaConfigurazione() As Boolean
        Dim val As String = Me.getDataManager.getSerExpression(getDMPropertyName(PR_SEZIONE))
        Return (val = SerItem.EXP_VALORE_DA_CONFIGURAZIONE _
            Or val = "=#CFG")

    End Function
    ''' <summary>
    ''' A linked clone that is not a montante returns the stored section of the affiancato it points
    ''' to. A montante, or an unlinked item, reads its own PR_SEZIONE, and the result is Nothing
    ''' when no value is stored.
    ''' </summary>
    Public Function getValorePropertySezione_or_NullSeNonSpecificata() As Decimal?
        If Not utility.IsNothing(_linkedAffiancato) AndAlso Not Me.isMontante() Then
            Return _linkedAffiancato.getValorePropertySezione_or_NullSeNonSpecificata
        Else
#Disable Warning BC42016 ' Conversione implicita da "Decimal" a "Decimal?".
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SEZIONE))
#Enable Warning BC42016 ' Conversione implicita da "Decimal" a "Decimal?".
        End If
    End Function
    Private Sub setSezione(sezione As Decimal)
#Disable Warning BC42016 ' Conversione implicita da "Decimal" a "Decimal?".
        Me.getDataManager.setSerValoreDEC(getDMPropertyName(PR_SEZIONE), sezione)
#Enable Warning BC42016 ' Conversione implicita da "Decimal" a "Decimal?".
    End Sub
    ''' <summary>
    ''' Stores the optimised number without touching the PR_SEZIONE expression, so
    ''' isRichiestaOttimizzazioneSezione keeps seeing the optimisation marker afterwards.
    ''' </summary>
    Friend Sub setSezioneOttimizzata(sezione As Decimal)
#Disable Warning BC42016 ' Conversione implicita da "Decimal" a "Decimal?".
        Me.getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_SEZIONE), sezione)

#Enable Warning BC42016 ' Conversione implicita da "Decimal" a "Decimal?".
    End Sub
    ''' <summary>
    ''' Resolution order: a linked non-montante returns the linked item's section. Next comes the
    ''' nominal parameter during nominal processing of an optimised section, otherwise the stored
    ''' property. If neither gives a value, the parent frame's section is used, or 0 without a
    ''' parent frame. Example: optimisation requested, nominal pass, PAR_SEZIONE_NOMINALE = 0 →
    ''' treated as unspecified → the parent frame's section, e.g. 68, is returned.
    ''' </summary>
    Public Overrides Function getSezione() As Decimal
        If Not utility.IsNothing(_linkedAffiancato) AndAlso Not Me.isMontante Then
            Return _linkedAffiancato.getSezione
        End If
        Dim sezione As Decimal? = Nothing
        If Me.isRichiestaOttimizzazioneSezione Then
            If Me.getSerramento.isInCorsoElaborazioneConMisureNominali Then
                ' During a nominal pass the real section is not yet known, so the serramento is
                ' flagged for a later optimisation pass and the nominal parameter stands in.
                getSerramento.segnalaNecessitaDiPostOttimizzazione()
                sezione = getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_NOMINALE)
                ' A nominal value of 0 counts as not configured, so the frame fallback below
                ' applies. If sezione is already Nothing, the comparison yields Nothing and the If
                ' is skipped.
                If sezione = 0 Then sezione = Nothing
            Else
                sezione = getValorePropertySezione_or_NullSeNonSpecificata()
            End If
        Else
            sezione = getValorePropertySezione_or_NullSeNonSpecificata()
        End If

        If Not sezione Is Nothing Then Return sezione
        If Me.utility.IsNothing(Me.getParentTelaio) Then Return 0
        Return getParentTelaio.getSezione()
    End Function
    Public Function getParametro_SezioneNominale() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_NOMINALE)
    End Function
    Public Function getParametro_SezioneMax() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_MAX)
    End Function
    Public Function getParametro_SezioneMin() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_MIN)
    End Function
    Public Overrides Function getSpessore() As Decimal
        Return Me.getParentTelaio.getSpessore

    End Function
    ''' <summary>
    ''' Reads always follow the link when one exists, even for montanti, unlike getSezione. Writes
    ''' go to this item's own property, which stays hidden while the link is set.
    ''' </summary>
    Friend Property sormonto As Decimal

        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato.sormonto
            Return Me.getDataManager.getSerValoreDEC(getDMPropertyName(PR_SORMONTO))
        End Get
        Set(value As Decimal)
            Me.getDataManager.setSerValoreDEC(getDMPropertyName(PR_SORMONTO), value)
        End Set
    End Property


    ''' <summary>
    ''' Only "INF" has a dedicated parameter. Any other side, or an INF parameter that is not set,
    ''' falls back to the general PAR_INCASTRO, and a failure to read that one yields 0. Example:
    ''' latoPos "SUP" → empty code → incastro stays Nothing → PAR_INCASTRO.
    ''' </summary>
    Friend Overrides Function getIncastro_by_LatoPos(latoPos As String) As Decimal

        Dim codiceParIncastro As String
        Select Case latoPos
            Case "INF"
                codiceParIncastro = PAR_INCASTRO_INF
            Case Else
                codiceParIncastro = ""
        End Select
        Dim incastro As Decimal?
        If Not String.IsNullOrEmpty(codiceParIncastro) Then _
            incastro = getParametroCostruttivo_NullableOfDEC(codiceParIncastro)

        If incastro Is Nothing Then
            Try
                Return getParametroCostruttivo_DEC(PAR_INCASTRO)
            Catch ex As Exception
                Return 0
            End Try
        End If
        Return incastro.Value

    End Function
    ''' <summary>
    ''' The private setGiunzione*_ helpers turn the code text from a macro command into a
    ''' TipoGiunzione before passing it to the property setter.
    ''' </summary>
    Private Sub setGiunzione1_tipo(valoreMC As String)
        Me.giunzione1_tipo = TipoGiunzione.getTipoGiunzione_by_Codice(valoreMC)
    End Sub
    ''' <summary>
    ''' The getter follows the link when one exists, otherwise it maps the stored code back to a
    ''' TipoGiunzione. The setter stores only the code, so the stored value round-trips through
    ''' getTipoGiunzione_by_Codice.
    ''' </summary>
    Friend Property giunzione1_tipo As TipoGiunzione
        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato.giunzione1_tipo
            Return TipoGiunzione.getTipoGiunzione_by_Codice(Me.getSerramento.getDataManager.getSerValore(getDMPropertyName(PR_TIPO_GIUNZIONE1)).codice)
        End Get
        Set(value As TipoGiunzione)
            Me.getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_GIUNZIONE1), value.codice)
        End Set
    End Property
    Private Sub setGiunzione2_tipo(valoreMC As String)
        Me.giunzione2_tipo = TipoGiunzione.getTipoGiunzione_by_Codice(valoreMC)
    End Sub
    Friend Property giunzione2_tipo As TipoGiunzione
        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato.giunzione2_tipo
            Return TipoGiunzione.getTipoGiunzione_by_Codice(Me.getSerramento.getDataManager.getSerValore(getDMPropertyName(PR_TIPO_GIUNZIONE2)).codice)
        End Get
        Set(value As TipoGiunzione)
            Me.getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_GIUNZIONE2), value.codice)
        End Set
    End Property
    Private Sub setGiunzione1_tipo_vis(valoreMC As String)
        Me.giunzione1_tipo_vis = TipoGiunzione.getTipoGiunzione_by_Codice(valoreMC)
    End Sub
    Friend Property giunzione1_tipo_vis As TipoGiunzione
        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato.giunzione1_tipo_vis
            Return TipoGiunzione.getTipoGiunzione_by_Codice(Me.getSerramento.getDataManager.getSerValore(getDMPropertyName(PR_TIPO_GIUNZIONE1_VIS)).codice)
        End Get
        Set(value As TipoGiunzione)
            Me.getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_GIUNZIONE1_VIS), value.codice)
        End Set
    End Property
    Private Sub setGiunzione2_tipo_vis(valoreMC As String)
        Me.giunzione2_tipo_vis = TipoGiunzione.getTipoGiunzione_by_Codice(valoreMC)
    End Sub
    Friend Property giunzione2_tipo_vis As TipoGiunzione

        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato.giunzione2_tipo_vis
            Return TipoGiunzione.getTipoGiunzione_by_Codice(Me.getSerramento.getDataManager.getSerValore(getDMPropertyName(PR_TIPO_GIUNZIONE2_VIS)).codice)
        End Get
        Set(value As TipoGiunzione)
            Me.getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_GIUNZIONE2_VIS), value.codice)
        End Set
    End Property
    ''' <summary>
    ''' The getter reads the linked item's private field directly, not its property, so delegation
    ''' goes only one level deep even if that item is itself linked.
    ''' </summary>
    Friend Property tipoInternoEsterno As TipoAffiancato
        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato._tipoInternoEsterno
            Return _tipoInternoEsterno

        End Get
        Set(value As TipoAffiancato)
            _tipoInternoEsterno = value
        End Set
    End Property

    ''' <summary>
    ''' Same one-level delegation as tipoInternoEsterno. The value is a side code such as "SX",
    ''' "DX", "SUP" or "INF", compared by the position checks and mapped in getComandiDDX.
    ''' </summary>
    Friend Property posizione As String
        Get
            If Not Me.utility.IsNothing(_linkedAffiancato) Then Return _linkedAffiancato._posizione
            Return _posizione
        End Get
        Set(value As String)
            _posizione = value
        End Set
    End Property
    Public Function getPosizione() As String
        Return posizione
    End Function
    ''' <summary>
    ''' Gives a progressive number only for a base rail whose parent is a Luce; in every other case
    ''' it returns 0.
    ''' </summary>
    Public Function getProgrZoccolo() As Integer
        If Not Me.isZoccolo Then Return 0
        If Not TypeOf Me.getParent Is Luce Then Return 0
        Return CType(Me.getParent, Luce).getProgrZoccolo(Me)
    End Function

    Public Function getProgrMaxZoccoli() As Integer
        If Not Me.isZoccolo Then Return 0
        If Not TypeOf Me.getParent Is Luce Then Return 0
        Return CType(Me.getParent, Luce).getNumeroZoccoli
    End Function

    Friend ReadOnly Property spessore As Decimal
        Get
            Return Me.getParentTelaio.getSpessore
        End Get
    End Property

    ''' <summary>
    ''' True when the item sits on the left or right side of the main perimeter. This matters for
    ''' the section: a montante never takes its section from a linked item.
    ''' </summary>
    Public Function isMontante() As Boolean
        AAA_PossibileErrore_in_IsMontante()
        Return (Me.isMontanteSX Or Me.isMontanteDX)
    End Function
    Public Shared Sub AAA_PossibileErrore_in_IsMontante()
    End Sub
    Public Function isMontanteSX() As Boolean
        Return isAffiancatoDelBordoEsternoPrincipale_ByPos("SX")
    End Function
    Public Function isMontanteDX() As Boolean
        Return isAffiancatoDelBordoEsternoPrincipale_ByPos("DX")

    End Function

    Public Function isTraversoINF() As Boolean
        Return isAffiancatoDelBordoEsternoPrincipale_ByPos("INF")
    End Function
    Public Function isTraversoSUP() As Boolean
        Return isAffiancatoDelBordoEsternoPrincipale_ByPos("SUP")

    End Function

    Public Function isAffiancatoAggiunto() As Boolean
        Return isAffiancatoAggiunto_()
    End Function
    Public Function isAffiancatoAggiuntoSX() As Boolean
        Return isAffiancatoAggiunto_ByPos("SX")
    End Function
    Public Function isAffiancatoAggiuntoDX() As Boolean
        Return isAffiancatoAggiunto_ByPos("DX")
    End Function
    Public Function isAffiancatoAggiuntoINF() As Boolean
        Return isAffiancatoAggiunto_ByPos("INF")
    End Function
    Public Function isAffiancatoAggiuntoSUP() As Boolean
        Return isAffiancatoAggiunto_ByPos("SUP")
    End Function

    ''' <summary>
    ''' The item's position must equal the requested side, and both end vertices of that side of its
    ''' own outer edge must lie on the parent frame's outer edge. If either vertex is off it, the
    ''' member is not part of the main perimeter.
    ''' </summary>
    Private Function isAffiancatoDelBordoEsternoPrincipale_ByPos(paramPosizione As String) As Boolean
        AAA_PossibileErrore_in_IsMontante()
        If Not Me.getPosizione = paramPosizione Then Return False
        If Me.utility.IsNothing(Me.getBordoEsterno) Then Return False
        Dim paramIndiceLato As Integer = Me.getBordoEsterno.getIndiceDelLato_by_Posizione(paramPosizione)
        Dim pvert1 As myPoint = Me.getBordoEsterno.getVertice(paramIndiceLato).punto
        If Not getParentTelaio.getBordoEsterno.isPuntoSulBordo(pvert1) Then Return False
        Dim pvert2 As myPoint = getBordoEsterno.getVerticeSuccessivo(paramIndiceLato).punto
        If Not getParentTelaio.getBordoEsterno.isPuntoSulBordo(pvert2) Then Return False
        Return True

    End Function
    ''' <summary>
    ''' True only when no vertex of the item's own outer edge lies on the parent frame's outer edge,
    ''' i.e. the member touches the perimeter nowhere. An item without an outer edge gives False.
    ''' </summary>
    Private Function isAffiancatoAggiunto_() As Boolean
        If Me.utility.IsNothing(Me.getBordoEsterno) Then Return False
        For i = 0 To Me.getBordoEsterno.getNumeroDiVertici - 1
            Dim pvert1 As myPoint = Me.getBordoEsterno.getVertice(i).punto
            If (Me.getParentTelaio.getBordoEsterno.isPuntoSulBordo(pvert1)) Then
                Return False
            End If
            Dim pvert2 As myPoint = Me.getBordoEsterno.getVerticeSuccessivo(i).punto
            If (Me.getParentTelaio.getBordoEsterno.isPuntoSulBordo(pvert2)) Then
                Return False
            End If
        Next
        Return True


    End Function
    ''' <summary>
    ''' For a matching position this is the inverse of the main-perimeter test: it is True as soon
    ''' as either end vertex of that side leaves the parent frame's outer edge. A non-matching
    ''' position gives False, not True.
    ''' </summary>
    Private Function isAffiancatoAggiunto_ByPos(paramPosizione As String) As Boolean
        If Not Me.getPosizione = paramPosizione Then Return False
        If Me.utility.IsNothing(Me.getBordoEsterno) Then Return False
        Dim paramIndiceLato As Integer = Me.getBordoEsterno.getIndiceDelLato_by_Posizione(paramPosizione)
        Dim pvert1 As myPoint = Me.getBordoEsterno.getVertice(paramIndiceLato).punto
        If Not getParentTelaio.getBordoEsterno.isPuntoSulBordo(pvert1) Then Return True
        Dim pvert2 As myPoint = Me.getBordoEsterno.getVerticeSuccessivo(paramIndiceLato).punto
        If Not getParentTelaio.getBordoEsterno.isPuntoSulBordo(pvert2) Then Return True
        Return False

    End Function

    ''' <summary>
    ''' A side member has no child items, so both child queries return new empty lists.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As System.Collections.Generic.List(Of SerItem)
        Return New List(Of SerItem)
    End Function

    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Return New List(Of Luce)
    End Function

    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return Me.getParent.getLivelloPerDisegno
    End Function


    ''' <summary>
    ''' A command with a leading identifier is passed, minus that identifier, to the child with that
    ''' ID, and an unknown ID throws. Otherwise the key before "=" picks the field to set, and
    ''' unrecognised keys are ignored without error.
    ''' </summary>
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)

        If mc.hasPrimoIdentificativo Then
            Dim idDelSubItem As String = mc.getPrimoIdentificativoToUpper
            Dim subItem As SerItem = Me.getSubItemByID(idDelSubItem)
            If Me.utility.IsNothing(subItem) Then
                Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto)
            End If
            Dim mcSenzaPrimoIdentificativo As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo)
            subItem.applicaMC(mcSenzaPrimoIdentificativo)
        Else
            Select Case mc.getCommandBeforeEquals_ToUpper
                Case "SEZIONE"
                    Me.setSezione(mc.getValore)
                Case "POSIZIONE"
                    Me.posizione = mc.getValore
                Case "COLORE"
                    ' The colour is kept only in this field, not in the data manager, and
                    ' getColore falls back to the parent when it is empty.
                    _colore = mc.getValore

                Case "TIPO_GIUNZIONE1"
                    Me.setGiunzione1_tipo(mc.getValore)
                Case "TIPO_GIUNZIONE1_VIS"
                    Me.setGiunzione1_tipo_vis(mc.getValore)
                Case "TIPO_GIUNZIONE2"
                    Me.setGiunzione2_tipo(mc.getValore)
                Case "TIPO_GIUNZIONE2_VIS"
                    Me.setGiunzione2_tipo_vis(mc.getValore)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The clone gets a new ID under parentItem and stores nothing of its own; its reads go through
    ''' the link to this item.
    ''' </summary>
    Public Function getClone(parentItem As SerItem) As Affiancato
        Dim affiancatoClonato As New Affiancato(parentItem)
        affiancatoClonato._linkedAffiancato = Me
        Return affiancatoClonato
    End Function

    ''' <summary>
    ''' Writes only values that are set: a section above 0, a non-empty position or colour, and
    ''' joint types that are not Nothing. Each is written as "ID.KEY=value" with the keys applicaMC
    ''' accepts, so the output can be applied again. The getters used here follow the link, so a
    ''' clone writes the values of the item it points to.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String
        Dim mci As New MacroComandi
        If Me.getValorePropertySezione_or_NullSeNonSpecificata.HasValue AndAlso Me.getValorePropertySezione_or_NullSeNonSpecificata > 0 Then
            mci.addMC(Me.getID & ".SEZIONE=" & Me.getValorePropertySezione_or_NullSeNonSpecificata.Value.ToString)
        End If
        If Not utility.IsNullOrEmpty(Me.posizione) Then mci.addMC(Me.getID & ".POSIZIONE=" & Me.posizione)
        If Not utility.IsNullOrEmpty(_colore) Then mci.addMC(Me.getID & ".COLORE=" & _colore)

        If Not utility.IsNothing(Me.giunzione1_tipo) Then mci.addMC(Me.getID & ".TIPO_GIUNZIONE1=" & Me.giunzione1_tipo.codice)
        If Not utility.IsNothing(Me.giunzione1_tipo_vis) Then mci.addMC(Me.getID & ".TIPO_GIUNZIONE1_VIS=" & Me.giunzione1_tipo_vis.codice)
        If Not utility.IsNothing(Me.giunzione2_tipo) Then mci.addMC(Me.getID & ".TIPO_GIUNZIONE2=" & Me.giunzione2_tipo.codice)
        If Not utility.IsNothing(Me.giunzione2_tipo_vis) Then mci.addMC(Me.getID & ".TIPO_GIUNZIONE2_VIS=" & Me.giunzione2_tipo_vis.codice)
        Return mci.getMacroComandi
    End Function
    ''' <summary>
    ''' Always emits TYPE=2, then maps the side to a REF code: SUP→1, SX→2, DX→3, INF→4. A Nothing
    ''' position throws, with a message built from comandoParziale minus its last character, while
    ''' an empty or unknown position goes to Case Else.
    ''' </summary>
    Public Function getComandiDDX(comandoParziale As String) As String
        Dim cddx As New ComandiDDX
        cddx.addCDDX(comandoParziale & "TYPE=2")
        If Not utility.IsNothing(Me.posizione) Then
            Select Case Me.posizione
                Case "DX"
                    cddx.addCDDX(comandoParziale & "REF=3")
                Case "SX"
                    cddx.addCDDX(comandoParziale & "REF=2")
                Case "SUP"
                    cddx.addCDDX(comandoParziale & "REF=1")
                Case "INF"
                    cddx.addCDDX(comandoParziale & "REF=4")
                Case Else
                    cddx.addCDDX(comandoParziale & "TYPE=2")
            End Select
        Else
            Throw New Exception("Affiancato.getComandiDDX:" & vbNewLine & "inserire la posizione dell'affiancato settato in " & comandoParziale.Substring(0, comandoParziale.Length - 1) & ".")
        End If
        Return cddx.getComandiDDX
    End Function


    ''' <summary>
    ''' An empty colour of its own inherits the parent's colour.
    ''' </summary>
    Public Overrides Function getColore() As String
        If Not utility.IsNullOrEmpty(_colore) Then Return _colore
        Return getParent.getColore
    End Function

    Public Overrides Function getParentTelaio() As Telaio
        Return Me.getParent.getParentTelaio
    End Function
    Public Overrides Function getInfo() As String
        Return "--- Affiancato ---"
    End Function

    ''' <summary>
    ''' For each side of the outer edge, a sovralegno is taken only when that side refers to exactly
    ''' one item and that item is a Telaio, using the Telaio's value for the side's position. All
    ''' other sides get 0, and Cornice then resizes the outer edge by these per-side values.
    ''' </summary>
    Friend Overrides Function getBordoEsterno_x_TelaioMaggiorato(nomeBordo As String) As Bordo
        'getBordoEsterno_x_TelaioMaggiorato. Esegue la stessa routine de getBordoEsterno solo che 
        'considerando le sezione del relativo telaio maggiorato come previsto dai morsetti esistenti
        'che devono sovrapporsi all'affiancato. Se non fosse così si ha una intestatura delle lamiere
        'non precisa rispetto al'esistente. Tutto ciò per il telaio esterno che deve ricevere gli affiancati
        Dim cI As New Cornice(Nothing)
        If utility.IsNothing(Me.getBordoEsterno) Then Return Nothing

        For i = 0 To Me.getBordoEsterno.getNumeroDiVertici - 1
            Dim trattoDiBordo As Bordo.RiferimentiDelTrattoDiBordo = Me.getBordoEsterno.getVertice(i).TrattoDiBordo.getRiferimentoDelBordo

            'Verifico se il bordo esterno corrente è quello che contribuisce anche il bordo (e non un sormonto) 

            Dim sovralegno As Decimal = 0
            If Not utility.IsNothing(trattoDiBordo) Then
                Dim itemDiRiferimento As SerItem = Nothing
                If trattoDiBordo.itemsDiRiferimento.Count = 1 Then
                    itemDiRiferimento = trattoDiBordo.itemsDiRiferimento(0)
                End If
                ' When the reference list does not hold exactly one item, itemDiRiferimento stays
                ' Nothing, the TypeOf test fails and the sovralegno stays 0.
                If TypeOf itemDiRiferimento Is Telaio Then 'l'affiancato è superato da un Telaio
                    Dim telaioDiRiferimento As Telaio = itemDiRiferimento
                    Dim latoPos As String = Me.getBordoEsterno.getPosizione_by_IndiceDelLato(i)
                    sovralegno = telaioDiRiferimento.getSovralegnoByPosizioneDelLato(latoPos)
                End If
            End If

            cI.setSezioneDelLato_PerElementoEsterno(i, sovralegno)
        Next
        Return cI.getBordoRidimensionato_By_Sezioni(Me.getBordoEsterno)
    End Function

    Friend Function getNomeLocaleDelTrattoDiBordoInterno() As String
        Return "BORDO_INTERNO"

    End Function
    ''' <summary>
    ''' Works only when the parent frame sits inside an Anta. It compares this item's position code
    ''' with the code of the anta's handle side, and a missing handle side gives False.
    ''' </summary>
    Public Function isLatoManiglia() As Boolean
        'verifica che l'affiancato (anche prolungato) sia il LATO SERRATURA
        Dim telaioPadre = getParentTelaio()
        Dim antaPadre As Anta = Nothing
        If Not utility.IsNothing(telaioPadre) Then
            If TypeOf telaioPadre.getParent Is Anta Then
                antaPadre = telaioPadre.getParent
            Else
                Return False


            End If
        Else
            Return False
        End If
        Dim latoManigliaAnta As SerramentoTYPE.LatoManiglia = antaPadre.getLatoManiglia
        If utility.IsNothing(latoManigliaAnta) Then Return False
        If Me.getPosizione = latoManigliaAnta.codice Then Return True
        Return False

    End Function
    ''' <summary>
    ''' Checks whether the neighbouring sash's handle faces this member. A left member looks at the
    ''' previous sash and needs its handle on DX, and a right member looks at the next sash and
    ''' needs its handle on SX.
    ''' </summary>
    Public Function isLatoRiceventeManiglia() As Boolean
        Dim telaioPadre = getParentTelaio()
        Dim anteIndex As Integer
        Dim antaPadre As Anta = Nothing
        If Not utility.IsNothing(telaioPadre) Then
            If TypeOf telaioPadre.getParent Is Anta Then
                antaPadre = telaioPadre.getParent
            Else
                Return False


            End If
        Else
            Return False
        End If
        If Me.getPosizione = "SX" Then
            anteIndex = 0
            anteIndex = antaPadre.getAntaIndex - 1
            ' Sash indices are treated as starting at 1, so the first sash has no neighbour on its
            ' left.
            If anteIndex < 1 Then Return False
            Dim latoManigliaAnta As SerramentoTYPE.LatoManiglia = antaPadre.getParentGruppoAnte.getAnta(anteIndex).getLatoManiglia
            If utility.IsNothing(latoManigliaAnta) Then Return False
            If latoManigliaAnta.codice = "DX" Then Return True
            Return False

        ElseIf Me.getPosizione = "DX" Then
            anteIndex = 0
            anteIndex = antaPadre.getAntaIndex + 1
            ' Example: sash 2 of 3 with position DX → index 3, which is not above 3, so sash 3's
            ' handle side is checked for "SX".
            If anteIndex > antaPadre.getParentGruppoAnte.getNumeroAnte Then Return False
            Dim latoManigliaAnta As SerramentoTYPE.LatoManiglia = antaPadre.getParentGruppoAnte.getAnta(anteIndex).getLatoManiglia
            If utility.IsNothing(latoManigliaAnta) Then Return False
            If latoManigliaAnta.codice = "SX" Then Return True
            Return False

        Else
            Return False
        End If




    End Function



End Class
