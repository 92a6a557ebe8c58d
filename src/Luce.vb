' Luce is a node in the Serramento item tree whose fill is a Pannello, a GruppoAnte, a
' DivisoreConOpzioniSpeciali, or a row of sub-Luci separated by Divisori, with zoccoli and
' Affiancati kept alongside. Structure is built by applicaMC, which parses macro commands and
' reuses detached items by ID from the parent Telaio's pool, and is written back by
' getMacroComandi in an order applicaMC can replay. refresh sizes the children to the plinth count
' and to the special divider. When the Luce is linked, refresh also mirrors the linked Luce's
' structure and links each child to its counterpart by index. Sub-Luce borders come from cutting
' this Luce's border at divider axes, and the getComandiDDX functions export the subdivision by
' registering each divider in the Telaio's ddxListaCentrali and replacing divided Luci in its
' ddxListaLuci.
Imports PelroVan.SerramentoTYPE
Imports PelroVan.MacroComandiConParser

Public Class Luce
    Inherits SerItem
    '--------------------------------------------------------------------------------------------------------------
    Const PR_INGLESINA_SN As String = "PR_INGLESINA_SN"
    ''' <summary>
    ''' Data-manager keys; each is passed through getDMPropertyName before every read or write, so
    ''' the stored value belongs to this item.
    ''' </summary>
    Const PR_NUMERO_ZOCCOLI As String = "PR_NUMERO_ZOCCOLI"
    Const PR_NOME As String = "PR_NOME"
    ''' <summary>
    ''' The stored key is "PR_PESO_DIV"; it is read only as the last fallback of
    ''' getPesoPerSuddivisione.
    ''' </summary>
    Const PR_PESO_DIV_DEPRECATO As String = "PR_PESO_DIV"
    Const PR_PREVALENZA_ZA As String = "PR_PREVALENZA_ZA"
    Const PR_CALC_H As String = "PR_CALC_H"
    Const PR_OPZ_DIS As String = "PR_OPZ_DIS"

    ''' <summary>
    ''' Optional special divider; when set, VerificaDivisori_x_DivisoreConOpzioniSpeciali derives
    ''' the Divisori and sub-Luci from it, and each sub-Luce's getPesoPerSuddivisione reads its
    ''' weight from it.
    ''' </summary>
    Private _DivisoreConOpzioniSpeciali As DivisoreConOpzioniSpeciali
    ''' <summary>
    ''' Divisori between the sub-Luci; several methods take the type of element 0 as the type of the
    ''' whole list.
    ''' </summary>
    Private _listaDivisori As New List(Of Divisore)
    ''' <summary>
    ''' With n Divisori there are n + 1 sub-Luci: sub-Luce i lies below or left of Divisore i and
    ''' sub-Luce i + 1 above or right, as the getLuce*Al* accessors assume.
    ''' </summary>
    Public listaSubLuci As New List(Of Luce)
    ''' <summary>
    ''' Public and assigned directly by refresh and the applicaMC handlers; getTipoRiempimento ranks
    ''' it just below the panel.
    ''' </summary>
    Public gruppoAnte As GruppoAnte
    ''' <summary>
    ''' At most one panel; when set it outranks every other fill in getTipoRiempimento and
    ''' getRiempimento_DaStrutturaAttuale.
    ''' </summary>
    Private _pannello As Pannello
    ''' <summary>
    ''' Luce this one mirrors; when set, NUMERO_ZOCCOLI, PREVALENZA_ZOCCOLI_AFFIANCATI and
    ''' getPesoPerSuddivisione read from it, and refresh copies its structure.
    ''' </summary>
    Private _linkedLuce As Luce

    ''' <summary>
    ''' Zoccoli are Affiancato objects at position "INF"; after refresh their count equals
    ''' NUMERO_ZOCCOLI.
    ''' </summary>
    Public listaZoccoli As New List(Of Affiancato)
    ''' <summary>
    ''' Interior and exterior Affiancati together, told apart by tipoInternoEsterno and placed by
    ''' posizione.
    ''' </summary>
    Public listaAffiancati As New List(Of Affiancato)
    ''' <summary>
    ''' Matched against Anta.getAntaIndex by getSubLuceSpecialeInCorrispondenzaDellAnta;
    ''' getMacroComandi writes it only when greater than 0.
    ''' </summary>
    Public RifAntaCorrispondenteIndex As Integer
    Public numDDX As Integer = 0

    ''' <summary>
    ''' Coarse fill kind from getTipoRiempimento; unlike TipoRiempimentoLuce it has no value for the
    ''' special divider.
    ''' </summary>
    Public Enum TipoRiempimentoENUM
        Vuota
        Pannello
        Ante
        LuceConSubLuci
    End Enum

    '----------------------------------------------------------------------------------------------------------
    Sub New(parentItem As SerItem, Optional pID As String = Nothing)
        ' The base needs the Serramento before setParent runs; without an ID, one is drawn from
        ' getNewUnusedID.
        MyBase.New(parentItem.getSerramento())
        setParent(parentItem)
        If String.IsNullOrEmpty(pID) Then
            ID = getSerramento().getNewUnusedID()
        Else
            ID = pID
        End If
    End Sub
    'ruoli delle luci:
    '   - se non ha subLuci
    '           - può non avere elementi collegati: pannelli, gruppoAnte, divisoreConOpzioneSpeciale
    Public Overrides Function getItemTypeCode() As String
        Return "#LUCE"
    End Function
    ''' <summary>
    ''' The linked object is the mirrored Luce, or Nothing when unlinked.
    ''' </summary>
    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedLuce
    End Function
    ''' <summary>
    ''' Returns the live list, so callers that change it change this Luce's structure directly.
    ''' </summary>
    Public Function listaDivisori() As List(Of Divisore)
        Return _listaDivisori
    End Function
    ''' <summary>
    ''' Only stores the link; the children are realigned to it on the next refresh.
    ''' </summary>
    Friend Overloads Sub setAsLinkedTo(linkedLuce As Luce)
        _linkedLuce = linkedLuce
    End Sub
    Public Function getLinkedLuce() As Luce
        Return _linkedLuce
    End Function
    Friend Overrides Sub setBordoInterno(bordo As Bordo)
        MyBase.setBordoInterno(bordo)
    End Sub
    Public Function getGruppoAnte() As GruppoAnte
        Return gruppoAnte
    End Function
    Public Function getDivisoreSpeciale() As DivisoreConOpzioniSpeciali
        Return _DivisoreConOpzioniSpeciali
    End Function
    Public Function hasDivisoreConOpzioniSpeciali() As Boolean
        Return Not IsNothing(_DivisoreConOpzioniSpeciali)
    End Function
    ''' <summary>
    ''' Always 0 for a Luce, for both section and thickness.
    ''' </summary>
    Public Overrides Function getSezione() As Decimal
        Return 0
    End Function
    Public Overrides Function getSpessore() As Decimal
        Return 0
    End Function
    ''' <summary>
    ''' Stores the passed list itself, so later changes through either reference affect both.
    ''' </summary>
    Friend Sub setListaAffiancati(nuovaListaAffiancati As List(Of Affiancato))
        listaAffiancati = nuovaListaAffiancati
    End Sub

    ''' <summary>
    ''' Stored as a string; isPrevistaInglesina treats only "S" as yes.
    ''' </summary>
    Friend Property INGLESINA_SN As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_INGLESINA_SN))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_INGLESINA_SN), value, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Checks members in a fixed priority: panel, GruppoAnte, special divider, sub-Luci, then
    ''' empty, so a Luce holding several reports only the first found. Sub-Luci count as divided
    ''' when any Divisore exists and as custom otherwise.
    ''' </summary>
    Public Function getRiempimento_DaStrutturaAttuale() As TipoRiempimentoLuce
        Dim RiempimentoAttuale As TipoRiempimentoLuce
        If Not IsNothing(_pannello) Then
            RiempimentoAttuale = TipoRiempimentoLuce.LuceConPannello
        ElseIf Not IsNothing(gruppoAnte) Then
            RiempimentoAttuale = TipoRiempimentoLuce.LuceConGruppoAnte
        ElseIf Not IsNothing(_DivisoreConOpzioniSpeciali) Then
            RiempimentoAttuale = TipoRiempimentoLuce.LuceConDivisoreConOpzioniSpeciali
        ElseIf listaSubLuci.Count > 0 Then
            'qui potrebbe essere personalizzata
            'oppure potrebbero esserci divisori (traversi o montanti)
            If Not IsNothing(_listaDivisori) AndAlso _listaDivisori.Count > 0 Then
                RiempimentoAttuale = TipoRiempimentoLuce.LuceConDivisoriPersonalizzati
            Else
                RiempimentoAttuale = TipoRiempimentoLuce.LucePersonalizzataConSubLuci
            End If
        Else
            RiempimentoAttuale = TipoRiempimentoLuce.LuceVuota
        End If
        Return RiempimentoAttuale
    End Function
    ''' <summary>
    ''' Only a target of LuceVuota acts here; other targets leave the structure untouched, and the
    ''' current fill is not consulted.
    ''' </summary>
    Private Sub setNuovaStrutturaDellaLuce(RiempimentoNew As TipoRiempimentoLuce, RiempimentoAttuale As TipoRiempimentoLuce)
        If RiempimentoNew = TipoRiempimentoLuce.LuceVuota Then
            applicaMC_setLuceVuota()
        End If
    End Sub
    ''' <summary>
    ''' When linked, the getter returns the linked Luce's value while the setter still writes this
    ''' Luce's own key, so a value set on a linked Luce shows only after unlinking.
    ''' </summary>
    Friend Property NUMERO_ZOCCOLI As Integer
        Get
            If Not IsNothing(_linkedLuce) Then
                Return _linkedLuce.NUMERO_ZOCCOLI
            Else
                Return getDataManager.getSerValoreINT(getDMPropertyName(PR_NUMERO_ZOCCOLI))
            End If
        End Get
        Set(value As Integer)
            getDataManager.setSerValoreINT(getDMPropertyName(PR_NUMERO_ZOCCOLI), value, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Goes through the property; VerificaZoccoli applies the new count on the next refresh.
    ''' </summary>
    Public Sub setNumeroDiZoccoli(NumeroDiZoccoli As Integer)
        Me.NUMERO_ZOCCOLI = NumeroDiZoccoli
    End Sub

    ''' <summary>
    ''' Same rule as NUMERO_ZOCCOLI: read from the linked Luce when linked, always written to this
    ''' Luce's own key.
    ''' </summary>
    Private Property PREVALENZA_ZOCCOLI_AFFIANCATI As String
        Get
            If Not IsNothing(_linkedLuce) Then
                Return _linkedLuce.PREVALENZA_ZOCCOLI_AFFIANCATI
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_PREVALENZA_ZA))
            End If
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_PREVALENZA_ZA), value, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Only the exact value "Z" counts; empty or any other code means not prevalent.
    ''' </summary>
    Friend Function isZoccoloPrevalenteSuAffiancati() As Boolean
        Return PREVALENZA_ZOCCOLI_AFFIANCATI = "Z"
    End Function

    Friend ReadOnly Property NOME As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_NOME))
        End Get
    End Property
    ''' <summary>
    ''' Semicolon-separated options, parsed by hasOpzioneDisegnaFermaVetro.
    ''' </summary>
    Private Property OPZIONI_PER_DISEGNO As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_OPZ_DIS))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_OPZ_DIS), value, Nothing)
        End Set
    End Property

    Private Property PESO_DIV_DEPRECATO As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_PESO_DIV_DEPRECATO))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_PESO_DIV_DEPRECATO), value, Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Resolves the weight in order: the linked Luce's weight; then, for a sub-Luce whose parent
    ''' Luce has a special divider, the weight that divider gives for this sub-Luce's index; then
    ''' the stored string.
    ''' </summary>
    Friend Function getPesoPerSuddivisione() As Decimal
        If Not IsNothing(_linkedLuce) Then
            Return _linkedLuce.getPesoPerSuddivisione()
        Else
            If TypeOf Me.getParent Is Luce Then
                Dim parentLuce As Luce = Me.getParent
                If parentLuce.hasDivisoreConOpzioniSpeciali Then
                    ' Index in the parent's listaSubLuci, or -1 if this Luce is not listed there.
                    Dim LuceIndex As Integer = getLuceIndex_as_SubLuceOfParent()
                    Return parentLuce._DivisoreConOpzioniSpeciali.getPesoPerSuddivisione_by_LuceIndex(LuceIndex)
                End If
            End If
            ' Default weight is 1 when nothing is stored.
            If String.IsNullOrEmpty(PESO_DIV_DEPRECATO) Then
                Return 1
            Else
                'se c'è la x iniziale la tolgo e uso il numero come peso
                Dim strPeso As String = PESO_DIV_DEPRECATO
                ' An optional leading lowercase "x" is stripped: "x2.5" gives 2.5 and "3" gives 3.
                ' "X2" or any text CDec cannot parse falls to the Catch and gives 1.
                If strPeso.StartsWith("x") Then strPeso = strPeso.Substring(1)
                Try
                    Return CDec(strPeso)

                Catch ex As Exception
                    Return 1
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Collects the direct children in a fixed order: zoccoli, Affiancati, sub-Luci, panel,
    ''' Divisori, GruppoAnte, special divider; absent single members are skipped.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Dim ListaDavisori_e_Altro As New List(Of SerItem)
        Dim IDmiriddiobenedir0 As String = getID()
        '-----------------------------------------

        For Each x As SerItem In listaZoccoli
            ListaDavisori_e_Altro.Add(x)
        Next
        For Each x As SerItem In listaAffiancati
            ListaDavisori_e_Altro.Add(x)
        Next
        For Each x As SerItem In listaSubLuci
            ListaDavisori_e_Altro.Add(x)
        Next
        developer.CodiceDaCompletare()
        If Not IsNothing(_pannello) Then ListaDavisori_e_Altro.Add(_pannello)
        For Each x As SerItem In _listaDivisori
            ListaDavisori_e_Altro.Add(x)
        Next
        If Not IsNothing(gruppoAnte) Then ListaDavisori_e_Altro.Add(gruppoAnte)
        If Not IsNothing(_DivisoreConOpzioniSpeciali) Then ListaDavisori_e_Altro.Add(_DivisoreConOpzioniSpeciali)

        '-----------------------------------------
        Return ListaDavisori_e_Altro
    End Function
    ''' <summary>
    ''' Depth-first pre-order list of nested Luci: each sub-Luce is followed by its own descendants,
    ''' so sub-Luci B and C where B holds D yield B, D, C. Luci under the panel are appended, and
    ''' those under the GruppoAnte only for EsplorazioneCompleta.
    ''' </summary>
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As SerItem.TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Dim listaSubluci As New List(Of Luce)
        For Each subL As Luce In Me.listaSubLuci
            listaSubluci.Add(subL)
            listaSubluci.AddRange(subL.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva))
        Next
        If Not IsNothing(_pannello) Then listaSubluci.AddRange(_pannello.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva))
        If TipoEsplorazioneRicorsiva = TipoDiEsplorazioneDellaStruttura.EsploraFinoA_GruppoAnte_Escluso Then
            'NON esploro le ante
        ElseIf TipoEsplorazioneRicorsiva = TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta Then
            If Not IsNothing(gruppoAnte) Then listaSubluci.AddRange(gruppoAnte.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva))
        End If
        Return listaSubluci
    End Function


    ''' <summary>
    ''' Draws at the parent's level.
    ''' </summary>
    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return getParent.getLivelloPerDisegno()
    End Function
    Public Function getPannello() As Pannello
        Return _pannello
    End Function
    ''' <summary>
    ''' Takes the parent's colour.
    ''' </summary>
    Public Overrides Function getColore() As String
        Return getParent.getColore()
    End Function
    ''' <summary>
    ''' Drops panel, GruppoAnte, Divisori and sub-Luci without returning them to the Telaio's pool,
    ''' unlike ScomponiLuce; the special divider, zoccoli and Affiancati stay.
    ''' </summary>
    Public Sub clean()
        _pannello = Nothing
        gruppoAnte = Nothing
        _listaDivisori.Clear()
        listaSubLuci.Clear()
    End Sub

    ''' <summary>
    ''' Zoccoli and Affiancati are sized first, then the special divider's Divisori and sub-Luci,
    ''' then the link is handled. For a linked Luce the fill follows the linked one in this
    ''' priority: panel, then Divisori with sub-Luci, then sub-Luci alone, then GruppoAnte, else
    ''' empty.
    ''' </summary>
    Public Sub refresh()
        VerificaZoccoli()
        VerificaAffiancati_x_LinkedLuce()
        VerificaDivisori_x_DivisoreConOpzioniSpeciali()
        developer.CodiceDaCompletare()
        ' Unlinked: only the children's links are cleared; the structure is left as it is.
        If IsNothing(_linkedLuce) Then
            'la luce non è collegata; pertanto scollego gli elementi figli che non sono di sua proprietà
            scollegaElementiFigli()
        Else
            ' A panel is created only when missing, after clearing the other fills; an existing
            ' panel is kept and relinked.
            If Not IsNothing(_linkedLuce._pannello) Then
                If IsNothing(_pannello) Then
                    _listaDivisori.Clear()
                    listaSubLuci.Clear()
                    gruppoAnte = Nothing
                    _pannello = New Pannello(Me)
                End If
                _pannello.setAsLinkedTo(_linkedLuce._pannello)
            Else
                ' The panel is dropped without pooling; the branches below keep only the fill the
                ' linked Luce has.
                _pannello = Nothing
                ' Divisori and sub-Luci are both realigned by index, so each pairs with the linked
                ' Luce's item at the same position.
                If _linkedLuce._listaDivisori.Count > 0 Then
                    gruppoAnte = Nothing
                    VerificaDivisori_x_LinkedLuce()
                    VerificaSubLuci_x_LinkedLuce()
                ElseIf _linkedLuce.listaSubLuci.Count > 0 Then
                    gruppoAnte = Nothing
                    _listaDivisori.Clear()
                    VerificaSubLuci_x_LinkedLuce()
                Else
                    listaSubLuci.Clear()
                    _listaDivisori.Clear()
                    ' A GruppoAnte is mirrored only here, when the linked Luce has no panel,
                    ' Divisori or sub-Luci.
                    If Not IsNothing(_linkedLuce.gruppoAnte) Then
                        If IsNothing(gruppoAnte) Then
                            _pannello = Nothing
                            ' A new GruppoAnte gets a fresh unused ID before being linked; an
                            ' existing group keeps its ID and is only relinked.
                            Dim NEW_ID As String = getSerramento.getNewUnusedID()
                            gruppoAnte = New GruppoAnte(Me, NEW_ID)
                        End If
                        gruppoAnte.setAsLinkedTo(_linkedLuce.gruppoAnte)
                    Else
                        gruppoAnte = Nothing
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the link on panel, Divisori, sub-Luci, zoccoli and Affiancati; the GruppoAnte is not
    ''' touched here.
    ''' </summary>
    Private Sub scollegaElementiFigli()
        'scollego il pannello
        If Not IsNothing(_pannello) Then _pannello.setAsLinkedTo(Nothing)
        'scollego i divisori
        For i = 0 To Me._listaDivisori.Count - 1
            _listaDivisori(i).setAsLinkedTo(Nothing)
        Next
        For i = 0 To Me.listaSubLuci.Count - 1
            listaSubLuci(i).setAsLinkedTo(Nothing)
        Next
        For i = 0 To Me.listaZoccoli.Count - 1
            listaZoccoli(i).setAsLinkedTo(Nothing)
        Next
        For Each anta As Affiancato In Me.listaAffiancati
            anta.setAsLinkedTo(Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Only "S" means yes.
    ''' </summary>
    Public Function isPrevistaInglesina() As Boolean
        Return INGLESINA_SN = "S"
    End Function
    ''' <summary>
    ''' Verifico che un punto sia un vertice del bordo della luce
    ''' </summary>
    Friend Function isVerticeDelBordo(punto As myPoint) As Boolean
        Return Me.getBordoEsterno.isVerticeDelBordo(punto)
    End Function
    Friend Function isPuntoSulBordo(punto As myPoint) As Boolean
        Return Me.getBordoEsterno.isPuntoSulBordo(punto)
    End Function
    ''' <summary>
    ''' Finds the border segment index of each point and accepts when both lie on the same or
    ''' adjacent segments, including the wrap from last to first. With 4 vertices, segments 0 and 3
    ''' pass and 0 and 2 do not. A point on no segment (index below 0) fails at once.
    ''' </summary>
    Friend Function isPuntiSuTRattoDiBordo(punto1 As myPoint, punto2 As myPoint)
        Dim indiceTratto1 As Integer = getBordoEsterno.getIndiceTrattoDiBordoDelPunto(punto1)
        If indiceTratto1 < 0 Then Return False
        Dim indiceTratto2 As Integer = getBordoEsterno.getIndiceTrattoDiBordoDelPunto(punto2)
        If indiceTratto2 < 0 Then Return False
        ' Ordering the pair makes the difference non-negative, so one test covers both argument
        ' orders.
        If indiceTratto1 > indiceTratto2 Then
            Dim swap As Integer = indiceTratto1
            indiceTratto1 = indiceTratto2
            indiceTratto2 = swap
        End If
        If (indiceTratto2 - indiceTratto1 <= 1) OrElse (indiceTratto1 = 0 AndAlso indiceTratto2 = getBordoEsterno.getNumeroDiVertici() - 1) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The dimensional update is a structural refresh; no geometry is computed here.
    ''' </summary>
    Friend Sub aggiornaDatiDimensionali()
        refresh()
    End Sub
    ''' <summary>
    ''' Verifico gli zoccoli collegati con quelli indicati dalla Luce templateLuce; 
    ''' Verifico che il numero di zoccoli sia adeguato a NumeroZoccoli
    ''' </summary>
    Private Sub VerificaZoccoli()
        ' Trims from the end or appends new "INF" zoccoli until the count equals NUMERO_ZOCCOLI;
        ' with NUMERO_ZOCCOLI 2 and 4 zoccoli present, the last two go.
        If Me.listaZoccoli.Count > NUMERO_ZOCCOLI Then
            Do Until listaZoccoli.Count <= NUMERO_ZOCCOLI
                Me.listaZoccoli.RemoveAt(Me.listaZoccoli.Count - 1)
            Loop
        Else
            Dim LuceID = Me.ID
            For i As Integer = listaZoccoli.Count + 1 To NUMERO_ZOCCOLI
                Dim nuovoZoccolo As New Affiancato(Me)
                nuovoZoccolo.posizione = "INF"
                listaZoccoli.Add(nuovoZoccolo)
            Next
        End If
        ' Pairs by index, so the linked Luce's listaZoccoli must hold at least as many items or
        ' the lookup throws; NUMERO_ZOCCOLI already reads the linked Luce's value here.
        If Not IsNothing(_linkedLuce) Then
            For i As Integer = 0 To Me.listaZoccoli.Count - 1
                listaZoccoli(i).setAsLinkedTo(_linkedLuce.listaZoccoli(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs only for a linked Luce whose outer border has as many vertices as the linked one's. The
    ''' list is then trimmed from the end or extended to the linked count, and each item is linked
    ''' to the one at the same index.
    ''' </summary>
    Private Sub VerificaAffiancati_x_LinkedLuce()
        If Not IsNothing(_linkedLuce) AndAlso Not IsNothing(_linkedLuce.getBordoEsterno) AndAlso Me.getBordoEsterno.getNumeroDiVertici = _linkedLuce.getBordoEsterno.getNumeroDiVertici Then
            If Me.listaAffiancati.Count > _linkedLuce.listaAffiancati.Count Then
                Do Until listaAffiancati.Count <= _linkedLuce.listaAffiancati.Count
                    Me.listaAffiancati.RemoveAt(Me.listaAffiancati.Count - 1)
                Loop
            Else
                Dim LuceID = Me.ID
                For i As Integer = listaAffiancati.Count + 1 To _linkedLuce.listaAffiancati.Count
                    Dim nuovoAffiancato As New Affiancato(Me)
                    nuovoAffiancato.getClone(Me)
                    listaAffiancati.Add(nuovoAffiancato)
                Next
            End If
            For i As Integer = 0 To Me.listaAffiancati.Count - 1
                listaAffiancati(i).setAsLinkedTo(_linkedLuce.listaAffiancati(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turns the special divider into concrete structure: SuddivisioneConMontantini gives
    ''' getNumeroMontantini Montante Divisori and SuddivisioneConTraversini gives
    ''' getNumeroTraversini Traverso Divisori. The lists are then resized to n Divisori and n + 1
    ''' sub-Luci, so 2 montantini give 2 Montante Divisori and 3 sub-Luci.
    ''' </summary>
    Private Sub VerificaDivisori_x_DivisoreConOpzioniSpeciali()
        If Not IsNothing(_DivisoreConOpzioniSpeciali) Then
            Dim numDivisori As Integer
            Dim tipoDivisore As Divisore.tipoDivisoreENUM
            If _DivisoreConOpzioniSpeciali.getTipoSuddivisione() = TipoSuddivisione.SuddivisioneConMontantini Then
                numDivisori = _DivisoreConOpzioniSpeciali.getNumeroMontantini()
                tipoDivisore = Divisore.tipoDivisoreENUM.Montante
                ' The first Divisore's type stands for the whole list, so a mismatch clears all
                ' Divisori before resizing.
                If _listaDivisori.Count > 0 AndAlso _listaDivisori(0).getTipoDivisore <> Divisore.tipoDivisoreENUM.Montante Then _listaDivisori.Clear()
            ElseIf _DivisoreConOpzioniSpeciali.getTipoSuddivisione() = TipoSuddivisione.SuddivisioneConTraversini Then
                numDivisori = _DivisoreConOpzioniSpeciali.getNumeroTraversini()
                tipoDivisore = Divisore.tipoDivisoreENUM.Traverso
                If _listaDivisori.Count > 0 AndAlso _listaDivisori(0).getTipoDivisore <> Divisore.tipoDivisoreENUM.Traverso Then _listaDivisori.Clear()
            End If
            ' A count of 0, or a subdivision type that is neither of the two, leaves numDivisori
            ' at 0 and empties both lists.
            If numDivisori = 0 Then
                _listaDivisori.Clear()
                listaSubLuci.Clear()
                Exit Sub
            End If
            ' Removal is from the end, so items kept at the front keep their identity and any
            ' links.
            Do While _listaDivisori.Count > numDivisori
                _listaDivisori.RemoveAt(_listaDivisori.Count - 1)
            Loop
            For i As Integer = _listaDivisori.Count + 1 To numDivisori
                Dim nuovoDivisore As New Divisore(Me)
                nuovoDivisore.setTipoDivisore(tipoDivisore)
                _listaDivisori.Add(nuovoDivisore)
            Next
            ' Keeps listaSubLuci at numDivisori + 1.
            Do While listaSubLuci.Count > numDivisori + 1
                listaSubLuci.RemoveAt(listaSubLuci.Count - 1)
            Loop
            For i As Integer = listaSubLuci.Count + 1 To numDivisori + 1
                Dim nuovaSubLuce As New Luce(Me, Nothing)
                listaSubLuci.Add(nuovaSubLuce)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sizes the Divisori to the linked Luce's count and links each to the same index; new Divisori
    ''' get no type here.
    ''' </summary>
    Private Sub VerificaDivisori_x_LinkedLuce()
        If Not IsNothing(_linkedLuce) Then
            If _listaDivisori.Count > _linkedLuce._listaDivisori.Count Then
                Do While _listaDivisori.Count > _linkedLuce._listaDivisori.Count
                    _listaDivisori.RemoveAt(_listaDivisori.Count - 1)
                Loop
            Else
                For i As Integer = _listaDivisori.Count + 1 To _linkedLuce._listaDivisori.Count
                    Dim nuovoDivisore As New Divisore(Me)
                    _listaDivisori.Add(nuovoDivisore)
                Next
            End If
            For i As Integer = 0 To _listaDivisori.Count - 1
                _listaDivisori(i).setAsLinkedTo(_linkedLuce._listaDivisori(i))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same resize-then-link scheme for sub-Luci; new ones draw fresh IDs through the constructor.
    ''' </summary>
    Private Sub VerificaSubLuci_x_LinkedLuce()
        If Not IsNothing(_linkedLuce) Then
            If Me.listaSubLuci.Count > _linkedLuce.listaSubLuci.Count Then
                Do While Me.listaSubLuci.Count > _linkedLuce.listaSubLuci.Count
                    Me.listaSubLuci.RemoveAt(Me.listaSubLuci.Count - 1)
                Loop
            Else
                For i As Integer = Me.listaSubLuci.Count + 1 To _linkedLuce.listaSubLuci.Count
                    Dim nuovaSubLuce As New Luce(Me, Nothing)
                    Me.listaSubLuci.Add(nuovaSubLuce)
                Next
            End If
            For i As Integer = 0 To Me.listaSubLuci.Count - 1
                Me.listaSubLuci(i).setAsLinkedTo(_linkedLuce.listaSubLuci(i))
            Next
        End If
    End Sub
    ''' <summary>
    ''' For this Luce itself the border comes from the parent. For one of its own sub-Luci, when
    ''' Divisori exist, the first Divisore's type picks a vertical cut (Montante) or a horizontal
    ''' cut (Traverso) of this Luce's border. Any other item, such as the panel or GruppoAnte, gets
    ''' this Luce's border unchanged.
    ''' </summary>
    Friend Overrides Function getBordoOfSubItem_Rif_EsternoTelaio(subItem As SerItem) As Bordo
        If subItem.Equals(Me) Then
            Return Me.getParent.getBordoOfSubItem_Rif_EsternoTelaio(subItem)
        Else
            ' getTipoRiempimento gives LuceConSubLuci only when there is no panel and no
            ' GruppoAnte.
            If getTipoRiempimento() = TipoRiempimentoENUM.LuceConSubLuci AndAlso TypeOf subItem Is Luce Then
                If Me._listaDivisori.Count = 0 Then
                    Return Me.getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me)
                Else
                    Select Case Me._listaDivisori(0).getTipoDivisore()
                        Case Divisore.tipoDivisoreENUM.Montante
                            Return estraiBordoSubSezioneVerticale_Rif_EsternoTelaio(subItem)
                        Case Divisore.tipoDivisoreENUM.Traverso
                            Return estraiBordoSubSezioneOrizzontale_Rif_EsternoTelaio(subItem)
                        Case Else
                            Return Me.getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me)
                    End Select
                End If
            Else
                Return Me.getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me)
            End If
        End If
    End Function
    ''' <summary>
    ''' Locates subItem at index i in listaSubLuci; the Traverso below is i - 1 and the one above is
    ''' i. Divisori axes from getAsseFromBordo become cut positions, GeneratoreElementiSerramento
    ''' splits this Luce's border, and the piece holding the sub-Luce is returned. With 2 Traversi
    ''' and 3 sub-Luci, sub-Luce 1 is cut at both axes and takes piece 1. Sub-Luce 2 is cut at axis
    ''' 1 and takes piece 1, and sub-Luce 0 is cut at axis 0 and takes piece 0.
    ''' </summary>
    Private Function estraiBordoSubSezioneOrizzontale_Rif_EsternoTelaio(subItem As SerItem) As Bordo
        Dim indiceSubLuceDaTraverso_BassoRif As Integer = -999
        Dim indiceSubLuceDaTraverso_AltoRif As Integer = -999
        For i As Integer = 0 To Me.listaSubLuci.Count - 1
            If Me.listaSubLuci(i).Equals(subItem) Then
                indiceSubLuceDaTraverso_BassoRif = i - 1
                indiceSubLuceDaTraverso_AltoRif = i
                Exit For
            End If
        Next
        Dim listaComandi As New List(Of GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale)
        Dim idx_BordoDaEstrarre As Integer
        ' Both neighbours exist: three bands, and the middle one between the two axes is the
        ' target.
        If indiceSubLuceDaTraverso_BassoRif >= 0 And indiceSubLuceDaTraverso_AltoRif < Me._listaDivisori.Count Then
            'il sublieviteInterno è quello centrale indicato dal comando
            Dim comando0 As New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando0.quotaBordoSUP = _listaDivisori(indiceSubLuceDaTraverso_BassoRif).getAsseFromBordo
            comando0.isPrimoElementoINF = True
            listaComandi.Add(comando0)
            Dim comando1 As New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando1.quotaBordoINF = _listaDivisori(indiceSubLuceDaTraverso_BassoRif).getAsseFromBordo
            comando1.quotaBordoSUP = _listaDivisori(indiceSubLuceDaTraverso_AltoRif).getAsseFromBordo
            listaComandi.Add(comando1)
            Dim comando2 As New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando2.quotaBordoINF = _listaDivisori(indiceSubLuceDaTraverso_AltoRif).getAsseFromBordo
            comando2.isUltimoElementoSUP = True
            listaComandi.Add(comando2)
            idx_BordoDaEstrarre = 1
        ElseIf indiceSubLuceDaTraverso_BassoRif >= 0 Then
            'se entro qui il sublieviteInterno è l'ultima laterale a Dx
            Dim comando1 As New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando1.quotaBordoSUP = _listaDivisori(indiceSubLuceDaTraverso_BassoRif).getAsseFromBordo
            comando1.isPrimoElementoINF = True
            listaComandi.Add(comando1)
            Dim comando0 As New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando0.quotaBordoINF = _listaDivisori(indiceSubLuceDaTraverso_BassoRif).getAsseFromBordo
            comando0.isUltimoElementoSUP = True
            listaComandi.Add(comando0)
            ' The sub-Luce lies above the only cut, so the second piece is taken.
            idx_BordoDaEstrarre = 1
        ElseIf indiceSubLuceDaTraverso_AltoRif < Me._listaDivisori.Count Then
            'se entro qui il sublieviteInterno è la prima laterale a Sx
            Dim comando = New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando.quotaBordoSUP = _listaDivisori(indiceSubLuceDaTraverso_AltoRif).getAsseFromBordo
            comando.isPrimoElementoINF = True
            listaComandi.Add(comando)
            Dim comando1 = New GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            comando1.quotaBordoINF = _listaDivisori(indiceSubLuceDaTraverso_AltoRif).getAsseFromBordo
            comando1.isUltimoElementoSUP = True
            listaComandi.Add(comando1)
            ' The sub-Luce lies below the only cut, so the first piece is taken.
            idx_BordoDaEstrarre = 0
        Else
            Throw New Exception("Errore in 'Luce.estraiBordoSubSezioneOrizzontale': impossibile individuare subItem!")
        End If
        ' Read from subItem's Serramento and passed to the splitter unchanged.
        Dim ignoraConflitti As Boolean = subItem.getSerramento.bOpzioneIgnoraConflittiSuddivisioneDivisori
        ' The source border is this Luce's own, asked of the parent on each call, so nested
        ' sub-Luci recurse up the tree to the Telaio.
        Dim listaBordi As List(Of Bordo) = GeneratoreElementiSerramento.suddividiPoligonoInOrizzontale_e_ImpostaBordi(Me.getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me), listaComandi, ignoraConflitti)
        Return listaBordi(idx_BordoDaEstrarre)
    End Function
    ''' <summary>
    ''' Vertical counterpart of estraiBordoSubSezioneOrizzontale: the Montante left of sub-Luce i is
    ''' i - 1 and the one on its right is i. Cuts use quotaBordoSX and quotaBordoDX, and the same
    ''' three cases take piece 1, piece 1 or piece 0.
    ''' </summary>
    Private Function estraiBordoSubSezioneVerticale_Rif_EsternoTelaio(subItem As SerItem) As Bordo
        Dim indiceSubLuceDaMontante_SxRif As Integer = -999
        Dim indiceSubLuceDaMontante_DxRif As Integer = -999
        For i As Integer = 0 To Me.listaSubLuci.Count - 1
            If Me.listaSubLuci(i).Equals(subItem) Then
                indiceSubLuceDaMontante_SxRif = i - 1
                indiceSubLuceDaMontante_DxRif = i
                Exit For
            End If
        Next
        Dim listaComandi As New List(Of GeneratoreElementiSerramento.comandoSuddivisioneInVerticale)
        Dim idx_BordoDaEstrarre As Integer
        If indiceSubLuceDaMontante_SxRif >= 0 And indiceSubLuceDaMontante_DxRif < Me._listaDivisori.Count Then
            'il sublieviteInterno è quello centrale indicato dal comando
            Dim comando0 As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando0.quotaBordoDX = _listaDivisori(indiceSubLuceDaMontante_SxRif).getAsseFromBordo
            comando0.isPrimoElementoSX = True
            listaComandi.Add(comando0)
            Dim comando1 As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando1.quotaBordoSX = _listaDivisori(indiceSubLuceDaMontante_SxRif).getAsseFromBordo
            comando1.quotaBordoDX = _listaDivisori(indiceSubLuceDaMontante_DxRif).getAsseFromBordo
            listaComandi.Add(comando1)
            Dim comando2 As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando2.quotaBordoSX = _listaDivisori(indiceSubLuceDaMontante_DxRif).getAsseFromBordo
            comando2.isUltimoElementoDX = True
            listaComandi.Add(comando2)
            idx_BordoDaEstrarre = 1
        ElseIf indiceSubLuceDaMontante_SxRif >= 0 Then
            'se entro qui il sublieviteInterno è l'ultima laterale a Dx
            Dim comando1 As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando1.quotaBordoDX = _listaDivisori(indiceSubLuceDaMontante_SxRif).getAsseFromBordo
            comando1.isPrimoElementoSX = True
            listaComandi.Add(comando1)
            Dim comando0 As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando0.quotaBordoSX = _listaDivisori(indiceSubLuceDaMontante_SxRif).getAsseFromBordo
            comando0.isUltimoElementoDX = True
            listaComandi.Add(comando0)
            idx_BordoDaEstrarre = 1
        ElseIf indiceSubLuceDaMontante_DxRif < Me._listaDivisori.Count Then
            'se entro qui il sublieviteInterno è la prima laterale a Sx
            Dim comando = New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando.quotaBordoDX = _listaDivisori(indiceSubLuceDaMontante_DxRif).getAsseFromBordo
            comando.isPrimoElementoSX = True
            listaComandi.Add(comando)
            Dim comando1 = New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            comando1.quotaBordoSX = _listaDivisori(indiceSubLuceDaMontante_DxRif).getAsseFromBordo
            comando1.isUltimoElementoDX = True
            listaComandi.Add(comando1)
            idx_BordoDaEstrarre = 0
        Else
            Throw New Exception("Errore in 'Luce.estraiBordoSubSezioneVerticale': impossibile individuare subItem!")
        End If
        Dim ignoraConflitti As Boolean = subItem.getSerramento.bOpzioneIgnoraConflittiSuddivisioneDivisori
        Dim listaBordi As List(Of Bordo) = GeneratoreElementiSerramento.suddividiPoligonoInVerticale_e_ImpostaBordi(Me.getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me), listaComandi, ignoraConflitti)
        ' Piece indexes follow the order of the commands built above.
        Return listaBordi(idx_BordoDaEstrarre)
    End Function
    ''' <summary>
    ''' True only when the parent Telaio reports this exact Luce as its outer-layer Luce; with no
    ''' Telaio above, the result is false.
    ''' </summary>
    Public Function isLuceStratoEsterno() As Boolean
        Dim parentTelaio As Telaio = Me.getParentTelaio()
        If IsNothing(parentTelaio) Then
            Return False
        Else
            If Not IsNothing(parentTelaio.getLuceStratoEsterno) AndAlso parentTelaio.getLuceStratoEsterno.Equals(Me) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Serializes the Luce as commands prefixed with its ID, in an order applicaMC can replay:
    ''' zoccoli, PREVALENZA_ZA, RIF_ANTA_INDEX, Affiancati, special divider, Divisori with sub-Luci,
    ''' GruppoAnte, panel. Each child's own commands follow its add command, so the child exists
    ''' before its properties are set.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String
        Dim MC As New MacroComandi
        Dim strMC As String
        '----------------------------------------------
        If Me.listaZoccoli.Count > 0 Then
            ' The count written is the list's actual size, not the stored NUMERO_ZOCCOLI.
            strMC = Me.getID & ".NUMERO_ZOCCOLI=" & Me.listaZoccoli.Count.ToString
            MC.addMC(strMC)
            For Each zoccolo In Me.listaZoccoli
                strMC = Me.getID & ".addZoccolo(" & zoccolo.getID & ")"
                MC.addMC(strMC)
                MC.addMC(zoccolo.getMacroComandi)
            Next
        End If
        '----------------------------------------------
        If Not String.IsNullOrEmpty(PREVALENZA_ZOCCOLI_AFFIANCATI) Then
            strMC = Me.getID & ".PREVALENZA_ZA=" & PREVALENZA_ZOCCOLI_AFFIANCATI
            MC.addMC(strMC)
        End If
        '----------------------------------------------
        If Me.RifAntaCorrispondenteIndex > 0 Then
            strMC = Me.getID & ".RIF_ANTA_INDEX=" & Me.RifAntaCorrispondenteIndex.ToString
            MC.addMC(strMC)
        End If
        '----------------------------------------------
        If Me.listaAffiancati.Count > 0 Then
            For Each affiancato As Affiancato In Me.listaAffiancati
                ' Only the codes INT and EST are written; an Affiancato with another code goes to
                ' the debug output and is omitted.
                Select Case affiancato.tipoInternoEsterno.getCodice()
                    Case "INT"
                        strMC = Me.getID & ".addAffiancatoInterno(" & affiancato.getID & "," & affiancato.posizione & ")"
                        MC.addMC(strMC)
                        MC.addMC(affiancato.getMacroComandi)
                    Case "EST"
                        strMC = Me.getID & ".addAffiancatoEsterno(" & affiancato.getID & "," & affiancato.posizione & ")"
                        MC.addMC(strMC)
                        MC.addMC(affiancato.getMacroComandi)
                    Case Else
                        Debug.Print("ERRORE NELLA GESTIONE DELL'AFFIANCATO " & affiancato.getID)
                End Select
            Next
        End If
        '----------------------------------------------
        If Not IsNothing(_DivisoreConOpzioniSpeciali) Then
            strMC = Me.getID & ".HaDivisoreSpeciale(" & _DivisoreConOpzioniSpeciali.getID & ")"
            MC.addMC(strMC)
            MC.addMC(_DivisoreConOpzioniSpeciali.getMacroComandi)
        End If
        '----------------------------------------------
        If _listaDivisori.Count > 0 Then
            Dim strTipoEl As String = ""
            ' The type of the first Divisore decides the command name for the whole list.
            Dim tipoDivisore As Divisore.tipoDivisoreENUM = Me._listaDivisori(0).getTipoDivisore()
            Select Case tipoDivisore
                Case Divisore.tipoDivisoreENUM.Montante
                    strTipoEl = Me.getID & ".HaMontanti("
                Case Divisore.tipoDivisoreENUM.Traverso
                    strTipoEl = Me.getID & ".HaTraversi("
            End Select
            Dim isPrimo As Boolean = True
            For Each el As Divisore In Me._listaDivisori
                If isPrimo Then
                    strTipoEl = strTipoEl & el.getID
                    isPrimo = False
                Else
                    strTipoEl = strTipoEl & "," & el.getID
                End If
            Next
            strTipoEl = strTipoEl & ")"
            MC.addMC(strTipoEl)
            '---------------------------------------------
            For Each el As Divisore In _listaDivisori
                MC.addMC(el.getMacroComandi)
            Next
            '---------------------------------------------
            Select Case tipoDivisore
                Case Divisore.tipoDivisoreENUM.Montante
                    isPrimo = True
                    For Each el As Divisore In _listaDivisori
                        If isPrimo Then
                            strTipoEl = el.getID & ".setLuceSxByID(" & el.getLuceSx.getID & ")"
                            MC.addMC(strTipoEl)
                            isPrimo = False
                        End If
                        strTipoEl = el.getID & ".setLuceDxByID(" & el.getLuceDx.getID & ")"
                        MC.addMC(strTipoEl)
                    Next
                Case Divisore.tipoDivisoreENUM.Traverso
                    isPrimo = True
                    For Each el As Divisore In _listaDivisori
                        If isPrimo Then
                            strTipoEl = el.getID & ".setLuceInfByID(" & el.getLuceInferiore.getID & ")"
                            MC.addMC(strTipoEl)
                            isPrimo = False
                        End If
                        strTipoEl = el.getID & ".setLuceSupByID(" & el.getLuceSuperiore.getID & ")"
                        MC.addMC(strTipoEl)
                    Next
            End Select
            '---------------------------------------------
            For Each subLuce In Me.listaSubLuci
                MC.addMC(subLuce.getMacroComandi)
            Next
        Else
            ' Without Divisori, each sub-Luce is added explicitly before its own commands.
            For Each subLuce In Me.listaSubLuci
                strMC = Me.getID & ".AddSubLuce(" & subLuce.getID & ")"
                MC.addMC(strMC)
                MC.addMC(subLuce.getMacroComandi)
            Next
        End If
        If Not IsNothing(gruppoAnte) Then
            strMC = Me.getID & ".addGruppoAnte(" & gruppoAnte.getID & ")"
            MC.addMC(strMC)
            MC.addMC(gruppoAnte.getMacroComandi)
        End If
        If Not IsNothing(_pannello) Then
            strMC = Me.getID & ".addPannello(" & _pannello.getID & ")"
            MC.addMC(strMC)
            MC.addMC(_pannello.getMacroComandi)
        End If


        '----------------------------------------------
        Return MC.getMacroComandi
    End Function
    ''' <summary>
    ''' DDX name of this Luce: the Telaio's DDX name, then "_LIGHT", then the number the Telaio
    ''' assigns to this Luce.
    ''' </summary>
    Friend Function ddxGetLuceBaseName() As String
        Dim parentTelaioAtt As Telaio = Me.getParentTelaio()
        Return parentTelaioAtt.ddx_getDDXName() & "_LIGHT" & parentTelaioAtt.ddxGetLuceDDXNumber(Me)
    End Function
    ''' <summary>
    ''' Only one fill is exported: the panel when present, otherwise the GruppoAnte. Divisori and
    ''' sub-Luci are handled by getComandiDDX_x_CreazioneLuci.
    ''' </summary>
    Public Function getComandiDDX_x_RiempimentoDellaLuce() As String
        Dim LuceBase_DDX As String = ddxGetLuceBaseName()
        Dim strRiempimento As New ComandiDDX
        If Not IsNothing(_pannello) Then
            strRiempimento.addCDDX(_pannello.getComandiDDX(LuceBase_DDX))
        ElseIf Not IsNothing(gruppoAnte) Then
            Dim strGruppoAnte As String = gruppoAnte.getComandiDDX(LuceBase_DDX)
            strRiempimento.addCDDX(strGruppoAnte)
        End If
        Return strRiempimento.getComandiDDX
    End Function
    ''' <summary>
    ''' With any Affiancati the result comes solely from getComandiDDX_x_ddxGestioneAffiancati, so
    ''' zoccoli and Divisori add nothing then. Otherwise zoccoli come first, then the subdivision
    ''' chosen by the first Divisore's type, and any other type throws.
    ''' </summary>
    Public Function getComandiDDX_x_CreazioneLuci() As String
        If listaAffiancati.Count > 0 Then
            developer.AAA_DaSistemareSubito()
            Return getComandiDDX_x_ddxGestioneAffiancati()
        Else
            Dim comandiDDX As New ComandiDDX
            If Not IsNothing(listaZoccoli) AndAlso listaZoccoli.Count > 0 Then
                comandiDDX.addCDDX(getComandiDDX_x_ddxGestioneZoccoli())
            End If
            If _listaDivisori.Count > 0 Then
                Select Case _listaDivisori(0).getTipoDivisore
                    Case Divisore.tipoDivisoreENUM.Montante
                        comandiDDX.addCDDX(getComandiDDX_x_SuddividiLuceConMontantiCentrali)
                    Case Divisore.tipoDivisoreENUM.Traverso
                        comandiDDX.addCDDX(getComandiDDX_x_SuddividiLuceConTraversiCentrali)
                    Case Else
                        Throw New Exception("Errore in Luce.getComandiDDX: tipo divisore non riconosciuto o non supportato")
                End Select
            End If
            Return comandiDDX.getComandiDDX
        End If
    End Function
    ''' <summary>
    ''' Each zoccolo is appended to the Telaio's ddxListaCentrali and named after the list's new
    ''' size, so numbering is 1-based and shared with every divider of the Telaio. With 2 centrals
    ''' already listed, the zoccolo becomes the Telaio name plus _CEN3. Returns Nothing when there
    ''' are no zoccoli.
    ''' </summary>
    Private Function getComandiDDX_x_ddxGestioneZoccoli()
        If IsNothing(Me.listaZoccoli) OrElse Me.listaZoccoli.Count = 0 Then Return Nothing
        '***********************************************************************
        Dim strCDDX As String = Nothing
        developer.CodiceDaCompletare()
        Dim comandiDDX As New ComandiDDX
        Dim ParentTelaioAtt As Telaio = Me.getParentTelaio()
        Dim telaioDDX_Name As String = Me.getParentTelaio.ddx_getDDXName()
        For Each zoccolo As Affiancato In Me.listaZoccoli
            ParentTelaioAtt.ddxListaCentrali.Add(zoccolo)
            Dim zocDDX_Name As String = telaioDDX_Name & "_CEN" & ParentTelaioAtt.ddxListaCentrali.Count.ToString()
            strCDDX = zocDDX_Name & "_TYPE=4"
            comandiDDX.addCDDX(strCDDX)
            strCDDX = zocDDX_Name & "_LIGHT=1"
            comandiDDX.addCDDX(strCDDX)
            strCDDX = zocDDX_Name & "_REF=4"
            comandiDDX.addCDDX(strCDDX)
            strCDDX = zocDDX_Name & "_NBR=1"
            comandiDDX.addCDDX(strCDDX)
            strCDDX = zocDDX_Name & "_ABS=1"
            comandiDDX.addCDDX(strCDDX)
            ' Format "#0" writes the section as a whole number, so 68.6 becomes 69.
            strCDDX = zocDDX_Name & "_SEZ=" & zoccolo.getSezione.ToString("#0")
            comandiDDX.addCDDX(strCDDX)
            strCDDX = zocDDX_Name & "_POS=0"
            comandiDDX.addCDDX(strCDDX)
        Next
        '***********************************************************************
        Return comandiDDX.getComandiDDX()
    End Function
    Private Function getComandiDDX_x_ddxGestioneAffiancati()
        Return String.Empty
    End Function
    ''' <summary>
    ''' A weighted subdivision goes to the single-entry export with type "0". Otherwise each
    ''' Traverso becomes its own central dividing the current Luce. The two pieces replace that Luce
    ''' in ddxListaLuci and the upper piece is divided next, so Traversi are consumed from bottom to
    ''' top.
    ''' </summary>
    Private Function getComandiDDX_x_SuddividiLuceConTraversiCentrali() As String
        If HasDivisoriConLuciPesate_x_DDX() Then Return getComandiDDX_x_SuddividiLuceConDivisoriAdattaLuce("0")
        'per ora gestione solo di traversi al centro della luce
        Dim ComandiDDX_STR As New ComandiDDX
        Dim strCommand As String
        Dim LuceDaDividere As Luce = Me
        Dim parentTelaioAtt As Telaio = Me.getParentTelaio()
        For Each traverso As Divisore In Me._listaDivisori
            parentTelaioAtt.ddxListaCentrali.Add(traverso)
            Dim traverso_DDX_BaseName As String = parentTelaioAtt.ddx_getDDXName() & "_CEN" & parentTelaioAtt.ddxListaCentrali.Count.ToString
            ' Bottom-referenced Traversi use the distance-based writer; every other reference uses
            ' the height-based one.
            If traverso.getRiferimento() = TipoRiferimento.TelaioBordoINF OrElse traverso.getRiferimento() = TipoRiferimento.EsternoTelaioINF Then
                ComandiDDX_STR.addCDDX(getComandiDDX_x_SuddividiLuceConTraversiCentraliRifInferiori(traverso_DDX_BaseName, parentTelaioAtt, LuceDaDividere, traverso))
            Else
                ComandiDDX_STR.addCDDX(getComandiDDX_x_SuddividiLuceConTraversiCentraliAltriRif(traverso_DDX_BaseName, parentTelaioAtt, LuceDaDividere, traverso))
            End If
            ' ddxListaLuci keeps step with the export: the divided Luce leaves and its two pieces
            ' enter.
            parentTelaioAtt.ddxListaLuci.Remove(LuceDaDividere)
            parentTelaioAtt.ddxListaLuci.Add(traverso.getLuceInferiore)
            parentTelaioAtt.ddxListaLuci.Add(traverso.getLuceSuperiore)
            LuceDaDividere = traverso.getLuceSuperiore
        Next
        Return ComandiDDX_STR.getComandiDDX
    End Function
    ''' <summary>
    ''' Without a panel the filling parameter is "0"; otherwise the panel supplies it.
    ''' </summary>
    Public Function DDX_getParametroRiempimento() As String
        Dim pannello As Pannello = getPannello()
        If IsNothing(pannello) Then
            Return "0"
        Else
            Return pannello.DDX_getParametroRiempimento()
        End If
    End Function
    ''' <summary>
    ''' Reports whether the Divisori use AdattaAllaLuce_DEPRECATO, judged by the first one. Mixing
    ''' that reference with any other throws, because the weighted export writes all Divisori as one
    ''' entry; other mixed references pass. Callers reach it only with at least one Divisore.
    ''' </summary>
    Private Function HasDivisoriConLuciPesate_x_DDX() As Boolean
        Dim TRAV_01 As SerramentoTYPE.TipoRiferimento = Nothing
        If _listaDivisori.Count > 0 Then
            'qui è ok; sono traversini
            'se i traversi hanno riferimento diversi è un problema
            TRAV_01 = _listaDivisori(0).getRiferimento()
            For Each traversoAltro As Divisore In _listaDivisori
                If traversoAltro.getRiferimento() <> TRAV_01 Then
                    Dim rifALTRO As TipoRiferimento = traversoAltro.getRiferimento()
                    If rifALTRO = TipoRiferimento.AdattaAllaLuce_DEPRECATO OrElse TRAV_01 = TipoRiferimento.AdattaAllaLuce_DEPRECATO Then _
                        Throw New Exception("L'esportazione a DDX non supporta la suddivisione con riferimenti misti delle luci e traversi. La luce """ & traversoAltro.getID() & """ contiene divisori con riferimenti non compatibili tra loro.")
                End If
            Next
        End If
        Return TRAV_01 = TipoRiferimento.AdattaAllaLuce_DEPRECATO
    End Function

    ''' <summary>
    ''' Writes all Divisori as one central: NBR is the Divisori count, SEZ lists their sections and
    ''' PROP_LIGHT_P the sub-Luci weights, space-separated. Two Divisori of section 60 and 80 over
    ''' sub-Luci weighted 1, 2 and 1 give "_SEZ=60 80" and "_PROP_LIGHT_P=1 2 1". Only the first
    ''' Divisore enters ddxListaCentrali, and this Luce is replaced in ddxListaLuci by all its
    ''' sub-Luci.
    ''' </summary>
    Private Function getComandiDDX_x_SuddividiLuceConDivisoriAdattaLuce(Type As String) As String
        Dim ComandiDDX_STR As New ComandiDDX
        Dim strCommand As String
        Dim LuceDaDividere As Luce = Me
        Dim parentTelaioAtt As Telaio = Me.getParentTelaio()
        'PARTE COMUNE E INIZIALE per EVITARE il DUPLICATO R --- 18.02.2023
        '----------------------------------------
        parentTelaioAtt.ddxListaCentrali.Add(_listaDivisori(0))
        Dim comando_DDX_BaseName As String = parentTelaioAtt.ddx_getDDXName & "_CEN" & parentTelaioAtt.ddxListaCentrali.Count.ToString
        strCommand = comando_DDX_BaseName & "_TYPE=" & Type
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = comando_DDX_BaseName & "_LIGHT=" & parentTelaioAtt.ddxGetLuceDDXNumber(LuceDaDividere)
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = comando_DDX_BaseName & "_REF=0"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = comando_DDX_BaseName & "_NBR=" & _listaDivisori.Count.ToString
        ComandiDDX_STR.addCDDX(strCommand)
        '----------------------------------------

        Dim listaSezioni As String = ""
        Dim listaPesi As String = ""
        For Each divisoreAtt In _listaDivisori
            If Not String.IsNullOrEmpty(listaSezioni) Then listaSezioni = listaSezioni & " "
            listaSezioni = listaSezioni & divisoreAtt.getSezione.ToString()
        Next
        For Each subLuce In listaSubLuci
            If Not String.IsNullOrEmpty(listaPesi) Then listaPesi = listaPesi & " "
            listaPesi = listaPesi & subLuce.getPesoPerSuddivisione.ToString()
        Next
        strCommand = comando_DDX_BaseName & "_SEZ=" & listaSezioni
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = comando_DDX_BaseName & "_PROP_LIGHT_P=" & listaPesi
        ComandiDDX_STR.addCDDX(strCommand)
        parentTelaioAtt.ddxListaLuci.Remove(LuceDaDividere)
        parentTelaioAtt.ddxListaLuci.AddRange(Me.listaSubLuci)
        Return ComandiDDX_STR.getComandiDDX
    End Function

    ''' <summary>
    ''' Writes one bottom-referenced Traverso as TYPE 3 with REF 0 and ABS 1; POS is the Divisore's
    ''' distance from its reference.
    ''' </summary>
    Private Function getComandiDDX_x_SuddividiLuceConTraversiCentraliRifInferiori(cenBasename As String, telaioRif As Telaio, luceDaDividere As Luce, d As Divisore) As String
        '********************************************************************************************
        Dim ComandiDDX_STR As New ComandiDDX
        Dim strCommand As String
        strCommand = cenBasename & "_TYPE=3"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_LIGHT=" & telaioRif.ddxGetLuceDDXNumber(luceDaDividere)
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_NBR=1"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_SEZ=" & d.getSezione()
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_REF=0"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_ABS=1"
        ComandiDDX_STR.addCDDX(strCommand)
        '-----------------------------------
        Dim distanzaQuota As Decimal = d.getDistanza_Riferimento_Quota()
        If d.getRiferimento = TipoRiferimento.EsternoTelaioINF AndAlso d.getLuce1DelTelaioPrincipale.getParentTelaio.isTelaioDiUnAnta Then
            distanzaQuota = distanzaQuota - 0D
        End If
        strCommand = cenBasename & "_POS=" & distanzaQuota
        ComandiDDX_STR.addCDDX(strCommand)
        Return ComandiDDX_STR.getComandiDDX
    End Function

    ''' <summary>
    ''' Picks the reference side from the Divisore. Top-side references (Superiore, TelaioBordoSUP,
    ''' EsternoTelaioSUP) write REF 0 with the lower Luce's HMAX as POS. All others write REF 1 with
    ''' the upper Luce's HMAX.
    ''' </summary>
    Public Function getComandiDDX_x_SuddividiLuceConTraversiCentraliAltriRif(cenBasename As String, telaioRif As Telaio, luceDaDividere As Luce, d As Divisore) As String
        'nelle esportazioni a DDX dei traversini non posso usare il riferimento ADATTA ALLA LUCE
        'Se il divisore ha riferimento relativo a SUPERIORE oppure a TELAIO o ESTERNO BORDO SUP allora uso il riferimento alto
        'altrimenti uso il riferimento basso
        '********************************************************************************************
        Dim ComandiDDX_STR As New ComandiDDX
        Dim strCommand As String
        strCommand = cenBasename & "_TYPE=0"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_LIGHT=" & telaioRif.ddxGetLuceDDXNumber(luceDaDividere)
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_NBR=1"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_ABS=1"
        ComandiDDX_STR.addCDDX(strCommand)
        strCommand = cenBasename & "_SEZ=" & d.getSezione
        ComandiDDX_STR.addCDDX(strCommand)
        Dim altezzaInterna As Decimal = 0
        If d.getRiferimento = TipoRiferimento.Superiore OrElse d.getRiferimento = TipoRiferimento.TelaioBordoSUP OrElse d.getRiferimento = TipoRiferimento.EsternoTelaioSUP Then
            strCommand = cenBasename & "_REF=0"
            ComandiDDX_STR.addCDDX(strCommand)
            altezzaInterna = d.getLuceInferiore.getHMAX()
        Else
            strCommand = cenBasename & "_REF=1"
            ComandiDDX_STR.addCDDX(strCommand)
            altezzaInterna = d.getLuceSuperiore.getHMAX()
        End If
        strCommand = cenBasename & "_POS=" & altezzaInterna.ToString
        ComandiDDX_STR.addCDDX(strCommand)
        Return ComandiDDX_STR.getComandiDDX
    End Function

    ''' <summary>
    ''' A weighted subdivision goes to the single-entry export with type "1". Otherwise each
    ''' Montante becomes its own central with TYPE 1. Left-side references write REF 0 and the left
    ''' Luce's LMAX, and others write REF 1 and the right Luce's LMAX. The divided Luce is replaced
    ''' in ddxListaLuci by the Divisore's two Luci, and the next Montante divides the
    ''' getLuceSuperiore one.
    ''' </summary>
    Private Function getComandiDDX_x_SuddividiLuceConMontantiCentrali() As String
        developer.AAA_DaSistemareSubito()
        If HasDivisoriConLuciPesate_x_DDX() Then Return getComandiDDX_x_SuddividiLuceConDivisoriAdattaLuce("1")
        Dim ComandiDDX_STR As New ComandiDDX
        Dim strCommand As String
        Dim LuceDaDividere As Luce = Me
        Dim parentTelaioAtt As Telaio = Me.getParentTelaio()
        Dim sezioneParentTelaio As Decimal = parentTelaioAtt.getSezione()
        Dim sezioneSubTelaio As Decimal = parentTelaioAtt.getSezione()
        Dim sezioneMontante As Decimal
        For Each montante As Divisore In Me._listaDivisori
            parentTelaioAtt.ddxListaCentrali.Add(montante)
            Dim montante_DDX_BaseName As String = parentTelaioAtt.ddx_getDDXName() & "_CEN" & parentTelaioAtt.ddxListaCentrali.Count.ToString()
            strCommand = montante_DDX_BaseName & "_TYPE=1"
            ComandiDDX_STR.addCDDX(strCommand)
            strCommand = montante_DDX_BaseName & "_LIGHT=" & parentTelaioAtt.ddxGetLuceDDXNumber(LuceDaDividere)
            ComandiDDX_STR.addCDDX(strCommand)
            strCommand = montante_DDX_BaseName & "_NBR=1"
            ComandiDDX_STR.addCDDX(strCommand)
            strCommand = montante_DDX_BaseName & "_SEZ=" & montante.getSezione()
            ComandiDDX_STR.addCDDX(strCommand)
            strCommand = montante_DDX_BaseName & "_ABS=1"
            ComandiDDX_STR.addCDDX(strCommand)
            '-----------------------------------
            Dim larghezzaInterna As Decimal = 0
            If montante.getRiferimento() = SerramentoTYPE.TipoRiferimento.Sinistra OrElse montante.getRiferimento() = SerramentoTYPE.TipoRiferimento.TelaioBordoSX OrElse montante.getRiferimento() = SerramentoTYPE.TipoRiferimento.EsternoTelaioSX Then
                strCommand = montante_DDX_BaseName & "_REF=0"
                ComandiDDX_STR.addCDDX(strCommand)
                larghezzaInterna = montante.getLuceSx.getLMAX()
            Else
                strCommand = montante_DDX_BaseName & "_REF=1"
                ComandiDDX_STR.addCDDX(strCommand)
                larghezzaInterna = montante.getLuceDx.getLMAX()
            End If
            strCommand = montante_DDX_BaseName & "_POS=" & larghezzaInterna.ToString()
            ComandiDDX_STR.addCDDX(strCommand)
            parentTelaioAtt.ddxListaLuci.Remove(LuceDaDividere)
            parentTelaioAtt.ddxListaLuci.Add(montante.getLuceInferiore)
            parentTelaioAtt.ddxListaLuci.Add(montante.getLuceSuperiore)
            LuceDaDividere = montante.getLuceSuperiore
        Next
        Return ComandiDDX_STR.getComandiDDX
    End Function

    ''' <summary>
    ''' Dispatches one command. A leading identifier routes the rest to the sub-item with that ID.
    ''' Otherwise the uppercased command is matched by prefix in the order listed: addAnte is an
    ''' alias of addGruppoAnte, and addVetro and addBugna are aliases of addPannello. NAME=value
    ''' assignments are tried after that, and anything else throws.
    ''' </summary>
    Public Overrides Sub applicaMC(mc As MacroComando)
        If mc.hasPrimoIdentificativo Then
            Dim subItemID As String = mc.getPrimoIdentificativoToUpper
            Dim subItem As SerItem = getSubItemByID(subItemID)
            If IsNothing(subItem) Then
                Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto)
            End If
            ' The sub-item receives the command without the leading ID, so each call strips one
            ' level of a nested ID path.
            Dim MC_senzaPrimoID = New MacroComando(mc.getComandoSenzaPrimoIdentificativo)
            subItem.applicaMC(MC_senzaPrimoID)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("setLuceVuota()".ToUpper) Then
            applicaMC_setLuceVuota()
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("NonHaDivisori()".ToUpper) Then
            applicaMC_NonHaDivisori()
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addZoccolo(".ToUpper) Then
            applicaMC_addZoccolo(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addAffiancatoInterno(".ToUpper) Then
            applicaMC_addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoInterno, mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addAffiancatoEsterno(".ToUpper) Then
            applicaMC_addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoEsterno, mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addTraverso(".ToUpper) Then
            applicaMC_addTraverso(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("HaDivisoreSpeciale(".ToUpper) Then
            applicaMC_addDivisoreSpeciale(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("HaTraversi(".ToUpper) Then
            applicaMC_HaTraversi(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("HaMontanti(".ToUpper) Then
            applicaMC_HaMontanti(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.ToUpper().StartsWith("addMontante(".ToUpper()) Then
            applicaMC_addMontante(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addSubLuce(".ToUpper) Then
            applicaMC_addSubLuce(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addGruppoAnte(".ToUpper) Then
            applicaMC_addGruppoAnte(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addAnte(".ToUpper) Then
            applicaMC_addGruppoAnte(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addPannello(".ToUpper) Then
            applicaMC_addPannello(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addVetro(".ToUpper) Then
            applicaMC_addPannello(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("addBugna(".ToUpper) Then
            applicaMC_addPannello(mc.getComandoCompleto)
        ElseIf mc.getComandoCompleto_toUpper.StartsWith("setPropStandard(".ToUpper) Then
            applicaMC_setPropStandard(mc.getComandoCompleto)
        ElseIf mc.getCommandBeforeEquals_ToUpper = "ID" Then
            Me.ID = mc.getValore
        ElseIf mc.getCommandBeforeEquals_ToUpper = "NUMERO_ZOCCOLI" Then
            Me.NUMERO_ZOCCOLI = mc.getValore
        ElseIf mc.getCommandBeforeEquals_ToUpper = "PREVALENZA_ZA" Then
            Me.PREVALENZA_ZOCCOLI_AFFIANCATI = mc.getValore
        ElseIf mc.getCommandBeforeEquals_ToUpper = "RIF_ANTA_INDEX" Then
            Me.RifAntaCorrispondenteIndex = mc.getValore
        Else
            Throw New Exception("Comando non riconosciuto in 'Luce.ApplicaMC()':" & vbCrLf & mc.getComandoCompleto)
        End If
    End Sub
    ''' <summary>
    ''' ScomponiLuce first returns sub-Luci, Divisori, GruppoAnte and panel to the Telaio's pool;
    ''' the special divider, zoccoli and Affiancati are then dropped without pooling.
    ''' </summary>
    Friend Sub applicaMC_setLuceVuota()
        developer.CodiceDaCompletare()
        Me.ScomponiLuce()
        Me._pannello = Nothing
        Me._DivisoreConOpzioniSpeciali = Nothing
        Me.gruppoAnte = Nothing
        Me._listaDivisori.Clear()
        Me.listaSubLuci.Clear()
        Me.listaZoccoli.Clear()
        Me.listaAffiancati.Clear()
    End Sub
    ''' <summary>
    ''' ScomponiLuce also pools the panel and GruppoAnte, so this leaves only the special divider,
    ''' zoccoli and Affiancati.
    ''' </summary>
    Private Sub applicaMC_NonHaDivisori()
        developer.CodiceDaCompletare()
        Me.ScomponiLuce()
        Me._listaDivisori.Clear()
        Me.listaSubLuci.Clear()
    End Sub
    ''' <summary>
    ''' The ID is the text after "(" with the closing parenthesis trimmed, so "AddSubLuce(L7)" gives
    ''' L7. An ID already in listaSubLuci is ignored. Otherwise a pooled item with that ID is
    ''' reparented, or a new Luce with that ID is created. Appending keeps command order as sub-Luce
    ''' order.
    ''' </summary>
    Private Sub applicaMC_addSubLuce(comando As String)
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim subLuceID As String = comando.Substring(posizioneParentesiAperta + 1)
        subLuceID = subLuceID.Trim(")")
        For Each el In Me.listaSubLuci
            If el.ID = subLuceID Then
                'la subLuce era già presente
                Exit Sub
            End If
        Next
        ' The pool belongs to the Telaio, so a sub-Luce detached anywhere in the same Telaio can
        ' be reattached here.
        Dim subLuce As Luce = Me.getParentTelaio.getItemSeDisponibile(subLuceID)
        If Not IsNothing(subLuce) Then
            subLuce.setParent(Me)
            Me.listaSubLuci.Add(subLuce)
        Else
            subLuce = New Luce(Me, subLuceID)
            subLuce.setParent(Me)
            Me.listaSubLuci.Add(subLuce)
        End If
    End Sub
    ''' <summary>
    ''' A panel fill (panel and Divisori) is cleared before the group is set. A current group with
    ''' the requested ID is kept; a different one goes back to the Telaio's pool. The pool is then
    ''' searched for the ID, and a new GruppoAnte is created only when it is absent, so IDs survive
    ''' a rebuild.
    ''' </summary>
    Private Sub applicaMC_addGruppoAnte(comando As String)
        Dim ID_NewGruppoAnte As String
        If Not (Me.getTipoRiempimento() = TipoRiempimentoENUM.Ante Or Me.getTipoRiempimento() = TipoRiempimentoENUM.LuceConSubLuci Or Me.getTipoRiempimento() = TipoRiempimentoENUM.Vuota) Then
            Me._pannello = Nothing
            Me._listaDivisori.Clear()
        End If
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        ID_NewGruppoAnte = comando.Substring(posizioneParentesiAperta + 1)
        ID_NewGruppoAnte = ID_NewGruppoAnte.Trim(")")
        If Not IsNothing(Me.gruppoAnte) Then
            If Me.gruppoAnte.ID = ID_NewGruppoAnte Then
                Me.gruppoAnte.setParent(Me)
                Exit Sub
            Else
                ' The replaced group goes to the pool so a later command can reattach it by ID.
                Me.getParentTelaio.addItemDisponibile(Me.gruppoAnte)
                Me.gruppoAnte = Nothing
            End If
        End If
        If IsNothing(Me.gruppoAnte) Then
            'verifico se il gruppoAnte è già presente in listaRif
            Me.gruppoAnte = Me.getParentTelaio.getItemSeDisponibile(ID_NewGruppoAnte)
            If Not IsNothing(Me.gruppoAnte) Then
                Me.gruppoAnte.setParent(Me)
            End If
        End If
        If IsNothing(Me.gruppoAnte) Then
            Dim NewGruppoAnte As New GruppoAnte(Me, ID_NewGruppoAnte)
            Me.gruppoAnte = NewGruppoAnte
            Me.gruppoAnte.setParent(Me)
        End If
    End Sub
    ''' <summary>
    ''' Parameters are "ID" or "ID,tipoDisegno": "addVetro(P4,2)" selects P4 and passes 2 to
    ''' SetTipoDisegno. A non-panel fill is cleared first, and inserisciPannello picks the panel
    ''' itself.
    ''' </summary>
    Private Sub applicaMC_addPannello(comando As String)
        If Not (Me.getTipoRiempimento() = TipoRiempimentoENUM.Pannello Or Me.getTipoRiempimento() = TipoRiempimentoENUM.Vuota) Then
            Me.gruppoAnte = Nothing
            Me._listaDivisori.Clear()
            Me.listaSubLuci.Clear()
        End If
        Dim pannelloID As String
        Dim tipoDisegno As String = Nothing
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        ' Trim removes every leading and trailing ")" and Split keeps spaces, so "addPannello(P4,
        ' 2)" passes " 2" as tipoDisegno.
        Dim elencoParametri() As String = comando.Substring(posizioneParentesiAperta + 1).Trim(")").Split(",")
        pannelloID = elencoParametri(0)
        If elencoParametri.Length > 1 Then tipoDisegno = elencoParametri(1)
        Dim ID_NewVetro As String
        '-----------------------------------------------------------------------------
        inserisciPannello(pannelloID)
        '-----------------------------------------------------------------------------
        If Not String.IsNullOrEmpty(tipoDisegno) Then Me._pannello.SetTipoDisegno(tipoDisegno)
    End Sub
    ''' <summary>
    ''' Panel and GruppoAnte are dropped without pooling before the special divider is attached by
    ''' ID.
    ''' </summary>
    Private Sub applicaMC_addDivisoreSpeciale(comando As String)
        'aggiunto 07.01.2023 - verifica paternità se esisteva un divisore con opzioni speciali allocato
        Me._pannello = Nothing
        Me.gruppoAnte = Nothing
        Dim divSpecID As String
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        divSpecID = comando.Substring(posizioneParentesiAperta + 1)
        divSpecID = divSpecID.Trim(")")
        addDivisoreSpeciale_with_DivID(divSpecID)

    End Sub

    ''' <summary>
    ''' Replaces any current special divider with a new one under a fresh ID; the old one is not
    ''' pooled.
    ''' </summary>
    Public Function addNuovoDivisoreSpeciale() As DivisoreConOpzioniSpeciali
        Dim NEW_DIVISORE_SPECIALE_ID As String
        NEW_DIVISORE_SPECIALE_ID = Me.getSerramento.getNewUnusedID
        Me._DivisoreConOpzioniSpeciali = New DivisoreConOpzioniSpeciali(Me, NEW_DIVISORE_SPECIALE_ID)
        Return Me._DivisoreConOpzioniSpeciali
    End Function

    ''' <summary>
    ''' Same reuse order as the GruppoAnte: keep the current one when the ID matches, otherwise pool
    ''' it, then take the ID from the Telaio's pool, else create it. Divisori and sub-Luci are not
    ''' derived here; refresh does that.
    ''' </summary>
    Public Sub addDivisoreSpeciale_with_DivID(DivSpecID As String)
        If Not IsNothing(Me._DivisoreConOpzioniSpeciali) Then
            If Me._DivisoreConOpzioniSpeciali.ID = DivSpecID Then
                Me._DivisoreConOpzioniSpeciali.setParent(Me)
                Exit Sub
            Else
                'da qui NON è ancora risolutivo
                Me.getParentTelaio.addItemDisponibile(Me._DivisoreConOpzioniSpeciali)
                Me._DivisoreConOpzioniSpeciali = Nothing
            End If
        End If
        If IsNothing(Me._DivisoreConOpzioniSpeciali) Then
            Me._DivisoreConOpzioniSpeciali = Me.getParentTelaio.getItemSeDisponibile(DivSpecID)
            If Not IsNothing(Me._DivisoreConOpzioniSpeciali) Then
                Me._DivisoreConOpzioniSpeciali.setParent(Me)
            End If
        End If
        If IsNothing(Me._DivisoreConOpzioniSpeciali) Then
            Dim NewDivisoreSpeciale = New DivisoreConOpzioniSpeciali(Me, DivSpecID)
            Me._DivisoreConOpzioniSpeciali = NewDivisoreSpeciale
        End If


    End Sub
    ''' <summary>
    ''' Keeps the current panel when its ID matches. Otherwise it pools the current panel, takes a
    ''' pooled panel with the ID or builds a new one, and reparents a reused one.
    ''' </summary>
    Public Sub inserisciPannello(pannelloID As String)
        If Not IsNothing(Me._pannello) Then
            If Me._pannello.ID = pannelloID Then
                '---
                'ho invocato più volte il comando di aggiungere lo stesso pannello? finchè non già usato qua va bene ma se è già usato altrove .....
                '---
                GoTo exitpont
            Else
                'da qui NON è ancora risolutivo
                Me.getParentTelaio.addItemDisponibile(Me._pannello)
                Me._pannello = Nothing
            End If
        End If
        ' The pool is searched only when no panel remains, after a mismatch or when none existed.
        If IsNothing(Me._pannello) Then
            'verifico se un pannello con lo stesso codice è già presente nella lista ed in caso lo uso
            Me._pannello = Me.getParentTelaio.getItemSeDisponibile(pannelloID)
        End If
        If IsNothing(Me._pannello) Then
            Me._pannello = New Pannello(pannelloID, Me)
        Else
            Me._pannello.setParent(Me)
        End If
exitpont:
    End Sub
    ''' <summary>
    ''' Passing Nothing fails on setParent; the previous panel is dropped without pooling.
    ''' </summary>
    Public Sub setPannello(Pannello As Pannello)
        '-----------------------------------------------------------------------------
        Me._pannello = Pannello
        Me._pannello.setParent(Me)
    End Sub
    ''' <summary>
    ''' Expects "ID,peso"; a command without the second parameter throws on the index. The first
    ''' Montante creates two sub-Luci and each later one adds one, keeping n + 1: three addMontante
    ''' commands give four sub-Luci.
    ''' </summary>
    Private Sub applicaMC_addMontante(comando As String)
        If Not (Me.getTipoRiempimento() = TipoRiempimentoENUM.LuceConSubLuci Or Me.getTipoRiempimento() = TipoRiempimentoENUM.Vuota) Then
            Me.gruppoAnte = Nothing
            Me._pannello = Nothing
            Me.listaSubLuci.Clear()
        End If
        Dim divID As String
        Dim pesoDivisore As String
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim elencoParametri() As String = comando.Substring(posizioneParentesiAperta + 1).Trim(")").Split(",")
        divID = elencoParametri(0)
        pesoDivisore = elencoParametri(1)
        '
        Dim montante As New Divisore(Me)
        montante.ID = divID
        montante.setTipoDivisore(Divisore.tipoDivisoreENUM.Montante)
        'mi tengo l'informazione del peso della LUCE a SX del montante (fase di scomposizione dei traversini)
        '----------------------------------------------------------------
        Me._listaDivisori.Add(montante)
        developer.AAA_DaSistemareSubito()
        If Me._listaDivisori.Count = 1 Then
            developer.AAA_DaSistemareSubito()
            '---------------------------------------------------------------------
            Dim NewLuce As New Luce(Me, Nothing)
            Me.listaSubLuci.Add(NewLuce)
            Dim NewLuceFinal As New Luce(Me, Nothing)
            Me.listaSubLuci.Add(NewLuceFinal)
            '---------------------------------------------------------------------
        Else
            '---------------------------------------------------------------------
            Dim NewLuce As New Luce(Me, Nothing)
            ' Later sub-Luci take a second fresh ID, replacing the one the constructor already
            ' drew.
            NewLuce.ID = Me.getSerramento.getNewUnusedID()
            Me.listaSubLuci.Add(NewLuce)
            '---------------------------------------------------------------------
        End If
    End Sub

    ''' <summary>
    ''' Same parsing and clearing as addMontante; AddTraverso then builds the sub-Luci.
    ''' </summary>
    Private Sub applicaMC_addTraverso(comando As String)
        If Not (Me.getTipoRiempimento() = TipoRiempimentoENUM.LuceConSubLuci Or Me.getTipoRiempimento() = TipoRiempimentoENUM.Vuota) Then
            Me.gruppoAnte = Nothing
            Me._pannello = Nothing
            Me.listaSubLuci.Clear()
        End If
        Dim divID As String
        Dim pesoDivisore As String
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim elencoParametri() As String = comando.Substring(posizioneParentesiAperta + 1).Trim(")").Split(",")
        divID = elencoParametri(0)
        pesoDivisore = elencoParametri(1)
        '
        Dim traverso As New Divisore(Me)
        traverso.ID = divID
        traverso.setTipoDivisore(Divisore.tipoDivisoreENUM.Traverso)
        '----------------------------------------------------------------
        AddTraverso(traverso)
    End Sub
    ''' <summary>
    ''' Keeps the n + 1 rule: the first Traverso adds two sub-Luci and each further one adds one
    ''' more at the end, so three Traversi give four.
    ''' </summary>
    Friend Sub AddTraverso(div As Divisore)
        Me._listaDivisori.Add(div)
        If Me._listaDivisori.Count = 1 Then
            '---------------------------------------------------------------------
            Dim NewLuce As New Luce(Me, Nothing)
            Me.listaSubLuci.Add(NewLuce)
            Dim NewLuceFinal As New Luce(Me, Nothing)
            Me.listaSubLuci.Add(NewLuceFinal)
            '---------------------------------------------------------------------
        Else
            '---------------------------------------------------------------------
            Dim NewLuce As New Luce(Me, Nothing)
            NewLuce.ID = Me.getSerramento.getNewUnusedID()
            Me.listaSubLuci.Add(NewLuce)
            '---------------------------------------------------------------------
        End If
    End Sub
    ''' <summary>
    ''' Undoes one AddTraverso. With two or more Divisori, the last Divisore and the last sub-Luce
    ''' go, so 3 and 4 become 2 and 3. With one or none, both lists are emptied, so a lone sub-Luce
    ''' without a divider is not left behind.
    ''' </summary>
    Friend Sub RemoveTraversoInUltimaPosizione()
        If _listaDivisori.Count <= 1 Then
            Me._listaDivisori.Clear()
            listaSubLuci.Clear()
        Else
            _listaDivisori.RemoveAt(_listaDivisori.Count - 1)
            listaSubLuci.RemoveAt(listaSubLuci.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds from scratch: ScomponiLuce pools the current children, then each trimmed ID is
    ''' taken from the pool (reparented and retyped) or created as a new Traverso. The loop from 0
    ''' to Length runs Length + 1 times, so "HaTraversi(T1, T2)" gives 2 Traversi and 3 new
    ''' sub-Luci.
    ''' </summary>
    Private Sub applicaMC_HaTraversi(comando As String)
        'qui elimino tutti gli altri elementi che potevano essere presenti
        ScomponiLuce()
        Dim numZoccoli = Me.listaZoccoli.Count()
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim elencoTraversiID() As String
        elencoTraversiID = comando.Substring(posizioneParentesiAperta + 1).Trim(")").Split(",")
        'qua potrei ricevere una serie di id di VERI TRAVERSI oppure ID sparsi che individuano oggetti divisoreConOpzioniSpeciali
        developer.AAA_DaSistemareSubito()
        For Each primoItem As String In elencoTraversiID
            Dim traverso As Divisore
            ' Trimming lets IDs written with a space after the comma still match pooled items.
            primoItem = primoItem.Trim()
            traverso = Me.getParentTelaio.getItemSeDisponibile(primoItem)
            If IsNothing(traverso) Then
                traverso = New Divisore(Me)
                traverso.ID = primoItem
                traverso.setTipoDivisore(Divisore.tipoDivisoreENUM.Traverso)
            Else
                ' A pooled item is retyped as Traverso whatever it was before.
                traverso.setParent(Me)
                traverso.setTipoDivisore(Divisore.tipoDivisoreENUM.Traverso)
            End If
            Me._listaDivisori.Add(traverso)
        Next
        For i As Integer = 0 To elencoTraversiID.Length()
            Dim el As New Luce(Me, Nothing)
            Me.listaSubLuci.Add(el)
        Next
    End Sub
    ''' <summary>
    ''' Montante counterpart of applicaMC_HaTraversi, with the same pooling and n + 1 sub-Luci.
    ''' </summary>
    Private Sub applicaMC_HaMontanti(comando As String)
        '-----------------------------------------------
        'qui elimino tutti gli altri elementi che potevano essere presenti
        '-----------------------------------------------
        Me.ScomponiLuce()
        '-----------------------------------------------
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim elencoMontantiIDxPesi() As String
        elencoMontantiIDxPesi = comando.Substring(posizioneParentesiAperta + 1).Trim(")").Split(",")
        'qua potrei ricevere una serie di id di VERI MONTANTI oppure ID sparsi che individuano oggetti divisoreConOpzioniSpeciali
        developer.AAA_DaSistemareSubito()
        For Each primoItem As String In elencoMontantiIDxPesi
            Dim montante As Divisore
            primoItem = primoItem.Trim()
            montante = Me.getParentTelaio.getItemSeDisponibile(primoItem)
            If IsNothing(montante) Then
                montante = New Divisore(Me)
                montante.ID = primoItem
                montante.setTipoDivisore(Divisore.tipoDivisoreENUM.Montante)
            Else
                montante.setParent(Me)
                montante.setTipoDivisore(Divisore.tipoDivisoreENUM.Montante)
            End If
            Me._listaDivisori.Add(montante)
        Next
        For i As Integer = 0 To elencoMontantiIDxPesi.Length()
            Dim el As New Luce(Me, Nothing)
            Me.listaSubLuci.Add(el)
        Next
    End Sub
    ''' <summary>
    ''' Only the first parameter is used. A zoccolo is always an interior Affiancato at "INF" and is
    ''' appended without a duplicate check.
    ''' </summary>
    Private Sub applicaMC_addZoccolo(comando As String)
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim paramZoccoliArray() As String = comando.Substring(posizioneParentesiAperta + 1).Trim(")").Split(",")
        Dim AffID As String = paramZoccoliArray(0)
        Dim NewZoccolo As New Affiancato(Me)
        NewZoccolo.ID = AffID
        NewZoccolo.posizione = "INF"
        NewZoccolo.tipoInternoEsterno = TipoAffiancato.AffiancatoInterno
        Me.listaZoccoli.Add(NewZoccolo)
    End Sub
    ''' <summary>
    ''' Expects "ID,posizione"; both are passed to addAffiancato.
    ''' </summary>
    Private Sub applicaMC_addAffiancato(tipoAffiancato As SerramentoTYPE.TipoAffiancato, comando As String)
        'PER ORA NON GESTISCO LA RICOSTRUZIONE AUTOMATICA
        Dim posizioneParentesiAperta As Integer = comando.IndexOf("(")
        Dim strParam As String = comando.Substring(posizioneParentesiAperta + 1).Trim(")")
        Dim [paramArray]() As String = strParam.Split(",")
        Me.addAffiancato(tipoAffiancato, [paramArray](0), [paramArray](1))
    End Sub
    ''' <summary>
    ''' Upsert by ID: an existing Affiancato gets the new type and position and is returned;
    ''' otherwise a new one is appended.
    ''' </summary>
    Friend Function addAffiancato(tipoAffiancato As SerramentoTYPE.TipoAffiancato, affID As String, affPos As String) As Affiancato
        'esiste già?
        For Each oldAffiancato As Affiancato In Me.listaAffiancati
            If oldAffiancato.ID = affID Then
                oldAffiancato.tipoInternoEsterno = tipoAffiancato
                oldAffiancato.posizione = affPos
                Return oldAffiancato
            End If
        Next
        'creo un affiancato nuovo ed a posto
        Dim affiancato As New Affiancato(Me)
        affiancato.ID = affID
        affiancato.posizione = affPos
        affiancato.tipoInternoEsterno = tipoAffiancato
        Me.listaAffiancati.Add(affiancato)
        Return affiancato
    End Function
    ''' <summary>
    ''' Priority is panel, GruppoAnte, then sub-Luci. The special divider does not count, so a Luce
    ''' holding only that reports Vuota.
    ''' </summary>
    Public Function getTipoRiempimento() As TipoRiempimentoENUM
        If Not IsNothing(_pannello) Then
            Return TipoRiempimentoENUM.Pannello
        ElseIf Not IsNothing(gruppoAnte) Then
            Return TipoRiempimentoENUM.Ante
        ElseIf listaSubLuci.Count > 0 Then
            Return TipoRiempimentoENUM.LuceConSubLuci
        Else
            Return TipoRiempimentoENUM.Vuota
        End If
    End Function
    Public Function hasSubLuci() As Boolean
        If getTipoRiempimento() = TipoRiempimentoENUM.LuceConSubLuci Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the first sub-Luce whose RifAntaCorrispondenteIndex equals the Anta's index, or
    ''' Nothing.
    ''' </summary>
    Friend Function getSubLuceSpecialeInCorrispondenzaDellAnta(Anta As Anta) As Luce
        For Each subLuceSpeciale As Luce In Me.listaSubLuci
            If subLuceSpeciale.RifAntaCorrispondenteIndex = Anta.getAntaIndex Then Return subLuceSpeciale
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects first and removes afterwards, because removing from a List inside a For Each over
    ''' it throws.
    ''' </summary>
    Friend Sub PulisciRiferimentiSubLuciAggiuntive(ListaSubLuciDaMantenere As List(Of Luce))
        Dim listaDelete As New List(Of Luce)
        For Each subLuceSpeciale As Luce In Me.listaSubLuci
            If Not ListaSubLuciDaMantenere.Contains(subLuceSpeciale) Then
                listaDelete.Add(subLuceSpeciale)
            End If
        Next
        For Each subLuceDaRimuovere In listaDelete
            Me.listaSubLuci.Remove(subLuceDaRimuovere)
        Next
    End Sub
    ''' <summary>
    ''' Scans the inner border and takes the first vertex. A later vertex replaces it when its X is
    ''' not greater and its Y not smaller, so from (0,0) a vertex (0,10) replaces it and (5,10) does
    ''' not. The border needs at least one vertex, else VerticeSx stays Nothing.
    ''' </summary>
    Friend Function getEstremoSuperioreSinistro() As myPoint
        Dim VerticeSx As Bordo.Vertice = Nothing
        Dim nVer As Integer = Me.getBordoInterno.getNumeroDiVertici()
        For i As Integer = 0 To nVer - 1
            Dim vertice As Bordo.Vertice = Me.getBordoInterno.getVertice(i)
            If IsNothing(VerticeSx) Then
                VerticeSx = New Bordo.Vertice
            ElseIf VerticeSx.punto.X < vertice.punto.X OrElse VerticeSx.punto.Y > vertice.punto.Y Then
                Continue For
            End If
            VerticeSx.punto = New myPoint(vertice.punto.X, vertice.punto.Y)
        Next
        Return VerticeSx.punto
    End Function
    ''' <summary>
    ''' Relies on sub-Luce i lying below Traverso i and sub-Luce i + 1 above; Traverso index 1 gives
    ''' sub-Luci 1 and 2. Returns Nothing when the Divisore is not in this Luce.
    ''' </summary>
    Public Function getLuceSuperioreAlTraverso(divTraverso As Divisore) As Luce
        For i As Integer = 0 To _listaDivisori.Count - 1
            If _listaDivisori(i).Equals(divTraverso) Then
                Return listaSubLuci(i + 1)
            End If
        Next
        'dovrei lanciare un eccezione!
        Return Nothing
    End Function
    Public Function getLuceInferioreAlTraverso(divTraverso As Divisore) As Luce
        For i As Integer = 0 To _listaDivisori.Count - 1
            If _listaDivisori(i).Equals(divTraverso) Then
                Return listaSubLuci(i)
            End If
        Next
        'dovrei lanciare un eccezione!
        Return Nothing
    End Function
    ''' <summary>
    ''' Same index rule for Montanti: sub-Luce i on the left, sub-Luce i + 1 on the right.
    ''' </summary>
    Public Function getLuceSxAlMontante(divMontante As Divisore) As Luce
        For i As Integer = 0 To _listaDivisori.Count - 1
            If _listaDivisori(i).Equals(divMontante) Then
                Return listaSubLuci(i)
            End If
        Next
        'dovrei lanciare un eccezione!
        Return Nothing
    End Function
    Public Function getLuceDxAlMontante(divMontante As Divisore) As Luce
        For i As Integer = 0 To _listaDivisori.Count - 1
            If _listaDivisori(i).Equals(divMontante) Then
                Return listaSubLuci(i + 1)
            End If
        Next
        'dovrei lanciare un eccezione!
        Return Nothing
    End Function
    ''' <summary>
    ''' Swaps only the first match in place; the parent links of both Luci are left as they are.
    ''' </summary>
    Friend Sub replaceSubLuce(luceOLD As Luce, luceNEW As Luce)
        For i As Integer = 0 To Me.listaSubLuci.Count - 1
            If Me.listaSubLuci(i).Equals(luceOLD) Then
                Me.listaSubLuci(i) = luceNEW
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' -1 when the parent is not a Luce or does not list this one.
    ''' </summary>
    Private Function getLuceIndex_as_SubLuceOfParent() As Integer
        If Not TypeOf getParent() Is Luce Then Return -1
        Dim parentLuce As Luce = getParent()
        Return parentLuce.getLuceIndex_of_SubLuce(Me)
    End Function
    Private Function getLuceIndex_of_SubLuce(SubLuce As Luce) As Integer
        Try
            Return Me.listaSubLuci.IndexOf(SubLuce)
        Catch ex As Exception

            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Walks up through parent Luci until a Telaio is the direct parent.
    ''' </summary>
    Public Overrides Function getParentTelaio() As Telaio
        If TypeOf Me.getParent() Is Telaio Then
            Return getParent()
        Else
            Return Me.getParent.getParentTelaio()
        End If
    End Function
    ''---------------------
    Public Function isLuceDelTelaioDelSerramento() As Boolean
        'TORNA TRUE SE IL TELAIO DELLA LUCE è QUELLO DEL SERRAMENTO, AUSILIO PER IL RIORDINO DEGLI AFFIANCATI DEL TELAIO
        If TypeOf Me.getParentTelaio().getParent Is StrutturaSerramento Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Only a Luce directly under a Telaio can match.
    ''' </summary>
    Public Function isLuceBordoEsternoDelTelaio() As Boolean
        If TypeOf Me.getParent Is Telaio Then
            Dim telaio As Telaio = Me.getParent
            If Me.Equals(telaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati()) Then Return True
        End If
        Return False
    End Function
    Public Function isLuce1DelTelaio() As Boolean
        If TypeOf Me.getParent Is Telaio Then
            Dim telaio As Telaio = Me.getParent
            If Me.Equals(telaio.getLuce1()) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Claims membership only for "#ANTA", and only when the Luce is not in the Serramento's own
    ''' Telaio.
    ''' </summary>
    Public Overrides Function isAppartenenteA(parentID As String) As Boolean
        If parentID = "#ANTA" AndAlso Not Me.isLuceDelTelaioDelSerramento() Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Sgancia Tutti I SUB-ITEMS
    ''' </summary>
    Friend Sub ScomponiLuce()
        ' Each sub-Luce is pooled, then recursed into so its own children also go to the same
        ' Telaio pool. Zoccoli, Affiancati and the special divider are not touched.
        For Each sl As Luce In Me.listaSubLuci
            Me.getParentTelaio.addItemDisponibile(sl)
            If sl._listaDivisori.Count > 0 Then
                sl.ScomponiLuce()
            Else
                sl.ScomponiLuce()
            End If
        Next
        Me.listaSubLuci.Clear()
        'cancello i divisori
        For Each divisore As Divisore In Me._listaDivisori
            Me.getParentTelaio.addItemDisponibile(divisore)
        Next
        Me._listaDivisori.Clear()
        'cancello il gruppo anta
        If Not IsNothing(Me.gruppoAnte) Then
            Me.getParentTelaio.addItemDisponibile(Me.gruppoAnte)
            Me.gruppoAnte = Nothing
        End If

        'cancello il pannello
        If Not IsNothing(Me._pannello) Then
            Me.getParentTelaio.addItemDisponibile(Me._pannello)
            Me._pannello = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Matches each Affiancato's posizione string against the reference's code.
    ''' </summary>
    Public Function getListaAffiancati_ConUgualeRiferimento(tr As SerramentoTYPE.TipoRiferimento) As List(Of Affiancato)
        Dim lista As New List(Of Affiancato)
        For Each affiancato As Affiancato In Me.listaAffiancati
            If affiancato.posizione = tr.getCodice() Then lista.Add(affiancato)
        Next
        Return lista
    End Function
    ''' <summary>
    ''' Restituisce il numero di ante incontrate a partire dalla luce ricorsivamente nelle sottoluci
    ''' </summary>
    ''' <returns></returns>
    Friend Function getNumeroAnte_o_Luci() As Integer
        ' Counts recursively: a GruppoAnte contributes its numeroAnte, a Luce with sub-Luci the
        ' sum of theirs, and any other Luce 1. A Luce split into a two-sash group and an empty
        ' sub-Luce gives 3.
        If IsNothing(Me.gruppoAnte) Then
            If Me.listaSubLuci.Count > 0 Then
                Dim numAnte As Integer = 0
                For Each subLuce As Luce In Me.listaSubLuci
                    numAnte = numAnte + subLuce.getNumeroAnte_o_Luci()
                Next
                Return numAnte
            Else
                Return 1
            End If
        Else
            Return Me.gruppoAnte.numeroAnte
        End If
    End Function
    Public Function getNumeroZoccoli() As Integer
        Return NUMERO_ZOCCOLI
    End Function
    Public Function getNumeroZoccoli_RIC() As Integer
        Dim pos As Integer = NUMERO_ZOCCOLI
        ' Adds the NUMERO_ZOCCOLI of every Luce returned by the full exploration to this Luce's
        ' own.
        For Each subI As SerItem In getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf subI Is Luce Then
                pos = pos + CType(subI, Luce).NUMERO_ZOCCOLI
            End If
        Next
        Return pos
    End Function
    Public Function getNumeroDivisori_RIC() As Integer
        Dim pos As Integer = _listaDivisori.Count
        For Each subI As SerItem In getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf subI Is Luce Then
                pos = pos + CType(subI, Luce)._listaDivisori.Count
            End If
        Next
        Return pos
    End Function

    ''' <summary>
    ''' 1-based position, or 0 when the item is not a zoccolo of this Luce.
    ''' </summary>
    Public Function getProgrZoccolo(aff As Affiancato) As Integer
        For i As Integer = 0 To Me.listaZoccoli.Count - 1
            If Me.listaZoccoli(i).Equals(aff) Then Return i + 1
        Next
        Return 0
    End Function
    Public Function getAffiancato_by_ID(ID As String) As Affiancato
        For Each aff As Affiancato In Me.listaAffiancati
            If aff.ID = ID Then Return aff
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The border maps the side index to a position string. If that string starts with a digit, the
    ''' whole string is read as an index into listaAffiancati. Otherwise the first Affiancato with
    ''' that position is returned.
    ''' </summary>
    Public Function getAffiancato(latoIndex As Integer) As Affiancato
        If IsNothing(Me.getBordoEsterno) Then Return Nothing

        Dim pos As String = Me.getBordoEsterno.getPosizione_by_IndiceDelLato(latoIndex)
        If String.IsNullOrEmpty(pos) Then Return Nothing

        If Char.IsNumber(pos) Then
            Return Me.listaAffiancati(CInt(pos))
        Else
            developer.CodiceDaCompletare()
            For Each affiancato As Affiancato In Me.listaAffiancati
                If affiancato.posizione = pos Then Return affiancato
            Next
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' First interior Affiancato at that position; an empty position gives Nothing.
    ''' </summary>
    Public Function getAffiancatoInterno_by_Pos(pos As String) As Affiancato
        If String.IsNullOrEmpty(pos) Then Return Nothing
        developer.CodiceDaCompletare()
        For Each affInterno As Affiancato In Me.listaAffiancati
            If affInterno.posizione = pos AndAlso affInterno.tipoInternoEsterno = TipoAffiancato.AffiancatoInterno Then Return affInterno
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Text dump for inspection: border geometry, exterior then interior Affiancati, then Divisori,
    ''' sub-Luci (recursively) and the GruppoAnte.
    ''' </summary>
    Public Overrides Function getInfo() As String
        Dim info As String

        info = "--- Luce ---" & vbCrLf
        info = info & "Bordo nominale: " & vbCrLf & Me.getInfoGeometricheBordo()
        info = info & vbCrLf & Me.getInfoAffiancatiEsterni & vbCrLf & Me.getInfoAffiancatiInterni()
        If Me._listaDivisori.Count > 0 Then
            info = info & vbCrLf & "--- Divisori ---"
            For Each divisore As Divisore In Me._listaDivisori
                info = info & vbCrLf & divisore.getInfo()
            Next
        End If
        If Me.listaSubLuci.Count > 0 Then
            info = info & vbCrLf & "--- Sub-luci ---"
            For Each subLuce As Luce In Me.listaSubLuci
                info = info & vbCrLf & subLuce.getInfo()
            Next
        End If
        If Not IsNothing(Me.gruppoAnte) Then
            info = info & vbCrLf & "--- Gruppo Ante ---"
            info = info & vbCrLf & Me.gruppoAnte.getInfo()
        End If
        Return info
    End Function
    ''' <summary>
    ''' Groups exterior Affiancati by side index from their position and prints them rank by rank:
    ''' first the first one on each side, then the second. With two on side 0 and one on side 2, the
    ''' order is side 0 first, side 2 first, side 0 second. An unknown position throws, and a failed
    ''' PROFILATO read prints empty.
    ''' </summary>
    Private Function getInfoAffiancatiEsterni() As String
        If IsNothing(Me.getBordoEsterno) Then Return Nothing
        Dim nVer As Integer = Me.getBordoEsterno.getNumeroDiVertici()
        ' Upper bound nVer gives nVer + 1 slots, one more than the sides indexed below.
        Dim AffiancatiPerLato(nVer) As List(Of Affiancato)
        Dim maxNumeroSuLato As Integer = 0
        'recupero le liste degli affiancati per ogni lato
        For Each affiancatoEsterno As Affiancato In Me.listaAffiancati
            If affiancatoEsterno.tipoInternoEsterno = TipoAffiancato.AffiancatoEsterno Then
                Dim indiceLato As Integer = Me.getBordoEsterno.getIndiceDelLato_by_Posizione(affiancatoEsterno.posizione)
                If indiceLato < 0 Then Throw New Exception("Errore nella gestione degli Affiancati Esterni. Trovata posizione non valida: " & affiancatoEsterno.posizione)
                If IsNothing(AffiancatiPerLato(indiceLato)) Then AffiancatiPerLato(indiceLato) = New List(Of Affiancato)
                AffiancatiPerLato(indiceLato).Add(affiancatoEsterno)
                If AffiancatiPerLato(indiceLato).Count > maxNumeroSuLato Then maxNumeroSuLato = AffiancatiPerLato(indiceLato).Count
            End If
        Next
        If maxNumeroSuLato < 0 Then Return Nothing
        '
        'estraggo tutte le info
        Dim str_info As String = ""
        For j As Integer = 0 To maxNumeroSuLato - 1

            'per ogni giro verifico se esiste un affiancato sui lati; in caso esista lo porto 
            'su una linea diversa, in maniera da mantenere un preciso ordine degli elementi
            Dim info_affiancato_j As String = ""
            'per ogni lato
            Dim affiancatiSuilato As List(Of Affiancato)
            For idxLato As Integer = 0 To nVer - 1

                info_affiancato_j = ""
                affiancatiSuilato = AffiancatiPerLato(idxLato)
                If Not IsNothing(affiancatiSuilato) AndAlso affiancatiSuilato.Count > j Then
                    Dim str_Profilato As String
                    Dim objAffiancato As Affiancato = affiancatiSuilato(j)
                    '
                    Try
                        str_Profilato = objAffiancato.getDataManager.getSerValoreSTR(objAffiancato.getDMPropertyName("PROFILATO"))
                    Catch ex As Exception
                        str_Profilato = ""
                    End Try
                    info_affiancato_j = ">>> Affiancato Est. Lato " & Me.getBordoEsterno.getPosizione_by_IndiceDelLato(idxLato) & ": " & str_Profilato
                    ' Geometry is printed only when the Affiancato has exactly one drawing
                    ' element.
                    If objAffiancato.listaElementiPerIlDisegno.Count = 1 Then
                        info_affiancato_j = info_affiancato_j & vbCrLf & affiancatiSuilato(j).listaElementiPerIlDisegno(0).getInfoGeometriche & vbCrLf
                    End If
                End If
                ' A side with no Affiancato at rank j adds nothing, so no empty lines appear.
                If Not String.IsNullOrEmpty(info_affiancato_j) Then str_info = str_info & vbCrLf & info_affiancato_j
            Next
        Next
        Return str_info
    End Function
    ''' <summary>
    ''' Same layout as the exterior report, for interior Affiancati.
    ''' </summary>
    Private Function getInfoAffiancatiInterni() As String
        If IsNothing(Me.getBordoEsterno) Then Return Nothing
        Dim nVer As Integer = Me.getBordoEsterno.getNumeroDiVertici()
        Dim AffiancatiPerLato(nVer) As List(Of Affiancato)
        Dim maxNumeroSuLato As Integer = 0
        'recupero le liste degli affiancati per ogni lato
        For Each affiancatoInterno As Affiancato In Me.listaAffiancati
            If affiancatoInterno.tipoInternoEsterno = TipoAffiancato.AffiancatoInterno Then
                Dim indiceLato As Integer = Me.getBordoEsterno.getIndiceDelLato_by_Posizione(affiancatoInterno.posizione)
                If indiceLato < 0 Then Throw New Exception("Errore nella gestione degli Affiancati Interni. Trovata posizione non valida: " & affiancatoInterno.posizione)
                If IsNothing(AffiancatiPerLato(indiceLato)) Then AffiancatiPerLato(indiceLato) = New List(Of Affiancato)
                AffiancatiPerLato(indiceLato).Add(affiancatoInterno)
                If AffiancatiPerLato(indiceLato).Count > maxNumeroSuLato Then maxNumeroSuLato = AffiancatiPerLato(indiceLato).Count
            End If
        Next
        If maxNumeroSuLato < 0 Then Return Nothing
        'estraggo tutte le info
        Dim str_info As String = ""
        For j As Integer = 0 To maxNumeroSuLato - 1

            'per ogni giro verifico se esiste un affiancato sui lati; in caso esista lo porto 
            'su una linea diversa, in maniera da mantenere un preciso ordine degli elementi
            Dim info_affiancato_j As String = ""
            'per ogni lato
            Dim affiancatiSuilato As List(Of Affiancato)
            For idxLato As Integer = 0 To nVer - 1

                info_affiancato_j = ""
                affiancatiSuilato = AffiancatiPerLato(idxLato)
                If Not IsNothing(affiancatiSuilato) AndAlso affiancatiSuilato.Count > j Then
                    '
                    Dim str_Profilato As String
                    Dim objAffiancato As Affiancato = affiancatiSuilato(j)
                    Try
                        str_Profilato = objAffiancato.getDataManager.getSerValoreSTR(objAffiancato.getDMPropertyName("PROFILATO"))
                    Catch ex As Exception
                        str_Profilato = ""
                    End Try
                    '
                    info_affiancato_j = ">>> Affiancato Int. Lato " & Me.getBordoEsterno.getPosizione_by_IndiceDelLato(idxLato) & ": " & str_Profilato
                    If objAffiancato.listaElementiPerIlDisegno.Count = 1 Then
                        info_affiancato_j = info_affiancato_j & vbCrLf & affiancatiSuilato(j).listaElementiPerIlDisegno(0).getInfoGeometriche & vbCrLf
                    End If
                End If
                If Not String.IsNullOrEmpty(info_affiancato_j) Then str_info = str_info & vbCrLf & info_affiancato_j
            Next
        Next
        Return str_info
    End Function
    ''' <summary>
    ''' Searches the whole structure for a traverse whose top edge lies at this Luce's bottom edge.
    ''' It compares Y extremes with utility.isEqual and ignores arcs, returning Nothing if none
    ''' matches.
    ''' </summary>
    Public Function getTraversoINF() As SerItem
        For Each item As SerItem In Me.getSerramento.getListaSubItemsDellaStessaStruttura(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If item.isTraverso() AndAlso utility.isEqual(Me.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value, item.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax.Value) Then Return item
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns "NDP" when this Luce is empty, when any Luce in the full exploration is empty, or
    ''' when there is more than one GruppoAnte. It also returns "NDP" when a GruppoAnte coexists
    ''' with a panel of the main Telaio, or when no non-zero Rw and Rw,Ctr were found. Otherwise it
    ''' returns Rw_C_Ctr from CalcoloAbbattimentoAcustico.GetValore.
    ''' </summary>
    Public Function getAbbattimentoAcustico() As String
        Dim AbbattimentoSonoroInferiore_a_27dB As Boolean = False

        Dim maxRw As Decimal?
        Dim maxRwc As Decimal?
        '
        Dim numeroPannelliDelTelaioPrincipale As Integer = 0
        Dim AnteSeSoloUnAnta As GruppoAnte = Nothing
        Dim NumeroGruppoAnte As Integer = 0

        If Me.getTipoRiempimento = TipoRiempimentoENUM.Vuota Then
            AbbattimentoSonoroInferiore_a_27dB = True
            Return "NDP"
        Else
            'PER ORA GESTISCO SOLO LA RICERCA SPECIFICA E SEMPLICE DEL VALORE IN PRESENZA DI PIU' PANNELLI.
            For Each element As SerItem In Me.getListaSubItemsDelSerramento_SenzaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
                If TypeOf element Is Luce Then
                    If CType(element, Luce).getTipoRiempimento = TipoRiempimentoENUM.Vuota Then
                        AbbattimentoSonoroInferiore_a_27dB = True
                        Exit For
                    Else
                        Continue For
                    End If
                ElseIf TypeOf element Is GruppoAnte Then
                    NumeroGruppoAnte = NumeroGruppoAnte + 1
                    If NumeroGruppoAnte > 1 Then Exit For
                    ' Remembered for the opening type; it is used only while exactly one group has
                    ' been seen.
                    AnteSeSoloUnAnta = element
                ElseIf TypeOf element Is Pannello Then
                    Dim pan As Pannello = element
                    ' Only panels of the main Telaio count toward the mix with a GruppoAnte.
                    If pan.isComponenteDelTelaioPrincipale Then numeroPannelliDelTelaioPrincipale = numeroPannelliDelTelaioPrincipale + 1
                    Dim Rw As Decimal = pan.getIGU_Rw()
                    Dim Rwc As Decimal = pan.getIGU_Rw_Ctr()
                    ' maxRw and maxRwc end up holding the smallest values found: Rw 35 then 32
                    ' leaves 32.
                    If Not maxRw.HasValue OrElse maxRw > Rw Then maxRw = Rw
                    If Not maxRwc.HasValue OrElse maxRwc > Rwc Then maxRwc = Rwc
                End If
            Next
            If AbbattimentoSonoroInferiore_a_27dB Then
                Return "NDP"
            ElseIf NumeroGruppoAnte > 1 Then
                'Mi arrendo se ho più di un gruppo anta SENZA verificare delle regolette particolari
                Return "NDP"
            ElseIf (NumeroGruppoAnte > 0 And numeroPannelliDelTelaioPrincipale > 0) Then
                Return "NDP"
            ElseIf Not maxRw.HasValue OrElse maxRw = 0 OrElse Not maxRwc.HasValue OrElse maxRwc = 0 Then
                Return "NDP"
            Else
                Dim tipoApertura As CalcoloAbbattimentoAcustico.TipoAperturaSerramento
                ' FinestraScorrevole only when the single GruppoAnte has a sliding opening; with
                ' no group or any other group it is FinestraFissa_o_Battente.
                If IsNothing(AnteSeSoloUnAnta) Then
                    tipoApertura = CalcoloAbbattimentoAcustico.TipoAperturaSerramento.FinestraFissa_o_Battente
                Else
                    If AnteSeSoloUnAnta.hasAperturaScorrevole() Then
                        tipoApertura = CalcoloAbbattimentoAcustico.TipoAperturaSerramento.FinestraScorrevole
                    Else
                        tipoApertura = CalcoloAbbattimentoAcustico.TipoAperturaSerramento.FinestraFissa_o_Battente
                    End If
                End If
                Dim permeabilità As CalcoloAbbattimentoAcustico.ClassePermeabilitaAllAria
                ' Class "2" maps to Classe2 and "3", "4" or "5" map to Classe3_o_Superiore; other
                ' values leave the variable at its enum default.
                Select Case Me.getSerramento.ClassePermeabilitaAllAria
                    Case "2"
                        permeabilità = CalcoloAbbattimentoAcustico.ClassePermeabilitaAllAria.Classe2
                    Case "3", "4", "5"
                        permeabilità = CalcoloAbbattimentoAcustico.ClassePermeabilitaAllAria.Classe3_o_Superiore
                    Case Else
                        'PER ORA GESTIONE PARZIALE - I VALORI SCARTATI SONO QUELLI CLASSE 1 ED ALTRI CASI NON PREVISTI
                End Select
                Dim nGuarniz As Integer = Me.getSerramento.NumeroGuarnizioni
                ' Area of this Luce's outer-frame border divided by 1000 twice, so 1,500,000
                ' becomes 1.5.
                Dim peso As Decimal = Me.getBordoOfSubItem_Rif_EsternoTelaio(Me).getSuperficie() / 1000 / 1000
                Return CalcoloAbbattimentoAcustico.GetValore(tipoApertura, permeabilità, nGuarniz, maxRw, maxRwc, peso).Rw_C_Ctr 'calcolo alfa_s non incluso
            End If
        End If
    End Function

    ''' <summary>
    ''' Options are split on ";" and match when exactly "FV" or when starting with "FV=": "A;FV=2"
    ''' is true, "FVX" is false, and empty is false.
    ''' </summary>
    Friend Function hasOpzioneDisegnaFermaVetro() As Boolean
        Dim strOPZ As String = Me.OPZIONI_PER_DISEGNO
        If String.IsNullOrEmpty(strOPZ) Then Return False

        Dim strList() As String = strOPZ.Split(";")
        For Each strOption As String In strList
            If strOption = "FV" OrElse strOption.StartsWith("FV=") Then Return True
        Next
        Return False
    End Function
End Class
