''' <summary>
''' Telaio models a frame that may sit directly under a StrutturaSerramento, under an Anta, or under
''' another Telaio as that Telaio's cover frame, and it keeps its settings in the data manager under
''' keys passed through getDMPropertyName. Most getters resolve a value in layers: a linked Telaio
''' wins first, then the value stored on this instance, then a value inherited from the parent
''' GruppoAnte or the parent frame. Geometry hangs off a lazily created outer-edge Luce, whose
''' listaSubLuci hold the frame's lights, plus an optional outer-layer Luce, a cover Telaio and a
''' list of LatoDelTelaio sides. getMacroComandi writes the frame out as macro commands and
''' applicaMC replays them, reusing items from the available-items list by ID. getComandiDDX builds
''' DDX assignments from the lights and from data-manager expressions, and it resets the shared ddx
''' lists on each call.
''' </summary>
Public Class Telaio
    Inherits PelroVan.SerItem

#Region "Dichiarazioni"
    ''' <summary>
    ''' Data-manager property keys for this Telaio's own stored values; every read and write passes
    ''' them through getDMPropertyName first, and the private nullable properties below wrap them.
    ''' </summary>
    Const PR_TIPO_TELAIO$ = "PR_TIPO_TELAIO"
    Const PR_SEZIONE$ = "PR_SEZIONE"
    Const PR_SPESSORE$ = "PR_SPESSORE"
    Const PR_SPESSORE_ANTE$ = "PR_SPESSORE_ANTE"
    Const PR_TIPO_GIUNZIONE$ = "PR_TIPO_GIUNZIONE"
    Const PR_TIPO_GIUNZIONE_VIS$ = "PR_TIPO_GIUNZIONE_VIS"
    Const PR_INCASTRO_PANNELLO$ = "PR_INCASTRO_PANNELLO"
    Const PR_TIPO_LSE$ = "PR_TIPO_LSE"
    Const PR_COVER$ = "PR_COVER"
    ''' <summary>
    ''' Construction parameter ids for the cover's inner border on each side;
    ''' getBordinoDellaCover_by_PosizioneDelLato picks one by side position and reads it with
    ''' getParametroCostruttivo_DEC.
    ''' </summary>
    Const PAR_COVER_BORDINO_INT_SX$ = "PAR_COVER_BORDINO_INT_SX"
    Const PAR_COVER_BORDINO_INT_DX$ = "PAR_COVER_BORDINO_INT_DX"
    Const PAR_COVER_BORDINO_INT_SUP$ = "PAR_COVER_BORDINO_INT_SUP"
    Const PAR_COVER_BORDINO_INT_INF$ = "PAR_COVER_BORDINO_INT_INF"
    Const PR_BATTUTA_EST_TEL$ = "PR_BATTUTA_EST_TEL"
    ''' <summary>
    ''' Sovralegno parameter ids used by getSovralegnoByPosizioneDelLato when this Telaio is not a
    ''' sash frame, that is for the serramento frame and for cover frames.
    ''' </summary>
    Const PAR_SOVRALEGNO_DX$ = "PAR_SOVRALEGNO_DX"
    Const PAR_SOVRALEGNO_SX$ = "PAR_SOVRALEGNO_SX"
    Const PAR_SOVRALEGNO_SUP$ = "PAR_SOVRALEGNO_SUP"
    Const PAR_SOVRALEGNO_INF$ = "PAR_SOVRALEGNO_INF"

    ''' <summary>
    ''' Sovralegno parameter ids used instead of the plain ones when isTelaioDiUnAnta is true.
    ''' </summary>
    Const PAR_ANTA_SOVRALEGNO_DX$ = "PAR_ANTA_SOVRALEGNO_DX"
    Const PAR_ANTA_SOVRALEGNO_SX$ = "PAR_ANTA_SOVRALEGNO_SX"
    Const PAR_ANTA_SOVRALEGNO_SUP$ = "PAR_ANTA_SOVRALEGNO_SUP"
    Const PAR_ANTA_SOVRALEGNO_INF$ = "PAR_ANTA_SOVRALEGNO_INF"


    ''' <summary>
    ''' When set, tipoTelaio, getTipoGiunzione, tipoGiunzioneVis, getSezione, getSpessore,
    ''' getSpessoreAnte and hasCover all return the linked Telaio's answer and ignore this
    ''' instance's stored values; setAsLinkedTo is the only writer.
    ''' </summary>
    Dim linkedTelaio As Telaio = Nothing
    ''' <summary>
    ''' One LatoDelTelaio per name returned by getNomeLati, kept in step by
    ''' VerificaLati_e_RefreshDMProperties; the list itself is handed out by getLati.
    ''' </summary>
    Dim _lati As New List(Of LatoDelTelaio)
    ''' <summary>
    ''' Own colour; when empty, getColore falls back to the parent's colour, and getMacroComandi
    ''' emits it only when it is non-empty.
    ''' </summary>
    Friend colore As String

#Region "Detinizione profili telaio (esterno...)"
    ''' <summary>
    ''' Created on first call to getLuceBordoEsterno. getInfoGeometriche and the getAffiancato
    ''' functions read the field directly and return an empty result while it is still Nothing, so
    ''' they never create it.
    ''' </summary>
    Dim _luceBordoEsternoTelaio As Luce
    ''' <summary>
    ''' Optional outer-layer Luce; it is replaced through setLuceStratoEsterno so that its link to
    ''' the linked Telaio's outer-layer Luce is reapplied.
    ''' </summary>
    Dim _luceStratoEsterno As Luce
    ''' <summary>
    ''' The cover frame, a child Telaio whose parent is this instance; a child's isCover compares
    ''' itself against this field, so replacing it changes which child counts as the cover.
    ''' </summary>
    Dim _TelaiettoPerCover As Telaio

    ''' <summary>
    ''' Items registered through addItemDisponibile; macro replay looks them up by ID to reuse an
    ''' existing Luce instead of creating one, and getListOfSubItemsDiPrimoLivello lists them only
    ''' when optIncludiItemsRiutilizzabili is set.
    ''' </summary>
    Dim _listaItemsDisponibili As New List(Of SerItem)

#End Region

#End Region

#Region "Costruttori"
    ''' <summary>
    ''' The new Telaio takes a fresh ID from the serramento and writes Nothing into section,
    ''' thickness and sash thickness, so getSezione and getSpessore fall back to inherited values
    ''' until something is stored; the type starts as TelaioStandard.
    ''' </summary>
    Sub New(ByVal parentItem As SerItem)
        MyBase.New(parentItem.getSerramento)
        setParent(parentItem)
        Me.ID = getSerramento.getNewUnusedID
        Me.sezione = Nothing
        Me.spessore = Nothing
        Me.spessoreAnte = Nothing
        Me.setTipoTelaio(SerramentoTYPE.TipoTelaio.TelaioStandard)
    End Sub
#End Region

#Region "TIPO TELAIO (NORMALE/PERSONALIZZATO)"
    ''' <summary>
    ''' A linked Telaio's type wins; otherwise the stored code is turned back into a TipoTelaio by
    ''' getTipoTelaioFromCodice.
    ''' </summary>
    ReadOnly Property tipoTelaio As SerramentoTYPE.TipoTelaio
        Get
            If Not utility.IsNothing(linkedTelaio) Then
                Return linkedTelaio.tipoTelaio
            End If

            Return SerramentoTYPE.TipoTelaio.getTipoTelaioFromCodice(getDataManager.getSerValore(getDMPropertyName(PR_TIPO_TELAIO)).codice)
        End Get
    End Property
    ''' <summary>
    ''' Stores the type's code string, or Nothing for no type; the private String overload further
    ''' down maps macro codes onto this one.
    ''' </summary>
    Friend Sub setTipoTelaio(ByVal value As SerramentoTYPE.TipoTelaio)
        If utility.IsNothing(value) Then
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_TELAIO), Nothing, Nothing)
        Else
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_TELAIO), value.getCodice, Nothing)
        End If
    End Sub

    Private Sub NOTA_TipoGiunzione()
    End Sub


#End Region

#Region "Bordo esterno, contorni interni/esterni di Telaio e ante. cover e stratoesterno"

    Public Shared Sub NOTE_LuceStratoEsterno()
    End Sub

    ''' <summary>
    ''' Returns the raw stored junction code, possibly a single code or four codes separated by
    ''' hyphens; getMacroComandi emits this raw string so the split form survives a round trip.
    ''' </summary>
    Private Function getTipoGiunzioneSTR_FromProperty() As String
        Return getSerramento.getDataManager.getSerValore(getDMPropertyName(PR_TIPO_GIUNZIONE)).codice
    End Function

    ''' <summary>
    ''' The stored code is either one code shared by every junction or exactly four hyphen-separated
    ''' codes indexed from zero: with A-B-C-D, index 2 yields C, while a single code A is returned
    ''' for any index. Any other number of parts throws. IndexOf must be greater than 0, so a code
    ''' starting with a hyphen is taken whole. An empty part, as index 1 of A--C-D, yields Nothing.
    ''' </summary>
    Private Function getTipoGiunzione_FromProperty(ByVal giunzioneIndex As Integer) As SerramentoTYPE.TipoGiunzione
        Dim codTipoGiunzione$ = getTipoGiunzioneSTR_FromProperty()
        If String.IsNullOrEmpty(codTipoGiunzione) Then Return Nothing
        Dim codSingolo$
        If codTipoGiunzione.IndexOf("-") > 0 Then
            Dim arr$() = codTipoGiunzione.Split("-")
            If arr.Length <> 4 Then Throw New Exception("Errore, giunzione non riconosiuta: " & codTipoGiunzione)
            codSingolo = arr(giunzioneIndex)
        Else
            codSingolo = codTipoGiunzione
        End If
        If String.IsNullOrEmpty(codSingolo) = False Then
            Return SerramentoTYPE.TipoGiunzione.getTipoGiunzione_by_Codice(codSingolo)
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Unlike the junction code, the visible junction code is never split; the whole stored string
    ''' is looked up as one TipoGiunzione.
    ''' </summary>
    Private Function getTipoGiunzioneVis_FromProperty() As SerramentoTYPE.TipoGiunzione
        Dim codice$ = getSerramento.getDataManager.getSerValore(getDMPropertyName(PR_TIPO_GIUNZIONE_VIS)).codice
        If utility.IsNothing(codice) = False Then
            Return SerramentoTYPE.TipoGiunzione.getTipoGiunzione_by_Codice(codice)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Resolution order: linked Telaio, then this frame's stored code for the index, then, for a
    ''' sash frame of an Anta with index above 1, the first Anta's frame for the same index. The
    ''' first Anta's own frame returns Nothing when nothing is stored, which ends the recursion;
    ''' cover frames and the serramento frame also end with Nothing.
    ''' </summary>
    Friend Function getTipoGiunzione(ByVal giunzioneIndex As Integer) As SerramentoTYPE.TipoGiunzione
        If utility.IsNothing(linkedTelaio) = False Then Return linkedTelaio.getTipoGiunzione(giunzioneIndex)

        Dim tGiunz As SerramentoTYPE.TipoGiunzione = getTipoGiunzione_FromProperty(giunzioneIndex)
        If utility.IsNothing(tGiunz) = False Then Return tGiunz

        'NOTA: recupero e valorizzazione del tipo di giunzione dell'anta.
        If isTelaioDiUnAnta() Then
            ' isTelaioDiUnAnta only rules out covers and the serramento frame, so this assignment
            ' relies on the parent actually being an Anta.
            Dim thisAnta As Anta = getParent()
            If thisAnta.getAntaIndex > 1 Then  'Per qualunque anta oltre la prima (e quindi almeno la seconda) il tipo di giunzione di default è quello della prima anta
                Return DirectCast(thisAnta.getParent, GruppoAnte).getAnta(1).getTelaio.getTipoGiunzione(giunzioneIndex)
            End If
        ElseIf isCover() Then
            'Vedere lo script che spiega come vengono gestite le giunzioni del Cover... utile se per caso in futuro si dovrano 
            'gestire accavallamenti diversi tra telaio e cover
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Same resolution chain as getTipoGiunzione, applied to the single visible junction code, so a
    ''' later Anta inherits the first Anta's visible junction when it has none of its own.
    ''' </summary>
    Friend Function tipoGiunzioneVis() As SerramentoTYPE.TipoGiunzione
        If utility.IsNothing(linkedTelaio) = False Then Return linkedTelaio.tipoGiunzioneVis
        Dim tGiunzVis = getTipoGiunzioneVis_FromProperty()
        If utility.IsNothing(tGiunzVis) = False Then Return tGiunzVis

        'NOTA: recupero e valorizzazione del tipo di giunzione dell'anta.
        If isTelaioDiUnAnta() Then
            Dim thisAnta As Anta = getParent()
            If thisAnta.getAntaIndex > 1 Then  'Per qualunque anta oltre la prima (e quindi almeno la seconda) il tipo di giunzione di default è quello della prima anta
                Return DirectCast(thisAnta.getParent, GruppoAnte).getAnta(1).getTelaio.tipoGiunzioneVis()
            End If
        ElseIf isCover() Then
            'Vedere lo script che spiega come vengono gestite le giunzioni del Cover... utile se per caso in futuro si dovrano 
            'gestire accavallamenti diversi tra telaio e cover
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Nullable stored value; getIncastroPannello resolves it through the frame hierarchy when it
    ''' is Nothing.
    ''' </summary>
    Private Property incastro_pannello As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_INCASTRO_PANNELLO))
        End Get
        Set(ByVal value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_INCASTRO_PANNELLO), value, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Fixed item type code for every Telaio, whatever its position in the structure.
    ''' </summary>
    Public Overrides Function getItemTypeCode() As String
        Return "#TELAIO"
    End Function

    ''' <summary>
    ''' The base class stores the border first, the same border is then given to the outer-edge
    ''' Luce, and only afterwards are the segments tagged, because impostaRiferimentiPerBordoEsterno
    ''' reads the vertices of the border just set.
    ''' </summary>
    Friend Overrides Sub setBordoEsternoEdInterno(ByVal bordo As Bordo)
        MyBase.setBordoEsternoEdInterno(bordo)

        getLuceBordoEsterno.setBordoEsternoEdInterno(bordo)

        Me.impostaRiferimentiPerBordoEsterno()
    End Sub

    ''' <summary>
    ''' Tags the segment leaving each vertex with this Telaio and a local name built from the vertex
    ''' index, so vertex 2 gets BET_LATO_2; getLatoIndex_from_NomeLocale turns such a name back into
    ''' the index.
    ''' </summary>
    Private Sub impostaRiferimentiPerBordoEsterno()
        For i As Integer = 0 To getBordoEsterno.getNumeroDiVertici - 1
            getBordoEsterno.getVertice(i).TrattoDiBordo.setRiferimentiDelBordo(Me, getNomeLocaleDelTrattoDiBordo_by_Index(i))
        Next
    End Sub
    ''' <summary>
    ''' The ID is composed from Me.ID at the moment of the first call, so a Telaio with ID T3 gets
    ''' an outer-edge Luce with ID T3._LUCE_EST; later changes to Me.ID do not rebuild it.
    ''' </summary>
    Private Function getLuceBordoEsterno() As Luce
        If utility.IsNothing(_luceBordoEsternoTelaio) Then
            _luceBordoEsternoTelaio = New Luce(Me, Me.ID & "._LUCE_EST")
        End If
        Return _luceBordoEsternoTelaio
    End Function
    ''' <summary>
    ''' Lets callers tell the outer-edge Luce apart from the other lights; calling it creates the
    ''' outer-edge Luce if it does not exist yet.
    ''' </summary>
    Friend Function isLuceBordoEsterno(ByVal luceDaVerificare As Luce)
        Return getLuceBordoEsterno.Equals(luceDaVerificare)
    End Function
    Public Function getLuceBordoEsterno_x_PerTelaiPersonalizzati() As Luce
        Return Me.getLuceBordoEsterno
    End Function


    ''' <summary>
    ''' getLuce1 and setLuce1 add to and replace entries in the list returned here, and several DDX
    ''' and macro paths count its entries to decide how many lights the frame has.
    ''' </summary>
    Public Function getListaSubLuciDelTelaio() As List(Of Luce)
        Return getLuceBordoEsterno.listaSubLuci
    End Function

    ''' <summary>
    ''' Has a side effect: when the frame has no lights yet, a new Luce with no ID is appended, so
    ''' every caller receives a light at index 0.
    ''' </summary>
    Public Function getLuce1() As Luce
        If getListaSubLuciDelTelaio.Count = 0 Then
            getListaSubLuciDelTelaio.Add(New Luce(Me, Nothing))
        End If
        Return getListaSubLuciDelTelaio()(0)
    End Function
    Public Function getLuceStratoEsterno() As Luce
        Return _luceStratoEsterno
    End Function
    ''' <summary>
    ''' Re-running the link check here keeps the new outer-layer Luce paired with the linked
    ''' Telaio's outer-layer Luce without the caller having to call setAsLinkedTo again.
    ''' </summary>
    Friend Sub setLuceStratoEsterno(ByVal LuceStratoEsterno As Luce)
        _luceStratoEsterno = LuceStratoEsterno
        Me.Verifica_LuceStratoEsterno_Linked()
    End Sub
    ''' <summary>
    ''' Only defined when the frame has exactly one light; among every GruppoAnte found under it,
    ''' excluding cover items, the one with the largest height times width of its border wins. A
    ''' group without a border never replaces the current choice, and a choice without a border is
    ''' always replaced. With 1000x800 (800000) against 600x1200 (720000) the first stays; ties keep
    ''' the earlier one.
    ''' </summary>
    Public Function getGruppopAntePrincipale() As GruppoAnte
        Dim l As Luce
        Dim thisGruppoAnte As GruppoAnte

        If getListaSubLuciDelTelaio.Count <> 1 Then Return Nothing

        l = getLuce1()

        thisGruppoAnte = Nothing
        For Each objLuciSotto As SerItem In l.getListaSubItemsDelSerramento_SenzaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf (objLuciSotto) Is GruppoAnte Then
                If utility.IsNothing(thisGruppoAnte) Then
                    thisGruppoAnte = objLuciSotto
                Else
                    Dim newGruppoAnte As GruppoAnte = objLuciSotto
                    If utility.IsNothing(newGruppoAnte.getBordo("")) = False Then
                        If utility.IsNothing(thisGruppoAnte.getBordo("")) OrElse newGruppoAnte.getBordo("").getAltezza * newGruppoAnte.getBordo("").getLarghezza > thisGruppoAnte.getBordo("").getAltezza * thisGruppoAnte.getBordo("").getLarghezza Then
                            thisGruppoAnte = newGruppoAnte
                        End If
                    End If
                End If
            End If
        Next
        Return thisGruppoAnte
    End Function

    ''' <summary>
    ''' Ritorna la Luce principale leggendone il solo bprdo esterno. Ignora il bordo arcuato in quanto basata su Verface
    ''' E' il top, indipendentemente se si tartta di Luce con o senza SubLuci o Bugate
    ''' </summary>
    ''' <returns></returns>
    Public Function getLucePrincipale() As Luce
        ' Candidates are leaf lights only, that is not the outer-edge Luce, without sub-lights,
        ' and with getParentTelaio equal to this instance, so lights of nested sash frames are
        ' skipped. The largest border area wins; if either candidate lacks a border the earlier
        ' one is kept. Returns Nothing when no candidate exists.
        Dim oLuce As Luce = Nothing
        For Each objLuci As SerItem In getListaSubItemsDelSerramento_SenzaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf (objLuci) Is Luce Then
                Dim luce As Luce = DirectCast(objLuci, Luce)
                If Not luce.isLuceBordoEsternoDelTelaio AndAlso Not luce.hasSubLuci AndAlso luce.getParentTelaio.Equals(Me) Then   'se è luce principale NON può avere sublici e quindi DEVE essere ultima luce è.... se ha sulici non è luce principale.
                    If utility.IsNothing(oLuce) Then
                        oLuce = luce
                    Else
                        If utility.IsNothing(oLuce.getBordo("")) = False AndAlso utility.IsNothing(luce.getBordo("")) = False Then
                            If luce.getBordo("").getAltezza * luce.getBordo("").getLarghezza > oLuce.getBordo("").getAltezza * oLuce.getBordo("").getLarghezza Then
                                oLuce = luce
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return oLuce
    End Function
    ''' <summary>
    ''' Replaces light 1 in place and assumes the list is not empty; applicaMC_setLuce1ByID calls
    ''' getLuce1 first, which guarantees an entry at index 0.
    ''' </summary>
    Private Sub setLuce1(ByVal luce1 As Luce)

        getListaSubLuciDelTelaio()(0) = luce1
    End Sub

    ''' <summary>
    ''' Without a link, every light's own link is cleared; with a link, only the outer-edge Luce is
    ''' refreshed, and the sides are not touched.
    ''' </summary>
    Public Sub refreshFigli()
        If utility.IsNothing(linkedTelaio) Then
            For i As Integer = 0 To getListaSubLuciDelTelaio.Count - 1
                getListaSubLuciDelTelaio()(i).setAsLinkedTo(Nothing)
            Next
        Else
            If utility.IsNothing(getLuceBordoEsterno()) = False Then 'Il bordo della luce è protetto
                getLuceBordoEsterno.refresh
            End If
            'LATI NON NECESSITANO DI REFRESH
        End If

    End Sub
    Overrides Function getLinkedObject() As SerItem
        Return linkedTelaio
    End Function


    ''' <summary>
    ''' A fresh list is built in a fixed order: outer-edge Luce, outer-layer Luce when set, the
    ''' sides, the cover when requested and present, then reusable items that are not already in the
    ''' list, so each item appears at most once.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(ByVal opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Dim retListSubItem As New List(Of SerItem) 'ritorna un nuovo array per evitare che eventuali modifiche 
        retListSubItem.Add(getLuceBordoEsterno)    'aggiuste la lista degli items
        If Not utility.IsNothing(_luceStratoEsterno) Then retListSubItem.Add(_luceStratoEsterno)

        For Each splitItem As SerItem In _lati
            retListSubItem.Add(splitItem)
        Next
        If opzioni.optIncludiCover = True AndAlso Not utility.IsNothing(_TelaiettoPerCover) Then
            retListSubItem.Add(_TelaiettoPerCover)
        End If

        If opzioni.optIncludiItemsRiutilizzabili = True Then
            For Each item As SerItem In _listaItemsDisponibili
                If Not retListSubItem.Contains(item) Then retListSubItem.Add(item)
            Next
        End If

        Return retListSubItem
    End Function

    ''' <summary>
    ''' The outer-edge Luce comes first, followed by everything its own recursive search returns, so
    ''' the frame's lights appear in the order that search produces them.
    ''' </summary>
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(ByVal TipoEsplorazioneRicorsiva As SerItem.TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Dim retListSubItem As New List(Of Luce) From {getLuceBordoEsterno}   'ritorna un nuovo array per evitare che eventuali modifiche aggiuste la lista degli items
        retListSubItem.AddRange(getLuceBordoEsterno.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva)) 'proseguo la ricerca ricorsiva sulle luci figlie
        Return retListSubItem
    End Function
    ''' <summary>
    ''' Links this Telaio and mirrors the link on the outer-edge Luce, which points at the linked
    ''' frame's outer-edge Luce, or clears it when linkedItem is Nothing; the outer-layer Luce is
    ''' paired last.
    ''' </summary>
    Friend Sub setAsLinkedTo(ByVal linkedItem As Telaio)
        linkedTelaio = linkedItem
        If utility.IsNothing(linkedItem) Then
            getLuceBordoEsterno.setAsLinkedTo(Nothing)
        Else
            getLuceBordoEsterno.setAsLinkedTo(linkedItem.getLuceBordoEsterno)
        End If

        Me.Verifica_LuceStratoEsterno_Linked()

    End Sub
    ''' <summary>
    ''' Pairs the outer-layer Luce with the linked frame's outer-layer Luce, which may itself be
    ''' Nothing; nothing happens when this frame has no outer-layer Luce. Both setLuceStratoEsterno
    ''' and setAsLinkedTo call it, so the result is the same whichever of the two runs first.
    ''' </summary>
    Private Sub Verifica_LuceStratoEsterno_Linked()
        If utility.IsNothing(linkedTelaio) Then
            If utility.IsNothing(_luceStratoEsterno) = False Then
                _luceStratoEsterno.setAsLinkedTo(Nothing)
            End If
        Else
            If utility.IsNothing(_luceStratoEsterno) = False Then
                _luceStratoEsterno.setAsLinkedTo(linkedTelaio._luceStratoEsterno)
            End If
        End If
    End Sub

#End Region

#Region "spessore e sezione"
    ''' <summary>
    ''' Nullable stored section; getSezione uses it before any inherited value, and getMacroComandi
    ''' emits it only when it is not negative.
    ''' </summary>
    Private Property sezione As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SEZIONE))
        End Get
        Set(ByVal value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_SEZIONE), value, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' True when the stored expression is the configuration marker, either
    ''' EXP_VALORE_DA_CONFIGURAZIONE or the literal =#CFG; getComandiDDX then omits the _SEZ
    ''' assignment and leaves the section to the configuration.
    ''' </summary>
    Friend Function isSezioneDaConfigurazione() As Boolean
        Dim espression$ = getDataManager.getSerExpression(getDMPropertyName(PR_SEZIONE))
        isSezioneDaConfigurazione = espression = EXP_VALORE_DA_CONFIGURAZIONE _
                                    Or espression = "=#CFG"
    End Function

    Public Overrides Function getSezione() As Decimal
        'LA SEZIONE DI un telaio è legata alla sezione tipologica della categoria di appartenenz.
        'Se il telaio appartiene a una anta allora il suo spessore  (tranne che nei cover) è
        'ereditata dallo spessore della/e parente (Cover a parte)
        'NOTA: non utulizzo getSpessore poiche che distiguerebbe lo spessore in funzione delle ante mentre per la sezione è invece 
        'Pe telaio, ovvero la sezione può variare solo in caso di telai personalizzati così come lo spessore


        If Not utility.IsNothing(linkedTelaio) Then Return linkedTelaio.getSezione


        ' A stored section beats inheritance; without one, only a sash frame inherits, from its
        ' GruppoAnte's getSezioneTelaio, and every other Telaio yields 0 instead of asking the
        ' parent frame as getSpessore does.
        Dim oSezione As Decimal? = sezione
        If oSezione.HasValue Then Return oSezione.Value
        If utility.IsNothing(getParent) Then Return 0

        If TypeOf getParent() Is Anta Then
            Dim thisGruppoAnte As GruppoAnte = DirectCast(getParent, Anta).getParentGruppoAnte
            Return thisGruppoAnte.getSezioneTelaio
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Nullable stored thickness; getMacroComandi emits it whenever it is set, even when negative,
    ''' unlike the section.
    ''' </summary>
    Private Property spessore As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SPESSORE))
        End Get
        Set(ByVal value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_SPESSORE), value, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Resolution order is: the linked frame; for a sash frame, its own sash thickness; its own
    ''' thickness; 0 with no parent; the group's input thickness when the parent is an Anta; 0 when
    ''' the parent has no frame. Otherwise the parent frame's stored value is used, or its resolved
    ''' thickness when it has none stored.
    ''' </summary>
    Public Overrides Function getSpessore() As Decimal
        'LO SPESSORE DI UN TELAIO VIENE GESTITO COME Sovrallegno è legato allo spessore delle ante
        'LO SPESSORE DELL'ANTA può variare, se l'anta ne ha definito uno personalizzato o se ha
        ' un sovrallegno:   SpessoreTelaio = SpessoreAnta - 2 * SOVRALLEGNO
        'lo spessore delle ante dipende dallo spessore della configurazione di default oppure anch'esso
        'può aver subito modifiche in fase di configurazione  (PARAMETRI SPESSORE ANTA)
        If Not utility.IsNothing(linkedTelaio) Then Return linkedTelaio.getSpessore

        ' For a sash frame the sash thickness is checked before the frame's own thickness, so when
        ' both are stored the sash value is the one returned.
        If Not utility.IsNothing(getParent) AndAlso TypeOf getParent() Is Anta Then
            If spessoreAnte.HasValue Then Return spessoreAnte.Value
        End If
        Dim oSpessore As Decimal? = spessore
        If oSpessore.HasValue Then Return oSpessore.Value

        If utility.IsNothing(getParent) Then Return 0
        If TypeOf getParent() Is Anta Then
            ' The Anta's parent is cast directly to GruppoAnte; any other parent type would raise
            ' an InvalidCastException here.
            Return DirectCast(getParent().getParent, GruppoAnte).getSpessoreTelaio_da_Input
        ElseIf utility.IsNothing(getParent) OrElse utility.IsNothing(getParent.getParentTelaio) Then
            Return 0
        Else
            'Il telaio del serramento torna solo lo spessore nel telaio della cover ritorna lo spessore relativo all'anta
            Dim oSpessoreParent As Decimal? = getParent.getParentTelaio.spessore
            If oSpessoreParent.HasValue Then Return oSpessoreParent.Value
            Return getParent.getParentTelaio.getSpessore
        End If
    End Function
    ''' <summary>
    ''' Nullable stored sash thickness; getSpessore prefers it for sash frames and getSpessoreAnte
    ''' returns it first.
    ''' </summary>
    Private Property spessoreAnte As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SPESSORE_ANTE))
        End Get
        Set(ByVal value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_SPESSORE_ANTE), value, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' The function returns Integer, so every Decimal it resolves is converted on return with
    ''' Visual Basic's rounding to the nearest even integer on ties: 68.5 becomes 68 and 69.5
    ''' becomes 70.
    ''' </summary>
    Public Function getSpessoreAnte() As Integer
        '-la funzione viene invocata esclusivamente per il calcolo del tipo di telaio ANTE per il selettivo ddx.
        'Pertanto se non è definito uno spessore ANTE, in forma personalizzata o di serie
        'non trattandosi di un elemento "costruttivo" ma solo dimensionale , ritorno lo spessore del telaio

        If Not utility.IsNothing(linkedTelaio) Then Return linkedTelaio.getSpessoreAnte
        If spessoreAnte.HasValue Then Return spessoreAnte
        'NOTA: possono essere Ante
        If utility.IsNothing(getParent.getParentTelaio) Then Return getSpessore()
        ' A sash frame takes its GruppoAnte's input thickness, and any other frame, such as a
        ' cover, recurses into the parent frame's getSpessoreAnte.
        If TypeOf getParent() Is Anta Then
            Return DirectCast(getParent.getParent(), GruppoAnte).getSpessoreTelaio_da_Input
        Else
            'Quando non sono ante vado a recuperare lo spessore ANTE dal telaio genitore
            Return getParent().getParentTelaio.getSpessoreAnte
        End If
    End Function
#End Region

#Region "LUCE STRATO ESTERNO"
    ''' <summary>
    ''' String codes exposed to Friend callers; getTipoLuceStratoEsterno returns whatever string is
    ''' stored under PR_TIPO_LSE without checking it against them.
    ''' </summary>
    Friend Const TIPO_LSE_LuceBordoEsterno$ = "LBE"
    Friend Const TIPO_LSE_LuceFraMontanti$ = "LFM"

    Private Property TipoLuceStratoEsterno As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_TIPO_LSE))
        End Get
        Set(ByVal value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_LSE), value, Nothing)
        End Set
    End Property
    Public Function getTipoLuceStratoEsterno() As String
        Return TipoLuceStratoEsterno
    End Function

#End Region

#Region "Cover e ingombri sovrascorrevoli per antaApre"
    ''' <summary>
    ''' Nullable stored value; getBattutaEsternoTelaio reads Nothing as 0, and getMacroComandi emits
    ''' it only when it is not negative.
    ''' </summary>
    Private Property battutaEsternoTelaio As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_EST_TEL))
        End Get
        Set(ByVal value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_EST_TEL), value, Nothing)
        End Set
    End Property

    Friend Function getBattutaEsternoTelaio() As Decimal
        Dim oBattuta As Decimal? = battutaEsternoTelaio
        If oBattuta.HasValue Then Return oBattuta.Value
        Return 0
    End Function

    ''' <summary>
    ''' A linked frame decides; otherwise only the exact stored string S counts as having a cover,
    ''' and Nothing or any other value means no cover.
    ''' </summary>
    Public Function hasCover() As Boolean
        If utility.IsNothing(linkedTelaio) = False Then Return linkedTelaio.hasCover

        Dim val$ = getDataManager.getSerValoreSTR(getDMPropertyName(PR_COVER))
        If utility.IsNothing(val) = False AndAlso val = "S" Then
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' True only when the parent is a Telaio whose _TelaiettoPerCover is this very instance; a
    ''' Telaio under another Telaio that is not registered there is not a cover, and
    ''' isTelaioDiUnAnta then reports it as a sash frame.
    ''' </summary>
    Public Overrides Function isCover() As Boolean
        If TypeOf getParent() Is Telaio Then
            Dim oParentTelaio As Telaio = getParent()
            If Not utility.IsNothing(oParentTelaio._TelaiettoPerCover) AndAlso oParentTelaio._TelaiettoPerCover.Equals(Me) Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Indica se il telaio è un cover avente come parent il telaio delregitro
    ''' </summary>
    ''' <returns></returns>
    Public Function isCoverTelaioDelSerramento() As Boolean
        If Not Me.isCover Then Return False
        Return CType(getParent(), Telaio).isTelaioDelSerramento
    End Function
    ''' <summary>
    ''' Same check as isCoverTelaioDelSerramento, but asking whether the parent frame belongs to an
    ''' Anta.
    ''' </summary>
    Public Function isCoverTelaioDiUnAnta() As Boolean
        If Not Me.isCover Then Return False
        Return CType(getParent(), Telaio).isTelaioDiUnAnta
    End Function

    ''' <summary>
    ''' This getter changes state: when hasCover is false it drops any existing cover, and when true
    ''' it creates one on demand with this frame as parent. Turning the cover off and on again
    ''' therefore produces a new cover with a new ID.
    ''' </summary>
    Public Function getTelaiettoPerCover() As Telaio
        If Not hasCover() Then
            _TelaiettoPerCover = Nothing
            Return Nothing
        End If
        If utility.IsNothing(_TelaiettoPerCover) Then
            _TelaiettoPerCover = New Telaio(Me)
        End If
        Return _TelaiettoPerCover
    End Function

#End Region


#Region "Macro-Comandi"
    ''' <summary>
    ''' Output order matters for replay: own properties first, then light IDs before each light's
    ''' own commands, then the outer layer and the cover, each preceded by the command that creates
    ''' or renames it. For a Telaio_No_Telaio frame the property lines are skipped and only the
    ''' sub-item part is written. A line looks like the ID followed by .SEZIONE=68.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String
        Dim mc As New MacroComandi
        If Me.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then GoTo manageSubItem
        If Not utility.IsNothing(Me.tipoTelaio) Then mc.addMC(getID() & ".TIPO_TELAIO=" & tipoTelaio.getCodice())

        If sezione IsNot Nothing AndAlso sezione >= 0 Then mc.addMC(getID() & ".SEZIONE=" & sezione.ToString())
        If Not battutaEsternoTelaio Is Nothing AndAlso battutaEsternoTelaio >= 0 Then mc.addMC(getID() & ".BATTUTA_EST_TEL=" & battutaEsternoTelaio.ToString())
        If spessore IsNot Nothing Then mc.addMC(getID() & ".SPESSORE=" & spessore.ToString())
        If spessoreAnte IsNot Nothing Then mc.addMC(getID() & ".SPESSORE_ANTE=" & spessoreAnte.ToString())

        Dim tipoGiunzioneStr$ = getTipoGiunzioneSTR_FromProperty()
        If Not String.IsNullOrEmpty(tipoGiunzioneStr) Then mc.addMC(getID() & ".TIPO_GIUNZIONE=" & tipoGiunzioneStr)
        If Not utility.IsNothing(getTipoGiunzioneVis_FromProperty()) Then mc.addMC(getID() & ".TIPO_GIUNZIONE_VIS=" & getTipoGiunzioneVis_FromProperty.codice)

        If Not utility.IsNullOrEmpty(colore) Then mc.addMC(getID() & ".COLORE=" & colore)
        If incastro_pannello IsNot Nothing Then mc.addMC(getID() & ".INCASTRO_PANNELLO=" & incastro_pannello.ToString())

' Everything from here on is written for every frame type; the type only decides which lights are
' described.
manageSubItem:
        'Se modifico il nome dell'oggetto contenuto devo rinominare anche il parent

        If tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioStandard Then
            If getListaSubLuciDelTelaio.Count <> 0 Then
                'Devo gestire anche la possibilità che il telaio standard contenga più di una luce e non solo una (le luci secondarie non frazionano le dimensioni come un traverso
                'Esempio luna con luce cielo
                If getListaSubLuciDelTelaio.Count = 1 Then
                    mc.addMC(getID() & ".getLuce1().ID=" & getLuce1.getID)
                    mc.addMC(getLuce1.getMacroComandi)
                Else
                    Throw New Exception("Funzione non ancora implementata: telaio con più luci.")
                End If
            End If
        ElseIf tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioPersonalizzato Then
            mc.addMC(getID() & ".getLuceBordoEsterno().ID=" & getLuceBordoEsterno.getID)
            'Personalizzo strato esterno e (se ha sublici) strato interno non Bordati

            If getListaSubLuciDelTelaio.Count = 1 Then
                mc.addMC(getID() & ".getLuce1().ID=" & getLuce1.getID)
            End If

            mc.addMC(getLuceBordoEsterno.getMacroComandi)
        ElseIf Me.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
            If getListaSubLuciDelTelaio.Count = 1 Then
                mc.addMC(getID() & ".getLuce1().ID=" & getLuce1.getID)
            End If
            mc.addMC(getLuceBordoEsterno.getMacroComandi)
        Else
            Throw New Exception("Impossibile generare i macro-comandi per un telaio con 'Tipo telaio' non definto!")
        End If

        'Se ha uno strato esterno lo ridefinisco
        If Not utility.IsNothing(getLuceStratoEsterno()) Then
            mc.addMC(getID() & ".setLuceLSEByID(" & getLuceStratoEsterno.getID & ")")
            mc.addMC(getLuceStratoEsterno.getMacroComandi)
        End If

        ' Uses the field and not getTelaiettoPerCover, so writing macros never creates or drops a
        ' cover; both the stored flag and an existing cover are required.
        If Me.hasCover AndAlso Not utility.IsNothing(_TelaiettoPerCover) Then
            mc.addMC(getID() & ".addTelaiettoCover(" & _TelaiettoPerCover.getID & ")")
            mc.addMC(_TelaiettoPerCover.getMacroComandi)
        End If

        Return mc.getMacroComandi
    End Function

    ''' <summary>
    ''' Dispatch order: a bare getLuce1() only makes sure light 1 exists; commands with a leading
    ''' identifier are forwarded, with that identifier removed, to light 1, to the outer-edge Luce,
    ''' or to the sub-item with that ID; function forms come next; anything else must be a property
    ''' assignment.
    ''' </summary>
    Public Overrides Sub applicaMC(ByVal mc As MacroComandiConParser.MacroComando)
        If mc.getComandoCompleto_toUpper = "getLuce1()".ToUpper Then
            'Questa funzione viene richiamata quando il telaio ha una sola luce... e questo comando serve solo per definire l'id della luce assente
            getLuce1()
            Return
        ElseIf mc.hasPrimoIdentificativo Then
            Dim primoIdentif As String = mc.getPrimoIdentificativoToUpper
            Dim mc1 As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo)

            If primoIdentif = "getLuce1()".ToUpper Then
                If Me.tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioStandard Or Me.tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioPersonalizzato Then
                    'Se il telaio è definito come standard o personalizzato la prima luce è sempre presente
                End If
                getLuce1.applicaMC(mc1)
                Return
            ElseIf primoIdentif = "getLuceBordoEsterno()".ToUpper Then
                getLuceBordoEsterno.applicaMC(mc1)
                Return
            End If

            ' The sub-item is searched with the upper-cased identifier, and an identifier that
            ' matches nothing throws with the full command in the message.
            Dim itemSottostante As SerItem = getSubItemByID(primoIdentif)
            If utility.IsNothing(itemSottostante) = False Then
                itemSottostante.applicaMC(mc1)
            Else
                Throw New Exception("Impossibile interpretare questa parte di comando." & vbNewLine &
                                    "Impossibile riconoscere l'identificativo: " & vbNewLine & mc.getComandoCompleto)
            End If
            Return
        ElseIf mc.startWithFunction Then
            Dim primaParte$ = mc.getPrimaParte.ToUpper
            If primaParte.StartsWith("setLuceByID(".ToUpper) Then
                applicaMC_setLuceByID(mc.getComandoCompleto)
                Return
            ElseIf primaParte.StartsWith("setLuceLSEByID(".ToUpper) Then
                applicaMC_setLuceLSEByID(mc.getComandoCompleto)
                Return
            ElseIf primaParte.StartsWith("addTelaiettoCover(".ToUpper) Then
                applicaMC_addTelaiettoCover(mc.getComandoSenzaPrimoIdentificativo)
                Return
            End If
        End If


        ' Property assignments are matched on the upper-cased text before the equals sign; any
        ' unknown name throws, so every property written by getMacroComandi needs a case here.
        Select Case mc.getCommandBeforeEquals_ToUpper
            Case "ID"
                Me.ID = mc.getValore
            Case "SEZIONE"
                Me.sezione = mc.getValore
            Case "SPESSORE"
                Me.spessore = mc.getValore
            Case "SPESSORE_ANTE"
                Me.spessoreAnte = mc.getValore
            Case "BATTUTA_EST_TEL"
                Me.battutaEsternoTelaio = mc.getValore
            Case "TIPO_GIUNZIONE"
                ApplicaMC_SetTipoGiunzione(mc.getValore())
            Case "TIPO_GIUNZIONE_VIS"
                ApplicaMC_SetTipoGiunzioneVis(mc.getValore())
            Case "COLORE"
                Me.colore = mc.getValore
            Case "TIPO_TELAIO"
                Me.setTipoTelaio(mc.getValore)
            Case "INCASTRO_PANNELLO"
                incastro_pannello = mc.getValore
            Case Else
                Throw New Exception("Proprietà non riconosciuta in 'SerramentoTelaio.applicaMC':" & mc.getComandoCompleto)
        End Select
    End Sub


    ''' <summary>
    ''' A Telaio is drawn on the same level as its parent.
    ''' </summary>
    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return getParent.getLivelloPerDisegno
    End Function

    ''' <summary>
    ''' The value is stored unchanged and unchecked; getTipoGiunzione_FromProperty splits it and
    ''' validates the part count only when it is read.
    ''' </summary>
    Private Sub ApplicaMC_SetTipoGiunzione(ByVal valoreMC As String)
        getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_GIUNZIONE), valoreMC, Nothing)
    End Sub
    ''' <summary>
    ''' Stored unchanged; getTipoGiunzioneVis_FromProperty looks it up whole when read.
    ''' </summary>
    Private Sub ApplicaMC_SetTipoGiunzioneVis(ByVal valoreMC As String)
        getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_GIUNZIONE_VIS), valoreMC, Nothing)
    End Sub
    ''' <summary>
    ''' Maps the macro codes PERS, STD and NO_TEL onto the typed setter; any other code returns
    ''' silently and leaves the stored type as it was.
    ''' </summary>
    Private Sub setTipoTelaio(ByVal valoreMC As String)
        Select Case valoreMC
            Case "PERS"
                Me.setTipoTelaio(SerramentoTYPE.TipoTelaio.TelaioPersonalizzato)
            Case "STD"
                Me.setTipoTelaio(SerramentoTYPE.TipoTelaio.TelaioStandard)
            Case "NO_TEL"
                Me.setTipoTelaio(SerramentoTYPE.TipoTelaio.Telaio_No_Telaio)
            Case Else
                Return
        End Select
    End Sub

#End Region

#Region "verifica di telaio personalizzato e definizione delle luci. I contorni vengono dedotti da ante e lati del telaio"
    ''' <summary>
    ''' An empty own colour inherits the parent's colour, which may itself be inherited further up.
    ''' </summary>
    Public Overrides Function getColore() As String
        If Not utility.IsNullOrEmpty(colore) Then Return colore

        'NOTA: può ereditare la proprietà colore dalla proprietà colore del parent
        Return getParent.getColore
    End Function
    ''' <summary>
    ''' Returning Me means getParent().getParentTelaio, called from a child, reaches the nearest
    ''' enclosing Telaio, and a Telaio asked directly answers with itself.
    ''' </summary>
    Public Overrides Function getParentTelaio() As Telaio
        Return Me
    End Function

    ''' <summary>
    ''' Resolution order: stored value, then 0 for the serramento frame, then whatever the parent's
    ''' enclosing frame resolves, recursing upward until a stored value or the serramento frame is
    ''' reached.
    ''' </summary>
    Friend Function getIncastroPannello() As Decimal
        If Not incastro_pannello Is Nothing Then Return incastro_pannello
        If isTelaioDelSerramento() Then Return 0
        Return getParent().getParentTelaio.getIncastroPannello
    End Function


#End Region

#Region "Items disponibili"

    ''' <summary>
    ''' Duplicate IDs are allowed in the list; getItemSeDisponibile decides which one wins.
    ''' </summary>
    Friend Sub addItemDisponibile(ByVal itemDisponibile As SerItem)
        _listaItemsDisponibili.Add(itemDisponibile)
    End Sub
    ''' <summary>
    ''' The search runs from last to first, so when two items share an ID the one added most
    ''' recently is returned; Nothing when none matches.
    ''' </summary>
    Public Function getItemSeDisponibile(ByVal ID As String) As SerItem
        For i As Integer = _listaItemsDisponibili.Count - 1 To 0 Step -1
            Dim item As SerItem = _listaItemsDisponibili(i)
            If item.getID = ID Then
                Return item
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Delegates to the light-1 handler, so setLuceByID always acts on light 1.
    ''' </summary>
    Private Sub applicaMC_setLuceByID(ByVal comando As String)
        applicaMC_setLuce1ByID(comando)
    End Sub

    ''' <summary>
    ''' The ID is the text after the first parenthesis with closing parentheses trimmed, so
    ''' setLuceByID(L7) gives L7. A matching ID does nothing; otherwise an available Luce with that
    ''' ID replaces light 1, and failing that the current light 1 is simply renamed.
    ''' </summary>
    Private Sub applicaMC_setLuce1ByID(ByVal comando As String)
        Dim idLuce As String
        Dim i As Integer = comando.IndexOf("(")
        idLuce = comando.Substring(i + 1)
        idLuce = idLuce.Trim(")")
        Dim luce1 As Luce = Me.getLuce1
        If luce1.ID = idLuce Then Exit Sub
        Dim altItem As SerItem = getItemSeDisponibile(idLuce)
        If utility.IsNothing(altItem) = False AndAlso TypeOf (altItem) Is Luce Then
            luce1 = altItem
            setLuce1(luce1)
        Else
            luce1.ID = idLuce
        End If
    End Sub
    ''' <summary>
    ''' Same parsing as setLuceByID. When there is no outer layer or its ID differs, an available
    ''' Luce with that ID is reused, or else a new Luce owned by this frame is created with that ID;
    ''' both paths go through setLuceStratoEsterno so the link is reapplied.
    ''' </summary>
    Private Sub applicaMC_setLuceLSEByID(ByVal comando As String)
        Dim idLuce As String
        Dim i As Integer = comando.IndexOf("(")
        idLuce = comando.Substring(i + 1)
        idLuce = idLuce.Trim(")")
        Dim lSE As Luce = getLuceStratoEsterno()
        If utility.IsNothing(lSE) OrElse lSE.ID <> idLuce Then
            Dim altItem As SerItem = getItemSeDisponibile(idLuce)
            If utility.IsNothing(altItem) = False AndAlso TypeOf (altItem) Is Luce Then
                lSE = altItem
                Me.setLuceStratoEsterno(lSE)
            Else
                lSE = New Luce(Me, Nothing)
                lSE.ID = idLuce
                Me.setLuceStratoEsterno(lSE)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the first comma-separated argument is used as the ID, so addTelaiettoCover(T9,NAME)
    ''' gives T9. A cover with the same ID is kept; otherwise a new cover replaces any existing one.
    ''' The PR_COVER flag is not touched, and getTelaiettoPerCover drops the cover again unless that
    ''' flag is S.
    ''' </summary>
    Private Sub applicaMC_addTelaiettoCover(ByVal comando As String)
        Dim i As Integer = comando.IndexOf("(")
        Dim Pars() As String = comando.Substring(i + 1).Trim(")").Split(",") ' 'ADD_TELAIETTO_COVER(ID)' 'oppure 'ADD_TELAIETTO_COVER(ID,NOME) 
        If utility.IsNothing(_TelaiettoPerCover) = False AndAlso _TelaiettoPerCover.ID = Pars(0) Then Exit Sub
        _TelaiettoPerCover = New Telaio(Me)
        _TelaiettoPerCover.ID = Pars(0)
    End Sub

#End Region

#Region "Funzioni utilityper i TELAI DI ANTE"
    ''' <summary>
    ''' Indica se il telaio è il telaio del serramento
    ''' </summary>
    ''' <returns></returns>
    Public Function isTelaioDelSerramento() As Boolean
        ' Only a Telaio whose parent is the StrutturaSerramento is the serramento frame.
        Return TypeOf (Me.getParent()) Is StrutturaSerramento
    End Function

    ''' <summary>
    ''' Indica se il telaio è un telaio di un'anta
    ''' </summary>
    ''' <returns></returns>
    Public Function isTelaioDiUnAnta() As Boolean
        ' Every Telaio that is neither a cover nor the serramento frame counts as a sash frame;
        ' the parent type itself is not checked here, whereas getAnta does check it.
        If isCover() Then Return False
        Return Not Me.isTelaioDelSerramento()
    End Function

    ''' <summary>
    ''' Returns Nothing for every parent that is not an Anta, including the serramento frame and
    ''' cover frames.
    ''' </summary>
    Public Function getAnta() As Anta
        If TypeOf getParent() Is Anta Then Return DirectCast(getParent(), Anta)
        Return Nothing
    End Function
    ''' <summary>
    ''' Sums the counts of each light whose outer border, ignoring arcs, has non-zero width and
    ''' height; lights that collapse to a line in X or Y add nothing. The result is never below 1:
    ''' with one zero-width light and one light reporting 2 the answer is 2, and with only
    ''' degenerate lights it is 1.
    ''' </summary>
    Friend Function getNumeroAnte_o_Luci() As Integer
        Dim n As Integer = 0
        For Each luce As Luce In getListaSubLuciDelTelaio()
            If Not luce.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax = luce.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin Then 'Se sono uguali significa che è il montante, questa riconosca se la riga implementa una luce o no
                If Not luce.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax = luce.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin Then
                    'Anta NON presente: è traverso SX se max X  è uguale a min X  e quindi nessuna anta     
                    'SE non è traverso: verifico che non sia zoccolo... traso sux max=min y
                    n += luce.getNumeroAnte_o_Luci
                End If
            End If
        Next
        If n = 0 Then n = 1
        Return n
    End Function


    ''' <summary>
    ''' Sides are created, refreshed or removed before the frame refreshes its own data-manager
    ''' properties.
    ''' </summary>
    Friend Sub AggiornaStruttura_e_Dati()
        VerificaLati_e_RefreshDMProperties()
        Me.RefreshDMProperties()
    End Sub

    ''' <summary>
    ''' The four side names come in the order SX, SUP, DX, INF, the same cycle walked by
    ''' getPosSuccessiva.
    ''' </summary>
    Private Function getNomeLati() As List(Of String)
        Dim retNames As New List(Of String)
        developer.CodiceDaCompletare()
        retNames.Add("SX")
        retNames.Add("SUP")
        retNames.Add("DX")
        retNames.Add("INF")

        Return retNames
    End Function
    ''' <summary>
    ''' Builds the local segment name from a zero-based vertex index, for example BET_LATO_0.
    ''' </summary>
    Function getNomeLocaleDelTrattoDiBordo_by_Index(ByVal latoIndex As Integer) As String
        Return "BET_LATO_" & latoIndex.ToString
    End Function
    ''' <summary>
    ''' Reverses the naming: BET_LATO_3 gives 3. An empty name or a different prefix gives -1, and a
    ''' suffix that cannot be converted to Integer throws inside the Try and also gives -1.
    ''' </summary>
    Private Function getLatoIndex_from_NomeLocale(ByVal nomeLocale As String) As Integer
        If String.IsNullOrEmpty(nomeLocale) Then Return -1
        If nomeLocale.StartsWith("BET_LATO_") = False Then Return -1

        Dim lato$ = nomeLocale.Substring("BET_LATO_".Length)
        Try
            Return lato
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Svuota la lista degli items che servono a modellare i vertici del telaio
    ''' </summary>
    Friend Sub EliminaEventualiOggetti_LatiDelTelaio()
        _lati.Clear()
    End Sub

    ''' <summary>
    ''' Adds a LatoDelTelaio for each accepted name not yet present, refreshes every side whose name
    ''' is accepted, new ones included, and removes the others in a separate pass because the list
    ''' cannot be changed while it is being enumerated. With sides SX, SUP and XX, the call adds DX
    ''' and INF and removes XX. An empty name list clears every side.
    ''' </summary>
    Private Sub VerificaLati_e_RefreshDMProperties()
        Dim latiAccettati As List(Of String) = getNomeLati()

        If latiAccettati.Count = 0 Then
            'NOTA: per ora nessun telaio gestisce traversi nel telaio... verificare se in futuro lo si farà oppure no.
            _lati.Clear()
            Return
        End If


        For Each nomeLato$ In latiAccettati
            If Not isDefinitoLatoDelTelaio_by_Name(nomeLato) Then
                Dim nuovoLato As New LatoDelTelaio(nomeLato, Me)
                _lati.Add(nuovoLato)
            End If
        Next
        Dim latiDaRimuovere As New List(Of LatoDelTelaio)
        For Each lato As LatoDelTelaio In _lati
            If latiAccettati.Contains(lato.getNomeDelLato) Then
                lato.RefreshDMProperties()
            Else
                latiDaRimuovere.Add(lato)
            End If
        Next

        For Each lato As LatoDelTelaio In latiDaRimuovere
            _lati.Remove(lato)
        Next

    End Sub

    ''' <summary>
    ''' Compares against getNomeDelLato, the name VerificaLati_e_RefreshDMProperties uses, not
    ''' against getNomeIndice.
    ''' </summary>
    Public Function isDefinitoLatoDelTelaio_by_Name(ByVal latoNome As String) As Boolean
        For Each Lato As LatoDelTelaio In _lati
            If Lato.getNomeDelLato = latoNome Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the internal list itself, so changes made by the caller change this frame's sides.
    ''' </summary>
    Public Function getLati() As List(Of LatoDelTelaio)
        Return _lati
    End Function

    ''' <summary>
    ''' Matches on getNomeIndice; the DDX wall-profile commands look up the sides SX, SUP, DX and
    ''' INF through this and get Nothing when none matches.
    ''' </summary>
    Public Function getLato_by_NomeIndice(ByVal latoNomeIndice As String) As LatoDelTelaio
        For Each Lato As LatoDelTelaio In _lati
            If Lato.getNomeIndice = latoNomeIndice Then Return Lato
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty string while the outer-edge Luce has not been created. Otherwise it writes
    ''' one line per vertex: the angle at that vertex between the previous and next vertices,
    ''' measured counter-clockwise, and the length of the segment to the next vertex, both rounded
    ''' by getQuotaArrotondataStr.
    ''' </summary>
    Friend Function getInfoGeometriche() As String

        If utility.IsNothing(_luceBordoEsternoTelaio) Then
            Return ""
        End If
        Dim info$ = ""
        Dim bordoEst As Bordo = _luceBordoEsternoTelaio.getBordoEsterno
        For i As Integer = 0 To bordoEst.getNumeroDiVertici - 1
            Dim punto As myPoint = bordoEst.getVertice(i).punto
            Dim puntoPrecedente As myPoint = bordoEst.getVerticePrecedente(i).punto
            Dim puntoSuccessivo As myPoint = bordoEst.getVerticeSuccessivo(i).punto
            If String.IsNullOrEmpty(info) = False Then info &= vbNewLine
            Dim distanza As Decimal = utility.getDistanza(punto.X, punto.Y, puntoSuccessivo.X, puntoSuccessivo.Y)
            Dim angolo As Decimal = utility.getAngoloDaTrePunti_CoordinateReali_GRADI(puntoPrecedente, punto, puntoSuccessivo, utility.DirezioneDiPercorrenzaENUM.SensoAntiorario)
            info &= " > Angolo: " & utility.getQuotaArrotondataStr(angolo) & "° Lato: " & utility.getQuotaArrotondataStr(distanza)
        Next

        Return info
    End Function


    ''' <summary>
    ''' Delegates to the outer-edge Luce, creating it first when it does not exist.
    ''' </summary>
    Public Overrides Function getInfo() As String
        Return getLuceBordoEsterno.getInfo
    End Function

    ''' <summary>
    ''' Each side of the outer border gets a section equal to the sovralegno for its position, and
    ''' the Cornice then returns the border resized by those sections; sides whose position is not
    ''' one of the four known ones get 0.
    ''' </summary>
    Friend Overrides Function getBordoEsterno_x_TelaioMaggiorato(ByVal nomeBordo As String) As Bordo
        Dim cornice As New Cornice(Nothing)
        Dim posizioneDeiLati() As String = getBordoEsterno.getPosizioneDeiLati
        For i As Integer = 0 To getBordoEsterno.getNumeroDiVertici - 1
            Dim sovralegno As Decimal = getSovralegnoByPosizioneDelLato(posizioneDeiLati(i))
            cornice.setSezioneDelLato_PerElementoEsterno(i, sovralegno)
        Next
        Return cornice.getBordoRidimensionato_By_Sezioni(getBordoEsterno)
    End Function

    ''' <summary>
    ''' Sash frames read the ANTA parameter ids and all other frames read the plain ones; an unknown
    ''' position returns 0 without reading any parameter.
    ''' </summary>
    Friend Function getSovralegnoByPosizioneDelLato(ByVal posizione As String) As Decimal
        Dim idDelParametro$

        If isTelaioDiUnAnta() Then
            'WARNING: da verificare cosa fare in caso di anta a scomparsa con cover.. e' sempre implementato (eravano stati valutati casi specifici e non come norma)
            Select Case posizione
                Case "SX"
                    idDelParametro = PAR_ANTA_SOVRALEGNO_SX
                Case "DX"
                    idDelParametro = PAR_ANTA_SOVRALEGNO_DX
                Case "SUP"
                    idDelParametro = PAR_ANTA_SOVRALEGNO_SUP
                Case "INF"
                    idDelParametro = PAR_ANTA_SOVRALEGNO_INF
                Case Else
                    'le posizioni accettbili sono 4 e non sono previste omissioni ne contermplati valori speciali, quinidii in caso di valore diverso torna 0
                    Return 0
            End Select
        Else
            Select Case posizione
                Case "SX"
                    idDelParametro = PAR_SOVRALEGNO_SX
                Case "DX"
                    idDelParametro = PAR_SOVRALEGNO_DX
                Case "SUP"
                    idDelParametro = PAR_SOVRALEGNO_SUP
                Case "INF"
                    idDelParametro = PAR_SOVRALEGNO_INF
                Case Else
                    'le posizioni accettbili sono 4 e non sono previste omissioni ne contermplati valori speciali, quinidii in caso di valore diverso torna 0
                    Return 0
            End Select
        End If

        Return getParametroCostruttivo_DEC(idDelParametro)

    End Function


    ''' <summary>
    ''' The same four parameter ids are used for every kind of Telaio; an unknown position returns 0
    ''' without a parameter read.
    ''' </summary>
    Friend Function getBordinoDellaCover_by_PosizioneDelLato(ByVal posizione As String) As Decimal
        Dim idDelParametro$
        Select Case posizione
            Case "SX"
                idDelParametro = PAR_COVER_BORDINO_INT_SX
            Case "DX"
                idDelParametro = PAR_COVER_BORDINO_INT_DX
            Case "SUP"
                idDelParametro = PAR_COVER_BORDINO_INT_SUP
            Case "INF"
                idDelParametro = PAR_COVER_BORDINO_INT_INF
            Case Else
                'le posizioni accettbili sono 4 e non sono previste omissioni ne contermplati valori speciali, quinidii in caso di valore diverso torna 0
                Return 0
        End Select
        Return getParametroCostruttivo_DEC(idDelParametro)
    End Function
#End Region

#Region "INTERCETTAZIONE AFFIANCATI"
    ''' <summary>
    ''' Returns Nothing while the outer-edge Luce does not exist, and reads the field so that no
    ''' Luce is created.
    ''' </summary>
    Public Function getAffiancato(ByVal latoIndex As Integer) As Affiancato
        If utility.IsNothing(_luceBordoEsternoTelaio) Then Return Nothing
        Return _luceBordoEsternoTelaio.getAffiancato(latoIndex)
    End Function
    Public Function getAffiancato_by_Pos(ByVal pos As String) As Affiancato
        If utility.IsNothing(_luceBordoEsternoTelaio) Then Return Nothing

        Return _luceBordoEsternoTelaio.getAffiancatoInterno_by_Pos(pos)
    End Function
    ''' <summary>
    ''' Looks up the neighbour on the next side in the SX, SUP, DX, INF cycle, so for DX it asks for
    ''' INF.
    ''' </summary>
    Public Function getAffiancatoSuccessivo_by_Pos(ByVal pos As String) As Affiancato
        If utility.IsNothing(_luceBordoEsternoTelaio) Then Return Nothing

        Return _luceBordoEsternoTelaio.getAffiancatoInterno_by_Pos(getPosSuccessiva(pos))
    End Function

    Public Function getAffiancatoPrecedente_by_Pos(ByVal pos As String) As Affiancato
        If utility.IsNothing(_luceBordoEsternoTelaio) Then Return Nothing

        Return _luceBordoEsternoTelaio.getAffiancatoInterno_by_Pos(getPosPrecedente(pos))
    End Function

    ''' <summary>
    ''' Walks SX to SUP to DX to INF and back to SX; any other position gives Nothing, which is then
    ''' passed on as the position to look up.
    ''' </summary>
    Public Function getPosSuccessiva(ByVal pos As String) As String
        Select Case pos
            Case "SX" : Return "SUP"
            Case "SUP" : Return "DX"
            Case "DX" : Return "INF"
            Case "INF" : Return "SX"
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' The reverse of getPosSuccessiva, so INF goes back to DX and SX goes back to INF.
    ''' </summary>
    Public Function getPosPrecedente(ByVal pos As String) As String
        Select Case pos
            Case "SX" : Return "INF"
            Case "SUP" : Return "SX"
            Case "DX" : Return "SUP"
            Case "INF" : Return "DX"
            Case Else
                Return Nothing
        End Select
    End Function
#End Region

#Region "Intercettazione delle _luciFinali"
    ''' <summary>
    ''' Explores the light tree level by level: leaves of each level go into the result, and the
    ''' sub-lights of the others form the next level. For light A with sub-lights B and C, where C
    ''' has D, the result is B then D, so shallower leaves always come before deeper ones.
    ''' </summary>
    Public Function getListaLuciFinaliDelTelaio_ConEsplorazioneOttimizzata() As List(Of Luce)
        Dim retList As New List(Of Luce)
        Dim lista As List(Of Luce)
        Dim listaLuci As List(Of Luce) = getListaSubLuciDelTelaio()

        While listaLuci.Count > 0
            lista = New List(Of Luce)
            For Each luce As Luce In listaLuci
                If luce.listaSubLuci.Count = 0 Then
                    retList.Add(luce)
                Else
                    For Each SubLuce As Luce In luce.listaSubLuci
                        lista.Add(SubLuce)
                    Next
                End If
            Next
            If lista.Count <= 0 Then
                Exit While
            Else
                listaLuci = lista
            End If
        End While
        Return retList
    End Function

#End Region

#Region "DDX"
    Public Shared Sub NOTE_DDX_NomenclaturaLuciEPezzi()
        'Attenzione:
        'nelle DDX non vanno ripetuti i comandi per le luci, comandi che vengono invece richiamati nelle funzioni, applicaMC e getMacroComandi.
        'Nella funzione getComandiDDX viene richiamata una procedura identica a getMacroComandi dove in più vengono creati oggetti come spec variabili
        'realizzabili solo in DDX ed inseriti nelle varie funzioni che seguono la sua conclusione.

        'Il telaio ha 4 lati, ognuno di essi può essere platino nella norma UNI oppure può essere di personalizzazione.
        'Resta da definire le proprietà che consentono di identificare queste 4 opzioni, i lati da considerare/prendere in conto
        'nel ddx telaio e come identificare ogni lato nelle OPZIONI che vengono gestite direttamente nella pubblicazione del ds inserendo dei 
        'parametri nel comando. Pertanto se non avessero fissato un lato (DDX_getProfiloTelaioMuro($lato)) la struttura processa restituirà un errore.
        'Quando si richiama la funzione naturalmente devo passare il codice_del_lato (questa funzione verrà fatta verificare nella struttura
    End Sub
    ''' <summary>
    ''' The serramento frame is always TEL1; any other frame takes its Anta's light base name
    ''' followed by _ANT and the Anta index, for example a base name with _ANT2 appended for the
    ''' second Anta.
    ''' </summary>
    Public Function ddx_getDDXName() As String
        If isTelaioDelSerramento() Then
            Return "TEL1"
        Else
            developer.DDX_DaSistemareSubito()
            Dim ant As Anta = getParent()
            Return ant.getParentGruppoAnte.getLuceParent.ddxGetLuceBaseName & "_ANT" & ant.getAntaIndex()
        End If
    End Function
    ''' <summary>
    ''' Returns the light's position in BridgeDDX's ordering of ddxListaLuci, or 0 when the light is
    ''' not in that list.
    ''' </summary>
    Friend Function ddxGetLuceDDXNumber(ByVal luce As Luce) As Integer
        For Each luceIndex As BridgeDDX.LuceWithDDXIndex In BridgeDDX.getListaLuciOrdinate_by_DDXIndex(ddxListaLuci)
            If luce.Equals(luceIndex.Luce) Then
                Return luceIndex.DDXIndex
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Both lists are reset at the start of every getComandiDDX call, so they describe only the
    ''' most recent run.
    ''' </summary>
    Friend ddxListaCentrali As New List(Of SerItem)
    Friend ddxListaLuci As New List(Of Luce)
    ''' <summary>
    ''' The profile groups are written only for the serramento frame. The check for more than one
    ''' light runs after the lists are reset and after getLuce1, which may already have created
    ''' light 1. The light count is read after the light-creation commands are built, so any lights
    ''' added to ddxListaLuci during that step are counted and filled.
    ''' </summary>
    Public Function getComandiDDX() As String
        ddxListaCentrali.Clear()
        ddxListaLuci.Clear()
        ddxListaLuci.Add(getLuce1())

        Dim cDDX As New ComandiDDX

        Dim valStr As String
        Dim ddxName As String = Me.ddx_getDDXName

        If isTelaioDelSerramento() Then
            cDDX.addCDDX(getComandiDDX_TelaioMuro)
            cDDX.addCDDX(getComandiDDX_TelaioAnta)
            cDDX.addCDDX(getComandiDDX_TelaioVetro)
            cDDX.addCDDX(getComandiDDX_AntaAnta)
            cDDX.addCDDX(getComandiDDX_AntaVetro)
            cDDX.addCDDX(getComandiDDX_AntaZoccolo)
            cDDX.addCDDX(getComandiDDX_AntaAffiancato)
        End If


        If Me.getListaSubLuciDelTelaio.Count > 1 Then Throw New Exception("Telaio.getComandiDDX:" & vbNewLine &
                                                                          " al momento non è ancora stata implementata la gestione DDX per un telaio con più luci!")


        ' The section is written only when it does not come from the configuration, as the DDX
        ' name followed by _SEZ=68.
        If Not isSezioneDaConfigurazione() Then
            valStr = ddxName & "_SEZ=" & Me.getSezione.ToString
            cDDX.addCDDX(valStr)
        End If

        valStr = Me.getLuce1().getComandiDDX_x_CreazioneLuci
        cDDX.addCDDX(valStr)

        If ddxListaLuci.Count > 0 Then
            valStr = ddxName & "_LIGHT_NBR=" & ddxListaLuci.Count
            cDDX.addCDDX(valStr)
        End If

        For Each luce As Luce In ddxListaLuci
            valStr = luce.getComandiDDX_x_RiempimentoDellaLuce
            cDDX.addCDDX(valStr)
        Next

        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' For each side found by index name, the bridge gives a wall profile by side ID, written as
    ''' TEL_MURO_ plus the position; the SX profile is also written as plain TEL_MURO. A variant is
    ''' then evaluated with the side ID in double quotes, DDX_getProfiloTelaioMuroVAR with LT1 in
    ''' quotes for a side LT1, and written with _VAR. SOGLIA comes last, and any empty result is
    ''' skipped.
    ''' </summary>
    Private Function getComandiDDX_TelaioMuro() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing
        Dim Lato As LatoDelTelaio = Me.getLato_by_NomeIndice("SX")
        Dim nomeProfilo As String
        profilo = Nothing
        If utility.IsNothing(Lato) = False AndAlso String.IsNullOrEmpty(Lato.ID) = False Then

            profilo = getBridgeDDX.getProfiloTelaioMuro(Lato.ID)
        End If
        If String.IsNullOrEmpty(profilo) = False Then
            valStr = "TEL_MURO=" & profilo

            cDDX.addCDDX(valStr)
        End If

        Lato = Me.getLato_by_NomeIndice("SX")
        profilo = Nothing
        If utility.IsNothing(Lato) = False AndAlso String.IsNullOrEmpty(Lato.ID) = False Then
            profilo = getBridgeDDX.getProfiloTelaioMuro(Lato.ID)
        End If
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_MURO_SX=" & profilo

            cDDX.addCDDX(valStr)
        End If
        nomeProfilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioMuroVAR(" & Chr(34) & Lato.ID & Chr(34) & ")")
        If Not String.IsNullOrEmpty(nomeProfilo) Then
            valStr = "TEL_MURO_SX_VAR=" & nomeProfilo

            cDDX.addCDDX(valStr)
        End If

        Lato = Me.getLato_by_NomeIndice("SUP")
        profilo = Nothing
        If utility.IsNothing(Lato) = False AndAlso String.IsNullOrEmpty(Lato.ID) = False Then
            profilo = getBridgeDDX.getProfiloTelaioMuro(Lato.ID)
        End If
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_MURO_SUP=" & profilo

            cDDX.addCDDX(valStr)
        End If
        nomeProfilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioMuroVAR(" & Chr(34) & Lato.ID & Chr(34) & ")")
        If Not String.IsNullOrEmpty(nomeProfilo) Then
            valStr = "TEL_MURO_SUP_VAR=" & nomeProfilo

            cDDX.addCDDX(valStr)
        End If

        Lato = Me.getLato_by_NomeIndice("DX")
        profilo = Nothing
        If utility.IsNothing(Lato) = False AndAlso String.IsNullOrEmpty(Lato.ID) = False Then
            profilo = getBridgeDDX.getProfiloTelaioMuro(Lato.ID)
        End If
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_MURO_DX=" & profilo

            cDDX.addCDDX(valStr)
        End If
        nomeProfilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioMuroVAR(" & Chr(34) & Lato.ID & Chr(34) & ")")
        If Not String.IsNullOrEmpty(nomeProfilo) Then
            valStr = "TEL_MURO_DX_VAR=" & nomeProfilo

            cDDX.addCDDX(valStr)
        End If

        Lato = Me.getLato_by_NomeIndice("INF")
        profilo = Nothing
        If utility.IsNothing(Lato) = False AndAlso String.IsNullOrEmpty(Lato.ID) = False Then
            profilo = getBridgeDDX.getProfiloTelaioMuro(Lato.ID)
        End If
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_MURO_INF=" & profilo

            cDDX.addCDDX(valStr)
        End If
        nomeProfilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioMuroVAR(" & Chr(34) & Lato.ID & Chr(34) & ")")
        If Not String.IsNullOrEmpty(nomeProfilo) Then
            valStr = "TEL_MURO_INF_VAR=" & nomeProfilo

            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloSoglia()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "SOGLIA=" & profilo

            cDDX.addCDDX(valStr)
        End If
        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Every expression is evaluated in a fixed order and written as KEY=value only when its result
    ''' is not empty, so the output lists just the profiles the configuration defines.
    ''' </summary>
    Private Function getComandiDDX_TelaioAnta() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAnta()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAnta_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaINF()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_INF=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaINF_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_INF_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaSUP()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_SUP=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaSUP_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_SUP_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaMR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_MR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaMR_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_MR_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If
        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaMB()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_MB=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioAntaMB_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_ANTA_MB_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If
        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Same pattern for the frame-glass profiles: base, variant, lower and lower variant, each
    ''' written only when non-empty.
    ''' </summary>
    Private Function getComandiDDX_TelaioVetro() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing
        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioVetro()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_V=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioVetro_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_V_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If
        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioVetroINF()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_V_INF=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloTelaioVetroINF_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "TEL_V_INF_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Same pattern for the sash-to-sash node profiles, the P node first and then the plain node,
    ''' each followed by its variant.
    ''' </summary>
    Private Function getComandiDDX_AntaAnta() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaNodoP()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_NODE_P=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaNodoP_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_NODE_P_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaNodo()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_NODE=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaNodo_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_NODE_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Same pattern for the sash-glass profiles, with the lower profile and its variant after the
    ''' base pair.
    ''' </summary>
    Private Function getComandiDDX_AntaVetro() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaVetro()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_V=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaVetro_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_V_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If
        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaVetroINF()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_V_INF=" & profilo
            cDDX.addCDDX(valStr)
        End If


        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaVetroINF_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_V_INF_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Writes the sash base-rail profile and its variant, each only when the expression returns
    ''' text.
    ''' </summary>
    Private Function getComandiDDX_AntaZoccolo() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing
        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaZoccolo()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_ZOC=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaZoccolo_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_ZOC_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If
        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Writes the profile for sashes beside an Affiancato and its variant, each only when the
    ''' expression returns text.
    ''' </summary>
    Private Function getComandiDDX_AntaAffiancato() As String
        Dim cDDX As New ComandiDDX
        Dim valStr As String
        Dim profilo As String = Nothing
        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaAffiancato()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_AFF=" & profilo
            cDDX.addCDDX(valStr)
        End If

        profilo = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_getProfiloAntaAffiancato_VAR()")
        If Not String.IsNullOrEmpty(profilo) Then
            valStr = "ANT_AFF_VAR=" & profilo
            cDDX.addCDDX(valStr)
        End If

        Return cDDX.getComandiDDX
    End Function

    ''' <summary>
    ''' Takes the smallest thickness reported among all panels of the serramento and skips panels
    ''' that report none; thicknesses 24, none and 20 give 20, and no panel with a thickness gives
    ''' 0.
    ''' </summary>
    Private Function getSpessoreVetroMin() As Decimal  'Da usare per definire lo sessore del montante/controsotto visibile
        Dim spessorecorrente As Decimal?
        Dim spessoreMin As Decimal? = Nothing
        For Each pann As Pannello In Me.getSerramento.getListaPannelli
            spessorecorrente = pann.getSpessore
            If spessorecorrente IsNot Nothing Then
                If spessoreMin Is Nothing OrElse spessoreMin > spessorecorrente Then
                    spessoreMin = spessorecorrente
                End If
            End If
        Next
        If spessoreMin Is Nothing Then spessoreMin = 0
        Return spessoreMin
    End Function

    ''' <summary>
    ''' Collects distinct panel IDs in first-seen order and joins them with a vertical bar, so P1,
    ''' P2, P1, P3 gives P1|P2|P3; the separator is added only once the string is non-empty.
    ''' </summary>
    Public Function getSequenzaPannelliID() As String
        Dim lista As New List(Of String)
        For Each pann As Pannello In Me.getSerramento.getListaPannelli
            If lista.Contains(pann.ID) = False Then lista.Add(pann.ID)
        Next
        Dim codice As String = ""
        For Each codStr As String In lista
            If codice > "" Then codice &= "|"
            codice &= codStr
        Next
        Return codice
    End Function

    Private Function getComandiDDX_AntaPannello() As String
        developer.DDX_DaSistemareSubito()
        Return Nothing
    End Function
    Private Function getComandiDDX_AntaBugna() As String
        developer.DDX_DaSistemareSubito()
        Return Nothing
    End Function
    Private Function getComandiDDX_Soglia() As String
        developer.DDX_DaSistemareSubito()
        Return Nothing
    End Function

#End Region

End Class
