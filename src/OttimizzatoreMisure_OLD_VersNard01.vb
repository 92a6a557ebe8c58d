Friend Class OttimizzatoreMisure_OLD_VersNard01
    Inherits OttimizzatoreMisure_Base

    Dim _ser As StrutturaSerramento

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Empty. Calls to the NOTE_ methods have no effect.
    ''' </summary>
    Private Shared Sub NOTE_Algoritmo_e_Documentazione()
        NOTE_VariazioneMisuraPannelloStecche()
        NOTE_OttimizzazioneSteccheAPassoVariabile()
    End Sub

    ''' <summary>
    ''' Always True, so EseguiVariazionePannelliConStecche_MetodoPassoUnico is the method that
    ''' always runs.
    ''' </summary>
    Friend Shared Function IsAttivaOpzioneOttimizzaSteccheConPassoIdentico() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Indica se durante esecuzione ottimizzazione, le quote indicative per i traversi hanno una precedenza che va oltre il valore minimo/massimo di sezione
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsAttivaOpzionePerQuoteIndicative() As Boolean
        ' Always True, so divider heights are only indicative.
        Return True
    End Function

    ''' <summary>
    ''' Same units as the measures. Example: a residual of 0.24 counts as filled, 0.25 does not.
    ''' </summary>
    Friend Shared Function GetTolleranza() As Decimal
        'Tolleranza nell'ottimizzazione delle misure
        Return 0.25
    End Function

    ''' <summary>
    ''' Only sash 1 is analyzed. Its results are written to the frame parts before the copy to the
    ''' other sashes, because ImpostaLaStessaOttimizzazione reads the values back from those parts.
    ''' </summary>
    Friend Overrides Function OttimizzaMisureDelSerramento(ser As StrutturaSerramento) As OttimizzazioneResult
        _ser = ser
        Try
            Dim NumPrimaAnta As Integer = 1
            Dim ItemsOttimizzazione = New ItemsDaOttimizzare_WithInfoAgg
            popolaListaItemsDaOttimizzare(NumPrimaAnta, ItemsOttimizzazione)

            ' The list is built in the constructor and is never Nothing. It is empty when the
            ' frame's first light has no sash group, because popolaListaItemsDaOttimizzare exits
            ' before adding anything.
            If IsNothing(ItemsOttimizzazione.itemsOggettoDiOttimizzazione) OrElse
                ItemsOttimizzazione.itemsOggettoDiOttimizzazione.Count = 0 Then
                Return OttimizzazioneResult.OttimizzazioneNonNecessaria
            End If

            ' The order matters. The working items are optimized first, then
            ' riassegnaQuoteComeDaOttimizzazione writes them into the serItems, and only after
            ' that are the serItem values copied to sashes 2..N.
            eseguiOttimizzazioneDegliItems(ItemsOttimizzazione)
            riassegnaQuoteComeDaOttimizzazione(ItemsOttimizzazione)
            ImpostaLaStessaOttimizzazionePerTutteLeAnte(ItemsOttimizzazione)

        Catch ex As Exception
            ' Any failure comes out as a plain Exception whose message is prefixed to the original
            ' message. Nothing else of the original exception is carried.
            Throw New Exception("Errore durante l'ottimizzazone delle misure: " & vbCrLf & ex.Message)
        End Try


        Return OttimizzazioneResult.OttimizzazioneEseguita

    End Function


    'Definizione tipi PRIVATI di lavoro
    ''' <summary>
    ''' Definisce la lista degli items da ottimizzare e delle luci che hanno montanti, montanti il cui take off della misura X sarà direttamente
    ''' legato al take o della misura X  dei traversi (consumo/eliminazione misura X)
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ItemsDaOttimizzare_WithInfoAgg
        Public itemsOggettoDiOttimizzazione As List(Of ItemDaOttimizzare)
        Public listaLuciConMontanti As List(Of Luce)

        Sub New()
            itemsOggettoDiOttimizzazione = New List(Of ItemDaOttimizzare)
            listaLuciConMontanti = New List(Of Luce)
        End Sub
    End Class


    ''' <summary>
    ''' Working state of one element in the bottom-to-top list. A serItem of Nothing stands for a
    ''' free-height space.
    ''' </summary>
    Private Class ItemDaOttimizzare
        Friend serItem As SerItem

        ''' <summary>
        ''' Always points to the item of the list built by popola, even for a clone of a clone, so
        ''' the write-back reaches it.
        ''' </summary>
        Friend RiferimentoItemPrincipaleClonato As ItemDaOttimizzare = Nothing

        Friend isElementoConAltezzaLibera As Boolean

        ''' <summary>
        ''' getClone copies this flag, which keeps the subtask search from revisiting an item.
        ''' </summary>
        Friend isItemAnalizzatoPerTaskDiOttimizzazione As Boolean = False 'proprietà utile alla creazione di subTaskOttimizzazione

        Friend quotaNominale_SUP As Decimal?
        Friend quotaNominale_INF As Decimal?
        Friend isQuotaNominale_SUP_Assoluta As Boolean
        Friend isQuotaNominale_INF_Assoluta As Boolean

        Friend quotaDesiderata_SUP As Decimal?
        Friend quotaDesiderata_INF As Decimal?
        Friend sormontoDaElementoPrecedente As Decimal?

        Private _MisuraNominale As Decimal?
        Friend Misura_ConsiderandoStatoAttualeDiOttimizzazione As Decimal
        Friend PassoSteccheDesiderato As Decimal?
        Friend numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione As Integer

        ''' <summary>
        ''' 0 means not read yet. A real limit of 0 is read again on every call.
        ''' </summary>
        Private _MisuraMax_bufferizzata As Decimal = 0
        Private _MisuraMin_bufferizzata As Decimal = 0

        Friend quotaFinale_INF As Decimal?
        Friend quotaFinale_SUP As Decimal?


        Friend HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione As Decimal
        Friend HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione As Decimal

        Friend Sub New()
        End Sub

        Friend Function getPannello() As Pannello
            If Not IsNothing(serItem) AndAlso TypeOf (serItem) Is Pannello Then
                Return serItem
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Copies the working state. The copy is independent, except that serItem is shared.
        ''' </summary>
        Friend Function getClone() As ItemDaOttimizzare
            Dim ret = New ItemDaOttimizzare
            With ret
                If IsNothing(RiferimentoItemPrincipaleClonato) Then
                    .RiferimentoItemPrincipaleClonato = Me
                Else
                    .RiferimentoItemPrincipaleClonato = RiferimentoItemPrincipaleClonato
                End If
                .serItem = serItem

                .isElementoConAltezzaLibera = isElementoConAltezzaLibera

                .quotaNominale_SUP = quotaNominale_SUP
                .quotaNominale_INF = quotaNominale_INF
                .isQuotaNominale_SUP_Assoluta = isQuotaNominale_SUP_Assoluta
                .isQuotaNominale_INF_Assoluta = isQuotaNominale_INF_Assoluta
                .sormontoDaElementoPrecedente = sormontoDaElementoPrecedente

                ._MisuraNominale = _MisuraNominale

                .numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione = numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione

                .Misura_ConsiderandoStatoAttualeDiOttimizzazione = Misura_ConsiderandoStatoAttualeDiOttimizzazione
                .PassoSteccheDesiderato = PassoSteccheDesiderato

                ._MisuraMax_bufferizzata = _MisuraMax_bufferizzata
                ._MisuraMin_bufferizzata = _MisuraMin_bufferizzata

                .quotaFinale_INF = quotaFinale_INF
                .quotaFinale_SUP = quotaFinale_SUP

                .isItemAnalizzatoPerTaskDiOttimizzazione = isItemAnalizzatoPerTaskDiOttimizzazione

                .HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione = HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione
                .HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione = HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione

            End With

            Return ret
        End Function

        ''' <summary>
        ''' Also resets the current measure to the nominal one, discarding any optimization applied
        ''' so far.
        ''' </summary>
        Friend Sub setMisuraNominale(ByVal Misura As Decimal)
            _MisuraNominale = Misura
            Me.Misura_ConsiderandoStatoAttualeDiOttimizzazione = Misura
        End Sub
        Friend Function getMisuraNominale() As Decimal
            Return _MisuraNominale
        End Function

        Friend Function getSezioneMax() As Decimal

            If _MisuraMax_bufferizzata = 0 Then
                ' Returns -999 for an item without a serItem, and this value is not buffered.
                If IsNothing(serItem) Then Return -999.0
                If TypeOf (serItem) Is Affiancato Then
                    With CType(serItem, Affiancato)
                        _MisuraMax_bufferizzata = .getParametro_SezioneMax
                    End With
                ElseIf TypeOf (serItem) Is Divisore Then
                    With CType(serItem, Divisore)
                        _MisuraMax_bufferizzata = .getParametro_SezioneMax
                    End With
                End If
            End If
            Return _MisuraMax_bufferizzata

        End Function
        Friend Function getSezioneMin() As Decimal

            If _MisuraMin_bufferizzata = 0 Then
                If IsNothing(serItem) Then Return -999.0
                If TypeOf (serItem) Is Affiancato Then
                    With CType(serItem, Affiancato)
                        _MisuraMin_bufferizzata = .getParametro_SezioneMin
                    End With
                ElseIf TypeOf (serItem) Is Divisore Then
                    With CType(serItem, Divisore)
                        _MisuraMin_bufferizzata = .getParametro_SezioneMin
                    End With
                End If
            End If
            Return _MisuraMin_bufferizzata

        End Function

        Friend Sub setNumeroSteccheConDatiNominali(num As Integer)
            Me.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione = num
        End Sub

        ''' <summary>
        ''' Nothing for items without a serItem or of any other type.
        ''' </summary>
        Friend Function getMisura_ConsiderandoStatoAttualeDiOttimizzazione() As Decimal?
            If IsNothing(serItem) Then
                Return Nothing
            ElseIf TypeOf (serItem) Is Divisore Then
                Return Misura_ConsiderandoStatoAttualeDiOttimizzazione
            ElseIf TypeOf (serItem) Is Affiancato Then
                Return Misura_ConsiderandoStatoAttualeDiOttimizzazione
            ElseIf TypeOf (serItem) Is Pannello Then
                ' This call has no effect; panels return their measure like the other types.
                NOTE_VariazioneMisuraPannelloStecche()
                Return Misura_ConsiderandoStatoAttualeDiOttimizzazione
            Else
                Return Nothing
            End If
        End Function


        Friend Function getSpazioRecuperabileConEspansioneStecche() As Decimal
            Dim ret As Decimal
            ret = Me.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione - getMisura_ConsiderandoStatoAttualeDiOttimizzazione()
            ' Clamped so a panel already beyond its limit reports no capacity instead of a
            ' negative one.
            If ret < 0 Then Return 0

            Return ret
        End Function

        Friend Function getSpazioRecuperabileConContrazioneStecche() As Decimal
            Dim ret As Decimal
            ret = getMisura_ConsiderandoStatoAttualeDiOttimizzazione() - Me.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione
            If ret < 0 Then Return 0

            Return ret
        End Function
    End Class


    ''' <summary>
    ''' One candidate configuration: cloned items plus the analysis computed on them.
    ''' </summary>
    Private Class TaskDiOttimizzazione
        'In questa prima versioe di ottimizzatore le ottimizzazioni consisteranno nella variazione della misura del Pannello e delle steccature

        Friend spazioDaRiempire As Decimal

        Friend esitoAnalisiOttimizzazioneMisure As EsitoAnalisiOttimizzazione

        Friend ItemsDaOttimizzare As List(Of ItemDaOttimizzare)
    End Class

    ''' <summary>
    ''' Totals for one task. SpazioDaRiempireRispettoAiValoriNominali is the sum of nominal minus
    ''' current over items with a serItem. A positive value means the parts are short and must
    ''' expand; a negative value means they must contract.
    ''' </summary>
    Private Class EsitoAnalisiOttimizzazione
        'Definende quantità rilevanti per l'analisi
        Friend SpazioDaRiempireRispettoAiValoriNominali As Decimal

        'Indica se tutti i pannelli considerati possono essere fatti rientrare in ottimizzazione (nel caso di mero aggiustaggio STECCATURA)
        Friend bTuttiIPannelliPossonoEsserePortatiAMisuraNominale As Boolean

        'Ottimizzazione che verrà effettuata nella fase "aggiustamento Nominale"
        Friend STECCHE_ScostamentoTotaleDaCorreggere As Decimal = 0.0


        'L'ottimizzatore procedura con ESPANSIONE assoluta della % di spazio contrattato a quello espandibile in modo da arrivare a dati nominali
        'per i casi in cui non si riuscirebbe a fare passare le steccate si procederà con un'operazione di rimozione di spazio 

        Friend STECCHE_spazioRecuperabileInEspansione As Decimal = 0.0
        Friend STECCHE_spazioRecuperabileInContrazione As Decimal = 0.0
        Friend listaPannelliDaOttimizzare As New List(Of ItemDaOttimizzare)

        Friend TRAVERSI_spazioRecuperabileInEspansione As Decimal = 0.0
        Friend TRAVERSI_spazioRecuperabileInContrazione As Decimal = 0.0
        Friend listaTraversiDaOttimizzare As New List(Of traversoPerOttimizzazioneSezione)


        'Metodo che determina lo spazio che verrebbe recuperato passando tra le grandezze minime e massime delle sezioni dei traversi
        Friend Function getSpazioRecuperabileEseguendoUnaEspansioneMassima() As Decimal
            Return STECCHE_spazioRecuperabileInEspansione + TRAVERSI_spazioRecuperabileInEspansione
        End Function

        'Metodo che determina lo spazio che verrebbe recuperato passando tra le grandezze minime e massime delle sezioni dei traversi
        Friend Function getSpazioRecuperabileEseguendoUnaContrazione() As Decimal
            Return STECCHE_spazioRecuperabileInContrazione + TRAVERSI_spazioRecuperabileInContrazione
        End Function

        ''' <summary>
        ''' Example: a gap of 3 with contraction capacity 2 gives 5.
        ''' </summary>
        Friend Function getSpazioMassimoCheSiPotrebbeInserire() As Decimal
            Return Me.SpazioDaRiempireRispettoAiValoriNominali + getSpazioRecuperabileEseguendoUnaContrazione()
        End Function

        ''' <summary>
        ''' Feasible when every panel can reach its nominal measure, or when the gap fits the
        ''' capacity in its direction with OttimizzatoreMisure's tolerance as margin. Example with
        ''' tolerance T: gap 10 with expansion capacity 9.8 is feasible only if T &gt; 0.2.
        ''' </summary>
        Friend Function isOttimizzazionePossibile() As Boolean
            If bTuttiIPannelliPossonoEsserePortatiAMisuraNominale Then
                Return True
            Else
                'Controllo differenze rispetto a valori nominali:
                'se differenza < 0 = espansione e verifco che lo spazio nominale da ottimizzare sia minore dello spazio recuperabile
                'se differenza > 0 = contrazione e verifico che lo spazio da ottimizzare assoluto sia minore della contrazione massima

                If SpazioDaRiempireRispettoAiValoriNominali > 0 AndAlso SpazioDaRiempireRispettoAiValoriNominali >= (getSpazioRecuperabileEseguendoUnaEspansioneMassima() + OttimizzatoreMisure.GetTolleranza) Then
                    Return False
                ElseIf SpazioDaRiempireRispettoAiValoriNominali <= 0 AndAlso Math.Abs(SpazioDaRiempireRispettoAiValoriNominali) >= (getSpazioRecuperabileEseguendoUnaContrazione() + OttimizzatoreMisure.GetTolleranza) Then
                    Return False
                End If

            End If

            Return True
        End Function


    End Class
    Private Class EsitoRipartizioneSpazi
        Friend variazioneApplicata As Decimal
    End Class

    ''' <summary>
    ''' Section capacity of one rail or divider. Expansion is max minus current, contraction is
    ''' current minus min.
    ''' </summary>
    Private Class traversoPerOttimizzazioneSezione
        Friend oItem As ItemDaOttimizzare
        Friend sezione_attuale As Decimal
        Friend Function isRichiestaOttimizzazioneSezione() As Boolean
            Dim ret As Boolean

            If IsNothing(oItem.serItem) Then
                Return False
            ElseIf TypeOf (oItem.serItem) Is Affiancato Then
                ret = CType(oItem.serItem, Affiancato).isRichiestaOttimizzazioneSezione()
            ElseIf TypeOf (oItem.serItem) Is Divisore Then
                ret = CType(oItem.serItem, Divisore).isRichiestaOttimizzazioneSezione()
            End If

            Return ret
        End Function

        Friend Function getSpazioRecuperabileInEspansione() As Decimal
            Return oItem.getSezioneMax - sezione_attuale
        End Function

        Friend Function getSpazioRecuperabileInContrazione() As Decimal
            Return sezione_attuale - oItem.getSezioneMin
        End Function

    End Class


    Private Enum esitoPassoDiOttimizzazione
        OttimizzazioneRiuscita
        OttimizzazioneParziale
        OttimizzazioneImpossibile
    End Enum

#Region "Creazione lista oggetto di ottimizzazione"


    Private Sub popolaListaItemsDaOttimizzare(numAnta As Integer, itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        Dim gruppoAnta As GruppoAnte = _ser.getTelaio().getLuce1().getGruppoAnte()
        If IsNothing(gruppoAnta) Then Exit Sub

        Dim antaCorr As Anta = gruppoAnta.getAnta(numAnta)

        popolaListaItemsDaOttimizzare_x_Anta(antaCorr, itemsWithInfo)

    End Sub

    ''' <summary>
    ''' The list is built bottom to top: lower frame rail, then content, then upper rail. With no
    ''' frame neither rail is listed.
    ''' </summary>
    Private Sub popolaListaItemsDaOttimizzare_x_Anta(antaCorr As Anta, itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        'Creazioen listaOttimizzazione Anta
        With antaCorr.getTelaio()
            If .tipoTelaio <> SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                'Inserisco telaio
                Dim oITem = New ItemDaOttimizzare()
                oITem.serItem = .getAffiancato_by_Pos("INF")

                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)
            End If

            'Inserimento muri dell'anta con ricerca dei sottomurivi
            popolaListaMisureDaOttimizzare_x_Luce(.getLuce1(), itemsWithInfo)

            If .tipoTelaio <> SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                Dim oITem = New ItemDaOttimizzare()
                oITem.serItem = .getAffiancato_by_Pos("SUP")

                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Bottom rails come first to keep the list ordered bottom to top.
    ''' </summary>
    Private Sub popolaListaMisureDaOttimizzare_x_Luce(luceCorr As Luce, itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        'Prima Luce telaio 
        If luceCorr.getNumeroZoccoli() > 0 Then
            For Each aff In luceCorr.listaZoccoli
                Dim oITem = New ItemDaOttimizzare()
                oITem.serItem = aff
                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)
            Next
        End If


        ' Glass adds an item without a serItem, a free-height space.
        If luceCorr.getTipoRiempimento = Luce.TipoRiempimentoENUM.Vuota Then
            'inserisco spazio vetro
            Dim oITem = New ItemDaOttimizzare()
            itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)

        ElseIf luceCorr.getTipoRiempimento = Luce.TipoRiempimentoENUM.Pannello Then
            'Pannello
            Dim oITem = New ItemDaOttimizzare
            oITem.serItem = luceCorr.getPannello
            itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)

        ElseIf luceCorr.getTipoRiempimento = Luce.TipoRiempimentoENUM.Ante Then
            'ante
            Dim GA As GruppoAnte = luceCorr.getGruppoAnte
            ' A light meant for sashes but with no group becomes a free-height space.
            If IsNothing(GA) Then
                Dim oITem = New ItemDaOttimizzare
                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)
            Else
                'Gestisco prima anta di convenzione standardizzata
                Dim antaCorr As Anta = GA.getAnta(1)
                popolaListaItemsDaOttimizzare_x_Anta(antaCorr, itemsWithInfo)
            End If


        ElseIf luceCorr.getTipoRiempimento = Luce.TipoRiempimentoENUM.LuceConSubLuci Then
            'Luce con sottoLuci

            popolaListaMisureDaOttimizzare_x_LuceConSubLuci(luceCorr, itemsWithInfo)

        End If

    End Sub

    ''' <summary>
    ''' Only the first divider's type decides how the whole light is split.
    ''' </summary>
    Private Sub popolaListaMisureDaOttimizzare_x_LuceConSubLuci(luceCorr As Luce, itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)
        'Al momento gestio solo sottoLuci disposte per righe successive verticali

        If luceCorr.listaDivisori.Count = 0 Then 'Non è stato definito un divisore
            ' With no divider only the first sub-light is listed.
            popolaListaMisureDaOttimizzare_x_Luce(luceCorr.listaSubLuci(0), itemsWithInfo)
            Exit Sub
        End If


        Dim currentDiv As Divisore = luceCorr.listaDivisori(0)

        'verifico se si tratta di divisore di tipo "traversante" o con subluce SX e DX affiancate
        If currentDiv.getTipoDivisore() = Divisore.tipoDivisoreENUM.Montante Then
            ' Only the left light is listed. The parent is recorded so
            ' riassegnaQuoteComeDaOttimizzazione can copy the result to the other sub-lights.
            popolaListaMisureDaOttimizzare_x_Luce(currentDiv.getLuceSx, itemsWithInfo)
            itemsWithInfo.listaLuciConMontanti.Add(luceCorr)

        ElseIf currentDiv.getTipoDivisore = Divisore.tipoDivisoreENUM.Traverso Then
            'Gestisco righe affiancate da traversi
            Dim listaItemsTraverso As List(Of ItemDaOttimizzare) = New List(Of ItemDaOttimizzare)

            ' Inside the loop only lower lights and dividers are added. The upper light of the
            ' last divider is added after the loop.
            For i As Integer = 0 To luceCorr.listaDivisori.Count - 1
                currentDiv = luceCorr.listaDivisori(i)

                'Inserisco listaOttimizzazione luceInf 
                popolaListaMisureDaOttimizzare_x_Luce(currentDiv.getLuceInferiore, itemsWithInfo)

                'Inserisco traverso
                Dim oITem = New ItemDaOttimizzare()
                oITem.serItem = currentDiv
                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(oITem)

            Next

            'Inserisco ultima luce del divisore
            popolaListaMisureDaOttimizzare_x_Luce(currentDiv.getLuceSuperiore, itemsWithInfo)

        End If  'If CurrentDiv.getTipoDivisore() = Divisore.tipoDivisoreENUM.TraversoInVerticale Then

    End Sub
#End Region

#Region "Ottimizzazione delle misure"

    ''' <summary>
    ''' Splits the bottom-to-top list into blocks bounded by absolute heights and optimizes each
    ''' block on its own. A change inside one block never moves a height fixed as absolute.
    ''' </summary>
    Private Function eseguiOttimizzazioneDegliItems(itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg) As OttimizzazioneResult
        'Definisco valora Init di analisi lista di traversi
        definisciQuoteInizialiNominali(itemsWithInfo.itemsOggettoDiOttimizzazione)


        'Individuo un blocco di items da ottimizzare 
        'Eseguo ottimizzazione dei blocchi restanti

        Dim listaAttivaItems As List(Of ItemDaOttimizzare) = New List(Of ItemDaOttimizzare)

        For i As Integer = 0 To itemsWithInfo.itemsOggettoDiOttimizzazione.Count - 1
            Dim oitem As ItemDaOttimizzare = itemsWithInfo.itemsOggettoDiOttimizzazione(i)

            ' An absolute lower height closes the open block, and the item below receives an
            ' absolute upper height. If that item has none, it is set to this item's lower height
            ' plus this item's overlap; example: 800 and 2 give 802. This item then opens the next
            ' block. The first item only opens a block, because the list is still empty.
            If oitem.isQuotaNominale_INF_Assoluta AndAlso listaAttivaItems.Count > 0 Then
                'Se trovo elemento con quota inferiore assoluto, il precedente elemento DEVE avere una quota superiore assoluta
                listaAttivaItems(listaAttivaItems.Count - 1).isQuotaNominale_SUP_Assoluta = True

                'definisco quota superiore iniziale elemento precedente
                If Not listaAttivaItems(listaAttivaItems.Count - 1).quotaNominale_SUP.HasValue Then
                    listaAttivaItems(listaAttivaItems.Count - 1).quotaNominale_SUP = oitem.quotaNominale_INF + oitem.sormontoDaElementoPrecedente
                End If

                ottimizzaItemsSubList(listaAttivaItems)
                listaAttivaItems.Clear()
                listaAttivaItems.Add(oitem)

            Else
                listaAttivaItems.Add(oitem)

            End If

            'Se trovo un elemento con quota SUP assoluto i succcessivi elementi devono avere quota INF assoluto
            If oitem.isQuotaNominale_SUP_Assoluta Then
                ' The last item has no successor to flag. A trailing block is optimized only when
                ' something closes it, and definisciQuoteInizialiNominali gives the last item an
                ' absolute upper height only when it has a serItem.
                If i < itemsWithInfo.itemsOggettoDiOttimizzazione.Count - 1 Then
                    itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).isQuotaNominale_INF_Assoluta = True

                    'definisco quota inferiore iniziale elemento successivo
                    If Not itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).quotaNominale_INF.HasValue Then
                        itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).quotaNominale_INF = oitem.quotaNominale_SUP - itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).sormontoDaElementoPrecedente
                    End If

                End If

                ottimizzaItemsSubList(listaAttivaItems)
                listaAttivaItems.Clear()
            End If

        Next

    End Function

    ''' <summary>
    ''' Sets nominal heights and measures walking bottom to top. sormontoDaElementoPrecedente
    ''' depends on that order.
    ''' </summary>
    Private Sub definisciQuoteInizialiNominali(items As List(Of ItemDaOttimizzare))
        Dim QuotainfladdYprec As Decimal? = 0

        For i As Integer = 0 To items.Count - 1
            Dim oITem As ItemDaOttimizzare = items(i)
            ' An item with no serItem is glass or a light without a sash group. It is free in
            ' height, and the next item gets overlap 0 because QuotainfladdYprec is cleared.
            If IsNothing(oITem.serItem) Then 'Richiesta rimpiazzo
                oITem.isElementoConAltezzaLibera = True
                QuotainfladdYprec = Nothing
                Continue For 'Prox

            Else 'Elemento luce o traverso
                ' The first item's lower height comes from its outer edge, rounded to 2 decimals.
                ' It is also written as the final height, so the bottom end never moves.
                If i = 0 Then
                    'Prima luce
                    oITem.quotaNominale_INF = Me.getValoreArrotondato(oITem.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin)
                    oITem.isQuotaNominale_INF_Assoluta = True
                    oITem.quotaFinale_INF = oITem.quotaNominale_INF
                End If
                ' The last item's upper height is fixed the same way, so the top end never moves.
                If i = items.Count - 1 Then
                    'Ultima luce
                    oITem.quotaNominale_SUP = Me.getValoreArrotondato(oITem.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX)
                    oITem.isQuotaNominale_SUP_Assoluta = True
                    oITem.quotaFinale_SUP = oITem.quotaNominale_SUP
                End If

                ' Overlap is the previous top (2 decimals) minus this bottom (4 decimals).
                ' Example: previous top 120.00 and this bottom 118.5 give 1.5; a positive value
                ' means the two parts overlap.
                If QuotainfladdYprec.HasValue Then
                    oITem.sormontoDaElementoPrecedente = QuotainfladdYprec - Me.getValoreArrotondato(oITem.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin, 4)
                Else
                    oITem.sormontoDaElementoPrecedente = 0.0
                End If

                'definizione misure nominali (Nominali)
                If TypeOf (oITem.serItem) Is Divisore Then
                    With CType(oITem.serItem, Divisore)
                        'Definizione Sezione sottostante
                        If .isRichiestaOttimizzazioneSezione Then
                            oITem.setMisuraNominale(.getParametro_SezioneNominale())
                        Else
                            oITem.setMisuraNominale(.getSezione())
                        End If

                        oITem.quotaNominale_INF = .getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                        oITem.quotaNominale_SUP = .getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX

                        'Quota INF o SUP assoluta
                        If .hasQuotaAssoluta Then
                            If .getTipoQuota() = SerramentoTYPE.TipoQuota.Inferiore Then
                                If OttimizzatoreMisure_OLD_VersNard01.IsAttivaOpzionePerQuoteIndicative Then
                                    'Traverso ha quota inferiore INDICATIVA
                                    oITem.quotaDesiderata_INF = oITem.quotaNominale_INF
                                Else
                                    oITem.isQuotaNominale_INF_Assoluta = True
                                    oITem.quotaFinale_INF = oITem.quotaNominale_INF  'La quota finale inferiorerimarrà invariata per tale bordo
                                End If

                            End If
                            If .getTipoQuota() = SerramentoTYPE.TipoQuota.Superiore Then
                                If OttimizzatoreMisure_OLD_VersNard01.IsAttivaOpzionePerQuoteIndicative Then
                                    'Traverso ha quota superiore INDICATIVA
                                    oITem.quotaDesiderata_SUP = oITem.quotaNominale_SUP
                                Else
                                    oITem.isQuotaNominale_SUP_Assoluta = True
                                    oITem.quotaFinale_SUP = oITem.quotaNominale_SUP  'La quota finale superiore rimarrà invariata per tale bordo
                                End If
                            End If
                        End If
                    End With
                End If

                'definizione misure nominali (Nominali)
                If TypeOf (oITem.serItem) Is Pannello Then
                    With CType(oITem.serItem, Pannello)
                        'Pannello

                        oITem.setMisuraNominale(getValoreArrotondato(.getHBordo_su_LatoBasso()))

                        ' A panel without discrete measures is treated like glass: free in height
                        ' and left out of optimization.
                        If Not .isPannelloConMisureDiscretizzate Then
                            'è è presente un pannello senza stecche allora viene definito come elemento di riempimento NON Vincolato come misura
                            oITem.isElementoConAltezzaLibera = True
                            .statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                        ' With slat-count optimization the count comes from the nominal pitch;
                        ' otherwise the existing count is kept.
                        ElseIf .isRichiestaOttimizzazioneStecche() Then
                            'se ottimizzazione dello spazio tramite ottimizzazione delle stecche... inserisco numero di stecche designato
                            'se ottimizazione è trtamite variazione misura occorre soltanto che sia presente una correlazione per l'aumento/decremento della misura da assegnare alle stecche
                            oITem.setNumeroSteccheConDatiNominali(.getNumeroSteccheConPassoNominale)
                            .statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.daOttimizzare
                        Else
                            oITem.setNumeroSteccheConDatiNominali(.getStecche_Numero)
                            .statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.daOttimizzare
                        End If

                    End With
                End If


                'definizione misure nominali (Nominali)
                If TypeOf (oITem.serItem) Is Affiancato Then
                    With CType(oITem.serItem, Affiancato)
                        'Definizione Sezione sottostante
                        If .isRichiestaOttimizzazioneSezione Then
                            oITem.setMisuraNominale(.getParametro_SezioneNominale)
                        Else
                            oITem.setMisuraNominale(.getSezione)
                        End If
                        oITem.quotaNominale_INF = Me.getValoreArrotondato(.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin)
                        oITem.quotaNominale_SUP = Me.getValoreArrotondato(.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX)

                    End With
                End If

                ' The top edge is rounded to 2 decimals and becomes the reference for the next
                ' item's overlap.
                QuotainfladdYprec = Me.getValoreArrotondato(oITem.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX)
            End If


        Next
    End Sub

    ''' <summary>
    ''' Works on clones, so analysis and discarded variants never touch the block's items. Only the
    ''' chosen task is written back, and then the free-height item absorbs whatever is left.
    ''' </summary>
    Private Function ottimizzaItemsSubList(items As List(Of ItemDaOttimizzare)) As OttimizzazioneResult
        'Funzione in grado di ottemperare all'ottimizzazione o di definire la impossibilità a crearla
        Dim ret As OttimizzazioneResult
        Dim bErroreSeRicercaMultiTask As Boolean

        'Definisco lista di lavoro da cui estrarre se possibile più TaskOttimizzazioni
        Dim TaskDaOttimizzare As New TaskDiOttimizzazione
        TaskDaOttimizzare.ItemsDaOttimizzare = Me.getListaClone_x_ItemsDaOttimizzare(items)

        'Definisco i dati dell'attuale task
        eseguiAnalisi_TaskOttimizzazioneMisure(TaskDaOttimizzare)

        'Verifico se può essere eseguito uno STEP di aggiustamento (o Allargamento o Stringimento)
        If Math.Abs(TaskDaOttimizzare.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali) < OttimizzatoreMisure_OLD_VersNard01.GetTolleranza Then
            ImpostaItemsOriginali_ConDatiElaboratiNelTask(TaskDaOttimizzare)
            'Ridefinisco le nuove quote muovendo lo scostamento sull'elemento libero in altadda
            ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
            Return OttimizzazioneResult.OttimizzazioneEseguita
        End If
        ' A negative gap here means the nominal-pitch heights already exceed the nominal sizes,
        ' and the block raises instead of contracting. The contraction path is reached only
        ' through subtasks, whose added slats can push the gap below zero.
        If TaskDaOttimizzare.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali < 0 Then
            Throw New Exception("Errore durante l'ottimizzazione: è necessario verificare il primo riepmimento con dati nominali")
        End If
        If TaskDaOttimizzare.esitoAnalisiOttimizzazioneMisure.STECCHE_ScostamentoTotaleDaCorreggere < 0 Then
            Throw New Exception("Errore durante l'ottimizzazione: è necessario verificare il primo riepmimento con dati nominali")
        End If

        'Se presenza di task di STECCATURA o STECCHATURA procedo con STEP - ELIMINAZIONE SCOSTAMENTI SULLE STECCATURE
        'STECCATURE da misura MINIMA a misura MASSIMA assoluti
        '
        'Verifico se si riesce a portare pannello a misura nominale
        If TaskDaOttimizzare.esitoAnalisiOttimizzazioneMisure.bTuttiIPannelliPossonoEsserePortatiAMisuraNominale Then
            'Eseguo task di STECCATURA 
            esegui_Ottimizzazione_EspansionePassoSteccheConPassoVariabile(TaskDaOttimizzare.esitoAnalisiOttimizzazioneMisure)
            'Verifico se si è raggiunta una condizione di riempimento
            ImpostaItemsOriginali_ConDatiElaboratiNelTask(TaskDaOttimizzare)
            'Ridefinisco le nuove quote muovendo lo scostamento sull'elemento libero in altadda
            ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)

            Return OttimizzazioneResult.OttimizzazioneEseguita
        End If


        '-----------------------------------------------------------------------------
        'Occorre procedere con ricerca e calcolo dei Task di ottimizzazione
        Dim listaTaskDiOttimizzazione As New List(Of TaskDiOttimizzazione)

        ' The root task is used as is when feasible. Otherwise only the first feasible subtask is
        ' searched for.
        If TaskDaOttimizzare.esitoAnalisiOttimizzazioneMisure.isOttimizzazionePossibile Then
            listaTaskDiOttimizzazione.Add(TaskDaOttimizzare)
        Else
            PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(TaskDaOttimizzare, listaTaskDiOttimizzazione, True)
        End If

        'Ricerca del primo task trovato su cui eseguire l'ottimizzazione

        Dim TaskDaUtilizzare As TaskDiOttimizzazione = Nothing
        For Each tsk As TaskDiOttimizzazione In listaTaskDiOttimizzazione
            If tsk.esitoAnalisiOttimizzazioneMisure.isOttimizzazionePossibile Then
                TaskDaUtilizzare = tsk
                Exit For
            End If
        Next

        ' With no feasible task, the root task is still applied as far as it goes. The block then
        ' reports OttimizzazioneNONRiuscita whatever the single task returned.
        If IsNothing(TaskDaUtilizzare) Then
            'assegno task da cui sono stati eseguiti passaggi di riduzione
            TaskDaUtilizzare = TaskDaOttimizzare
            bErroreSeRicercaMultiTask = True
        End If

        ret = EseguiOttimizzazioneDelSingloTask(TaskDaUtilizzare)
        ImpostaItemsOriginali_ConDatiElaboratiNelTask(TaskDaUtilizzare)

        If bErroreSeRicercaMultiTask Then
            Return OttimizzazioneResult.OttimizzazioneNONRiuscita
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Copies slat count, measure, pitch and final heights back to the items the clones came from.
    ''' Capacities and flags stay on the clones.
    ''' </summary>
    Private Sub ImpostaItemsOriginali_ConDatiElaboratiNelTask(TaskDaOttimizzare As TaskDiOttimizzazione)
        'Ottengo dati di ottimizzazione dai clone del task

        For Each item As ItemDaOttimizzare In TaskDaOttimizzare.ItemsDaOttimizzare
            Dim oitemClonato As ItemDaOttimizzare = item.RiferimentoItemPrincipaleClonato 'ottieni item Originale

            oitemClonato.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione = item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione
            oitemClonato.Misura_ConsiderandoStatoAttualeDiOttimizzazione = item.Misura_ConsiderandoStatoAttualeDiOttimizzazione
            oitemClonato.PassoSteccheDesiderato = item.PassoSteccheDesiderato

            oitemClonato.quotaFinale_INF = item.quotaFinale_INF
            oitemClonato.quotaFinale_SUP = item.quotaFinale_SUP

        Next

    End Sub

    ''' <summary>
    ''' Depth-first search for slat counts that make the block feasible. It takes the first
    ''' unanalyzed panel with discrete measures and first explores the remaining panels with this
    ''' one unchanged. Then it adds one slat at a time to this panel on fresh clones and analyzes
    ''' each variant. Tasks are appended in the order found; with bOptTrovaSoloIlPrimoTask the
    ''' search stops at the first feasible one.
    ''' </summary>
    Private Sub PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(UltimoTaskAnalizzato As TaskDiOttimizzazione, ListaTasksDiOttimizzazione As List(Of TaskDiOttimizzazione), Optional bOptTrovaSoloIlPrimoTask As Boolean = False)

        ' Nothing can be gained when the gap plus the total contraction capacity is zero or less.
        If UltimoTaskAnalizzato.esitoAnalisiOttimizzazioneMisure.getSpazioMassimoCheSiPotrebbeInserire() <= 0 Then Exit Sub
        'Ricostruisco ottimizzazioni per riduzione di SPAZIO

        Dim itemDaTogliere As ItemDaOttimizzare = Nothing
        'Ricerco un item di tipo PANNELLO
        For Each iteM As ItemDaOttimizzare In UltimoTaskAnalizzato.ItemsDaOttimizzare
            If Not iteM.isItemAnalizzatoPerTaskDiOttimizzazione Then
                If TypeOf (iteM.serItem) Is Pannello Then
                    If CType(iteM.serItem, Pannello).isPannelloConMisureDiscretizzate Then
                        'Ho individuato un elemento su cui si può fare una riduzione
                        itemDaTogliere = iteM
                        Exit For
                    Else
                        ' Panels without discrete measures and non-panel items are marked on the
                        ' first visit, so deeper levels skip them.
                        iteM.isItemAnalizzatoPerTaskDiOttimizzazione = True
                    End If
                Else
                    iteM.isItemAnalizzatoPerTaskDiOttimizzazione = True
                End If
            End If
        Next

        'Analisi di riduzioni da effettuare sul pannello ancora con configurazione ATTUALE  - MISURE OTTIMIZZATE con OTTIMIZZAZIONE ATTUALE
        If Not IsNothing(itemDaTogliere) Then

            '-----------------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------------
            'Definisco un task con l'elemento da togliere ad accorciare
            itemDaTogliere.isItemAnalizzatoPerTaskDiOttimizzazione = True
            PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(UltimoTaskAnalizzato, ListaTasksDiOttimizzazione, bOptTrovaSoloIlPrimoTask)
            '-----------------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------------


            If bOptTrovaSoloIlPrimoTask AndAlso ListaTasksDiOttimizzazione.Count > 0 Then
                Exit Sub
            End If


            ' Each pass clones the previous pass's list, so slat additions accumulate: the nth
            ' pass holds n extra slats on this panel.
            Dim listaItemsPerSubTaskOttimizzazione As List(Of ItemDaOttimizzare) = UltimoTaskAnalizzato.ItemsDaOttimizzare

            'Per ogni step di riduzione verifico la possibilità di ottimizzazione a creazione ricorsiva di subTask con preferenza per la apertura o chiusura del bordo 
            Dim subTaskOttimizzazione As TaskDiOttimizzazione
            Do

                listaItemsPerSubTaskOttimizzazione = getListaClone_x_ItemsDaOttimizzare(listaItemsPerSubTaskOttimizzazione)

                'Modifico lo stato dle pannello da riadattare e ricostruisco lo stato di ottimizzazione e setto ad analizzato solo il pannello
                '
                'analizo il caso di riduzione dell'elemento corrente toccato
                For Each iteM As ItemDaOttimizzare In listaItemsPerSubTaskOttimizzazione
                    ' Clones are different objects, so the panel is matched through getID of its
                    ' serItem.
                    If Not IsNothing(iteM.serItem) AndAlso iteM.serItem.getID() = itemDaTogliere.serItem.getID Then
                        iteM.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione += 1
                        Exit For
                    End If
                Next

                subTaskOttimizzazione = New TaskDiOttimizzazione
                subTaskOttimizzazione.ItemsDaOttimizzare = listaItemsPerSubTaskOttimizzazione
                eseguiAnalisi_TaskOttimizzazioneMisure(subTaskOttimizzazione)

                If subTaskOttimizzazione.esitoAnalisiOttimizzazioneMisure.isOttimizzazionePossibile Then
                    'Controllo se tale subTask è effettivamente una possibile soluzione
                    ListaTasksDiOttimizzazione.Add(subTaskOttimizzazione)
                    If bOptTrovaSoloIlPrimoTask Then
                        'Trovato un task valido esco e chiedo una riconsiderazione dell'analisi
                        Exit Do
                    End If
                End If

                'ricerca di un ulteriore step di ottimizzazione
                PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(subTaskOttimizzazione, ListaTasksDiOttimizzazione, bOptTrovaSoloIlPrimoTask)
                If bOptTrovaSoloIlPrimoTask AndAlso ListaTasksDiOttimizzazione.Count > 0 Then
                    'Trovato un task valido esco e chiedo una riconsiderazione dell'analisi
                    Exit Do
                End If

            Loop While subTaskOttimizzazione.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali > 0 AndAlso
                        subTaskOttimizzazione.esitoAnalisiOttimizzazioneMisure.getSpazioMassimoCheSiPotrebbeInserire() > 0


        Else
            'STOP - Analisi di ricerca SubTask mooptimali concluso con esito negativo
        End If

    End Sub


    Private Function getListaClone_x_ItemsDaOttimizzare(items As List(Of ItemDaOttimizzare)) As List(Of ItemDaOttimizzare)
        Dim ret As List(Of ItemDaOttimizzare) = New List(Of ItemDaOttimizzare)
        For Each item As ItemDaOttimizzare In items
            Dim currItem As ItemDaOttimizzare = item.getClone()
            ret.Add(currItem)
        Next
        Return ret

    End Function

    ''' <summary>
    ''' Order of steps: panels to nominal, slat pitch toward the gap, rails for whatever exceeds
    ''' tolerance, then final heights. Rails only ever take the remainder left by the slats.
    ''' </summary>
    Private Function EseguiOttimizzazioneDelSingloTask(taskCorrente As TaskDiOttimizzazione) As OttimizzazioneResult
        'Funzione che calcola l'esito dell'ottimizzazione


        Dim esitoAnalisiOttimizzazioneStecche As EsitoAnalisiOttimizzazione = taskCorrente.esitoAnalisiOttimizzazioneMisure

        'Verifico se si riesce a portare pannello a misura nominale
        If esitoAnalisiOttimizzazioneStecche.bTuttiIPannelliPossonoEsserePortatiAMisuraNominale Then
            'Eseguo task di STECCATURA 
            Dim esitoPannelli As esitoPassoDiOttimizzazione = esegui_Ottimizzazione_PortaPannelliAMisuraNominale(taskCorrente.esitoAnalisiOttimizzazioneMisure)
            If esitoPannelli <> esitoPassoDiOttimizzazione.OttimizzazioneRiuscita Then
                Throw New Exception("Errore dovuto a BUG imprevisto: impossibile portare i pannelli alla misura nominale")
            End If
        End If

        ' A positive gap expands. Zero or negative goes through contraction using the absolute
        ' value.
        If esitoAnalisiOttimizzazioneStecche.SpazioDaRiempireRispettoAiValoriNominali > 0 Then
            'Occorre espandere gli spazi riempiti dai pannelli
            esegui_Ottimizzazione_EspansionePassoSteccheConPassoVariabile(taskCorrente.esitoAnalisiOttimizzazioneMisure)
        Else
            'Occorre ridurre gli spazi riempiti dai pannelli
            esegui_Ottimizzazione_ContrazionePassoSteccheConPassoVariabile(taskCorrente.esitoAnalisiOttimizzazioneMisure)
        End If


        'Verifico quanto spazio rimane da riempire
        Dim SpazioDaRiempireAncora As Decimal = getMisuraSpazioAncoraDaRiempire(taskCorrente.ItemsDaOttimizzare)

        ' A remainder within tolerance leaves the rails untouched.
        If Math.Abs(SpazioDaRiempireAncora) >= OttimizzatoreMisure_OLD_VersNard01.GetTolleranza Then
            'Verifichiamo quanto spazio aumentare negli altri elementi (traversi)
            If SpazioDaRiempireAncora > 0 Then
                esegui_Ottimizzazione_AumentaSezioneTraversi(taskCorrente, SpazioDaRiempireAncora)
            Else
                esegui_Ottimizzazione_DiminuisciSezioneTraversi(taskCorrente, Math.Abs(SpazioDaRiempireAncora))
            End If

            'Ricalcolo lo spazio vuoto dopo ottimizzazione
            SpazioDaRiempireAncora = getMisuraSpazioAncoraDaRiempire(taskCorrente.ItemsDaOttimizzare)

        End If

        'Ridefinisco le nuove quote muovendo lo scostamento sull'elemento libero in altadda
        ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(taskCorrente.ItemsDaOttimizzare)


        'Verifico se si è raggiunta una condizione di riempimento
        If Math.Abs(SpazioDaRiempireAncora) < OttimizzatoreMisure_OLD_VersNard01.GetTolleranza Then
            Return OttimizzazioneResult.OttimizzazioneEseguita
        End If

        'non è stato possibiole riempire tutto lo spazio; non è un problema per le ANTE libere
        Return OttimizzazioneResult.OttimizzazioneNONRiuscita

    End Function

    ''' <summary>
    ''' Sum of nominal minus current measure. A positive result is space still to fill.
    ''' </summary>
    Private Function getMisuraSpazioAncoraDaRiempire(items As List(Of ItemDaOttimizzare)) As Decimal
        'Determino la differenza tra la misura nominale e quella ottimizzata
        Dim ret As Decimal

        For Each item As ItemDaOttimizzare In items
            ret += item.getMisuraNominale() - item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione()
        Next

        Return ret
    End Function

    Private Function esisteElementoConAltezzaLibera(items As List(Of ItemDaOttimizzare)) As Boolean
        For Each item As ItemDaOttimizzare In items
            If item.isElementoConAltezzaLibera Then Return True
        Next

        Return False
    End Function

#Region "Metodi privati di analisi delle ottimizzazioni"

    ''' <summary>
    ''' Rebuilds the analysis from the current slat counts. It runs again on every clone list and is
    ''' the only place where capacities are refreshed.
    ''' </summary>
    Private Sub eseguiAnalisi_TaskOttimizzazioneMisure(Task As TaskDiOttimizzazione)
        'OTTIMIZZAZIONE delle misure solo sui pannelli con stecche a passo e numeroStecche Variabile
        Dim esitoAnalisiOttimizzazione_steccature As New EsitoAnalisiOttimizzazione
        Task.esitoAnalisiOttimizzazioneMisure = esitoAnalisiOttimizzazione_steccature

        'Definisco una proprietà che mi indichera se posso portare a misura nominale 
        esitoAnalisiOttimizzazione_steccature.bTuttiIPannelliPossonoEsserePortatiAMisuraNominale = True

        Dim currItem As ItemDaOttimizzare

        Dim currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata As Decimal
        For Each currItem In Task.ItemsDaOttimizzare

            If TypeOf (currItem.serItem) Is Pannello Then

                'Definizioe delle misure vincolanti per l'ottimizzazione
                If currItem.getPannello.isPannelloConMisureDiscretizzate() Then
                    ' The current measure is the height at nominal pitch for the current slat
                    ' count, so a slat added in the subtask search shows up here.
                    currItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = currItem.getPannello().getHConsiderandoStecche_ConsiderandoPassoNominale(currItem.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                    If currItem.getPannello().hasSteccheConPassoVariabile AndAlso currItem.getPannello().isRichiestaOttimizzazionePassoStecche() Then
                        'Item Vincolante per Ottimizzazione delle stecche
                        esitoAnalisiOttimizzazione_steccature.listaPannelliDaOttimizzare.Add(currItem)

                        If CType(currItem.serItem, Pannello).isPannelloConMisureDiscretizzate Then
                            'definisco se si puòrientrare con la misura delle stecche
                            currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata = (currItem.getMisuraNominale() - currItem.getMisura_ConsiderandoStatoAttualeDiOttimizzazione())
                            ' The deviation is rounded to 2 decimals, and anything below 0.25
                            ' counts as 0, both for the total and for the reachability check.
                            ' Example: nominal 500 and current 499.8 give 0.20, treated as 0.
                            currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata = Math.Round(currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata, 2)
                            If Math.Abs(currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata) < OttimizzatoreMisure_OLD_VersNard01.GetTolleranza Then
                                'Differenza molto minore della tolleranza sarà arrotondata a zero e non condizionerà il rientro alla misuran nominale
                                currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata = 0
                            Else
                                esitoAnalisiOttimizzazione_steccature.STECCHE_ScostamentoTotaleDaCorreggere += currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata
                            End If
                        End If

                        ' Capacities are computed for the current slat count, so they change with
                        ' every added slat.
                        currItem.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione = currItem.getPannello().getH_ConEspansioneMassima(currItem.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                        currItem.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione = currItem.getPannello().getH_ConContrazioneMassima(currItem.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)

                        If currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata >= 0 Then
                            If currItem.getSpazioRecuperabileConEspansioneStecche() < currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata Then
                                'Misura non ottimizzabile 
                                esitoAnalisiOttimizzazione_steccature.bTuttiIPannelliPossonoEsserePortatiAMisuraNominale = False
                            End If
                        Else
                            If currItem.getSpazioRecuperabileConContrazioneStecche() < Math.Abs(currScostamentoTotale_tra_misuraNominale_e_misuraAssegnata) Then
                                'Misura non ottimizzabile 
                                esitoAnalisiOttimizzazione_steccature.bTuttiIPannelliPossonoEsserePortatiAMisuraNominale = False
                            End If
                        End If
                        esitoAnalisiOttimizzazione_steccature.STECCHE_spazioRecuperabileInEspansione += currItem.getSpazioRecuperabileConEspansioneStecche()
                        esitoAnalisiOttimizzazione_steccature.STECCHE_spazioRecuperabileInContrazione += currItem.getSpazioRecuperabileConContrazioneStecche()
                    Else
                        'Elemnto NON Vincolante per Ottimizzazione delle stecche
                        If Math.Abs((currItem.getMisuraNominale() - currItem.getMisura_ConsiderandoStatoAttualeDiOttimizzazione()).Value) >= OttimizzatoreMisure_OLD_VersNard01.GetTolleranza Then
                            'Se differenza non trascurabile allora non è possibile rientrare con il pannello in esame
                            esitoAnalisiOttimizzazione_steccature.bTuttiIPannelliPossonoEsserePortatiAMisuraNominale = False
                        End If
                    End If
                End If
            ElseIf TypeOf (currItem.serItem) Is Affiancato OrElse TypeOf (currItem.serItem) Is Divisore Then
                Dim nuovoTraverso As New traversoPerOttimizzazioneSezione
                nuovoTraverso.oItem = currItem

                ' Rails without section optimization are not listed and add no capacity, but they
                ' still count toward the gap below.
                If Not nuovoTraverso.isRichiestaOttimizzazioneSezione Then Continue For

                nuovoTraverso.sezione_attuale = currItem.getMisura_ConsiderandoStatoAttualeDiOttimizzazione()

                esitoAnalisiOttimizzazione_steccature.TRAVERSI_spazioRecuperabileInEspansione += nuovoTraverso.getSpazioRecuperabileInEspansione()
                esitoAnalisiOttimizzazione_steccature.TRAVERSI_spazioRecuperabileInContrazione += nuovoTraverso.getSpazioRecuperabileInContrazione()
                esitoAnalisiOttimizzazione_steccature.listaTraversiDaOttimizzare.Add(nuovoTraverso)
            End If

            ' Items whose current measure equals their nominal add nothing. On a list not yet
            ' optimized, slatted panels are what contributes.
            If Not IsNothing(currItem.serItem) Then
                'Con elemento di riempiemnto lo stao di ottimizzazione rimane invariato
                'Utile nei casi di nessuna ottimizzazione 
                esitoAnalisiOttimizzazione_steccature.SpazioDaRiempireRispettoAiValoriNominali += currItem.getMisuraNominale() - currItem.getMisura_ConsiderandoStatoAttualeDiOttimizzazione()
            End If

        Next

    End Sub
#End Region

#Region "Metodi privati di esecuzione di ottimizzazioni"

    ''' <summary>
    ''' Every listed panel is set to its nominal measure whatever the checks find. The checks only
    ''' decide the return value.
    ''' </summary>
    Private Function esegui_Ottimizzazione_PortaPannelliAMisuraNominale(esitoAnalisiOttimizzazioneStecche As EsitoAnalisiOttimizzazione) As esitoPassoDiOttimizzazione

        Dim bVariazioni As Boolean = False

        For Each itemPan As ItemDaOttimizzare In esitoAnalisiOttimizzazioneStecche.listaPannelliDaOttimizzare

            Dim ScostamentoTotaleNelPannello As Decimal
            'definisco se si puòrientrare con la misura delle stecche
            ScostamentoTotaleNelPannello = (itemPan.getMisuraNominale() - itemPan.getMisura_ConsiderandoStatoAttualeDiOttimizzazione())
            If ScostamentoTotaleNelPannello <> 0 Then

                If ScostamentoTotaleNelPannello > 0 Then
                    'Caso espansione see spazio disponibile >= spazioTotalediaSpostare allora si può portare alla misura NOMIALE il pannello
                    If itemPan.getSpazioRecuperabileConEspansioneStecche() < ScostamentoTotaleNelPannello Then
                        bVariazioni = True
                    End If
                Else
                    'Caso contrazione see spazio disponibile >= spazioTotalediaSpostare allora si può portare alla misura NOMIALE il pannello
                    If itemPan.getSpazioRecuperabileConContrazioneStecche() < Math.Abs(ScostamentoTotaleNelPannello) Then
                        bVariazioni = True
                    End If

                End If
            End If

            itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione = itemPan.getMisuraNominale()


        Next

        If Not bVariazioni Then
            Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else
            Return esitoPassoDiOttimizzazione.OttimizzazioneImpossibile
        End If


    End Function

    Private Shared Sub NOTE_OttimizzazioneSteccheAPassoVariabile()
        'Le ottimizzazioni sulle stecche saranno eseguite variando il passo delle stecche senza modifica del meccanismo STRUTTURALE
        'Definisco le regole di MODIFICA VARIABILE delle stecche
    End Sub

    Friend Shared Sub NOTE_VariazioneMisuraPannelloStecche()

        'OTTIMIZZAZIONE delle misure solo sui pannelli con stecche a passo e numeroStecche Variabile
        'La variazione avverràsulla proprietà transiente STECCHE
        'la misura dei pannelli sarà definita dalla grandezza delle stecche

    End Sub

    ''' <summary>
    ''' The ratio is gap over capacity, clamped to 1. Example: gap 6 with capacity 24 gives 0.25.
    ''' Only the percentage method uses it, and that method is not reached while
    ''' IsAttivaOpzioneOttimizzaSteccheConPassoIdentico returns True.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_EspansionePassoSteccheConPassoVariabile(esitoAnalisi As EsitoAnalisiOttimizzazione)

        NOTE_OttimizzazioneSteccheAPassoVariabile()

        If esitoAnalisi.listaPannelliDaOttimizzare.Count = 0 Then Exit Sub 'Non ci sono elemnti di espansione

        Dim SpazioDaRiempire As Decimal = esitoAnalisi.SpazioDaRiempireRispettoAiValoriNominali
        Dim PercentualeSpaziallargabilePerRaggiungereLaMisura As Decimal
        If esitoAnalisi.STECCHE_spazioRecuperabileInEspansione > SpazioDaRiempire Then
            PercentualeSpaziallargabilePerRaggiungereLaMisura = SpazioDaRiempire / esitoAnalisi.STECCHE_spazioRecuperabileInEspansione
        Else
            PercentualeSpaziallargabilePerRaggiungereLaMisura = 1
        End If

        NOTE_VariazioneMisuraPannelloStecche()

        'Analizzo Pannelli
        If OttimizzatoreMisure_OLD_VersNard01.IsAttivaOpzioneOttimizzaSteccheConPassoIdentico Then
            'Condiderazione stecche con LO STESSO PASSO di tutti i pannelli
            'formule di riassetto pannelli
            EseguiVariazionePannelliConStecche_MetodoPassoUnico(esitoAnalisi.listaPannelliDaOttimizzare, SpazioDaRiempire)
        Else
            'Condiderazione stecche con AUMENTO DELLO SPAZIO evitando clonazione dell'ultima stecca
            EseguiEspansionePannelliConStecche_MetodoVariazionePercentuale(esitoAnalisi.listaPannelliDaOttimizzare, PercentualeSpaziallargabilePerRaggiungereLaMisura)
        End If

    End Sub

    Private Sub esegui_Ottimizzazione_ContrazionePassoSteccheConPassoVariabile(esitoAnalisi As EsitoAnalisiOttimizzazione)

        NOTE_OttimizzazioneSteccheAPassoVariabile()

        If esitoAnalisi.listaPannelliDaOttimizzare.Count = 0 Then Exit Sub 'Non ci sono elemnti di ESPANSIONE/CONTRAZIONE con stecche e misure C variabile

        Dim SpazioDaRiempire As Decimal = Math.Abs(esitoAnalisi.SpazioDaRiempireRispettoAiValoriNominali)
        Dim PercentualeSpaziAlargabilePerRaggiungereLaMisura As Decimal
        If esitoAnalisi.STECCHE_spazioRecuperabileInContrazione > SpazioDaRiempire Then
            PercentualeSpaziAlargabilePerRaggiungereLaMisura = SpazioDaRiempire / esitoAnalisi.STECCHE_spazioRecuperabileInContrazione
        Else
            PercentualeSpaziAlargabilePerRaggiungereLaMisura = 1
        End If

        NOTE_VariazioneMisuraPannelloStecche()

        If OttimizzatoreMisure_OLD_VersNard01.IsAttivaOpzioneOttimizzaSteccheConPassoIdentico Then
            'Analizzo Pannelli
            'Condiderazione stecche con LO STESSO PASSO di tutti i pannelli
            EseguiVariazionePannelliConStecche_MetodoPassoUnico(esitoAnalisi.listaPannelliDaOttimizzare, -SpazioDaRiempire)
        Else
            EseguiContrazionePannelliConStecche_MetodoVariazionePercentuale(esitoAnalisi.listaPannelliDaOttimizzare, PercentualeSpaziAlargabilePerRaggiungereLaMisura)
        End If

    End Sub

    ''' <summary>
    ''' At ratio 1 each panel jumps to its maximum height, rounded to 4 decimals. Otherwise each
    ''' panel gets the ratio times its own capacity.
    ''' </summary>
    Private Sub EseguiEspansionePannelliConStecche_MetodoVariazionePercentuale(listaPannelliDaOttimizzare As List(Of ItemDaOttimizzare), percentualeSulloSpazioDisponibile As Decimal)

        Dim esitoRipartizioneSpazio As New EsitoRipartizioneSpazi
        For Each itemPan As ItemDaOttimizzare In listaPannelliDaOttimizzare
            If percentualeSulloSpazioDisponibile = 1 Then
                'Variazione relativa al singolo pannello
                Dim Incremento As Decimal = itemPan.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione - itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione
                itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(itemPan.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione, 4)
                esitoRipartizioneSpazio.variazioneApplicata += Incremento
            Else
                Dim Incremento As Decimal = itemPan.getSpazioRecuperabileConEspansioneStecche() * percentualeSulloSpazioDisponibile
                itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione += Incremento

                esitoRipartizioneSpazio.variazioneApplicata += Incremento


            End If
            ' Cleared so the pitch is later derived from the measure and not from a shared value.
            itemPan.PassoSteccheDesiderato = Nothing

        Next

    End Sub

    Private Sub EseguiContrazionePannelliConStecche_MetodoVariazionePercentuale(listaPannelliDaOttimizzare As List(Of ItemDaOttimizzare), percentualeSulloSpazioDisponibile As Decimal)

        Dim esitoRipartizioneSpazio As New EsitoRipartizioneSpazi
        For Each itemPan As ItemDaOttimizzare In listaPannelliDaOttimizzare
            If percentualeSulloSpazioDisponibile = 1 Then
                'Variazione relativa al singolo pannello
                Dim Incremento As Decimal = (itemPan.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione - itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione)
                itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(itemPan.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione, 4)
                esitoRipartizioneSpazio.variazioneApplicata += Incremento
            Else
                Dim Incremento As Decimal = (itemPan.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione - itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione * percentualeSulloSpazioDisponibile)
                itemPan.Misura_ConsiderandoStatoAttualeDiOttimizzazione -= Incremento

                esitoRipartizioneSpazio.variazioneApplicata += Incremento

            End If

            itemPan.PassoSteccheDesiderato = Nothing

        Next

    End Sub

    ''' <summary>
    ''' Finds one slat pitch, shared by every listed panel, at which the panels' heights with their
    ''' current slat counts add up to their present total plus VariazioneDaApplicare. A positive
    ''' variation widens the pitch and a negative one narrows it.
    ''' </summary>
    Private Sub EseguiVariazionePannelliConStecche_MetodoPassoUnico(listaPannelliDaOttimizzare As List(Of ItemDaOttimizzare), VariazioneDaApplicare As Decimal)
        'Costruisco funzione iterattiva per il calcolo del corretto passo da affidare alle stecche che compongono i pannelli presenti nella lista

        Dim misuraVeraOttimizzaDesiderata As Decimal = 0
        For Each itm As ItemDaOttimizzare In listaPannelliDaOttimizzare
            misuraVeraOttimizzaDesiderata += itm.Misura_ConsiderandoStatoAttualeDiOttimizzazione 'Misura che avrà il pannello al termine dell'ottimizzazione     
        Next

        ' This is the target total. Example: panels now 400 and 600 with VariazioneDaApplicare 6
        ' give a target of 1006.
        Dim misuraOttimizzataConIldeltaDiEspansione As Decimal = misuraVeraOttimizzaDesiderata + VariazioneDaApplicare

        'Precedenza su tolleranza
        Dim varPassoApplicata As Decimal?

        'Definisco le regole di MODIFICA IDENTICA (per tutte le stecche dei pannelli selezionatI) delle stecche

        'Per ogni stecca è necessario definire un parametro di prev
        'Creo una lista di variazioni 
        '   VariazioneDaApplicare calcolo il totale della misura da allargare o contrare (posso definire limite min e max di ciascun pannello)
        '   Iterattivamente passo per passo definendo gli elementi della lista; con la somma iterativa giungo ad un corretto valore


        'la proprietà di passo è identica a quella della primastecca (se anche il pannello fosse stato stecchato con due passi differenti, il secondo passo sarebbe una resizionde del primo passo)

        'principlametne i Pannelli devono avere la stessa proprietà di Passo_Fisso delle stecche
        'se i pannelli non hanno lo stesso passo nelle stecche allora spazieranno a seconda di quella che è la loro misura passo attuale relativa

        'Questa caratteristica NON verrà sfruttata se si utilizzerà il metodo PassoIdentico_per pannello
        'Trovo step up
        Dim passoPerAumentare As Decimal? = listaPannelliDaOttimizzare(0).getPannello().getParametroStecche_PassoNominale
        If IsNothing(passoPerAumentare) Then
            Throw New Exception("Impossibile calcolare il passo delle stecche: impossibile determinare il valore nominale!")
        End If
        Dim contatoreDicicloConvergenza As Integer = 0
        Dim SpazioAttuale As Decimal = 0
        ' Nothing assigns 0 to a Decimal, so 0 in passo_step_down and passo_step_up means no pitch
        ' on that side has been found yet.
        Dim passo_step_down As Decimal = Nothing
        Dim passo_step_up As Decimal = Nothing
        Dim ScostamentoResiduoNormale As Decimal

        Dim numTotStecche As Integer
        Do While True
            ' The pitch is kept at 4 decimals on every pass, so the heights computed below use the
            ' same value that is finally stored in PassoSteccheDesiderato.
            passoPerAumentare = Math.Round(passoPerAumentare.Value, 4)
            SpazioAttuale = 0
            numTotStecche = 0
            For Each itm As ItemDaOttimizzare In listaPannelliDaOttimizzare
                itm.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(itm.getPannello.getHConsiderandoStecche(itm.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione, passoPerAumentare), 4)
                SpazioAttuale += itm.Misura_ConsiderandoStatoAttualeDiOttimizzazione 'Misura che avrà il pannello al termine dell'ottimizzazione
                ' Each panel adds its slat count minus one, which is the number of pitches between
                ' its slats. The sum is the change in total height per unit of pitch. Example:
                ' panels with 5 and 7 slats give 10, so a residual of 3 moves the pitch by 0.3.
                numTotStecche += (itm.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione - 1)    'Condidero il numero totale di stecche esludendo la prima ( le prime?? )
            Next


            'Calcolo il residuo
            ScostamentoResiduoNormale = misuraOttimizzataConIldeltaDiEspansione - SpazioAttuale
            ' The loop stops when the total is within tolerance, or when the two bracketing
            ' pitches are less than 0.001 apart even though the residual is still larger.
            If Math.Abs(ScostamentoResiduoNormale) < OttimizzatoreMisure.GetTolleranza Then
                'Valore Trovato
                Exit Do
            ElseIf passo_step_down > 0 AndAlso passo_step_up > 0 AndAlso Math.Abs(passo_step_down - passo_step_up) < 0.001 Then
                'iterattivamente mi sto avvicinando molto alla soluzione
                Exit Do
            End If

            contatoreDicicloConvergenza += 1
            ' At most 10 corrections are allowed. An eleventh raises instead of keeping an
            ' approximate pitch.
            If contatoreDicicloConvergenza > 10 Then
                Throw New Exception("Impossibile calcolare il passo delle stecche: il dato non converge a un valore stabile!")
            End If

            ' A positive residual means the panels are still too short, so this pitch becomes the
            ' lower bound. Until an upper bound exists, the step spreads the residual over the
            ' pitches; after that the interval is bisected.
            If ScostamentoResiduoNormale > 0 Then
                passo_step_down = passoPerAumentare.Value
                If passo_step_up = 0 Then
                    'se non ho ancora definito un valore superiore la variazione procede ripartendo lo scostamento sulle stecche (adeguando lo Step volta per volta
                    passoPerAumentare = passoPerAumentare + ScostamentoResiduoNormale / (numTotStecche)
                Else
                    'se ignodefinito in valore superiore adopero un metoddo di bisezione degli intervalli
                    passoPerAumentare = (passoPerAumentare + passo_step_up) / 2

                End If
            Else
                ' A zero or negative residual means the panels are too tall, so this pitch becomes
                ' the upper bound. The same step-then-bisect rule applies, mirrored.
                passo_step_up = passoPerAumentare.Value
                If passo_step_down = 0 Then
                    'se non ho ancora definito un valore inferiore la variazione procede ripartendo lo scostamento sulle stecche (adeguando lo Step volta per volta
                    passoPerAumentare = passoPerAumentare + ScostamentoResiduoNormale / (numTotStecche)
                Else
                    'se ignodefinito in valore inferiore adopero un metoddo di bisezione degli intervalli
                    passoPerAumentare = (passoPerAumentare + passo_step_down) / 2
                End If

            End If
        Loop

        ' Every panel gets the same pitch. riassegnaQuoteComeDaOttimizzazione applies it with the
        ' min/max check instead of deriving it from the measure.
        For Each itm As ItemDaOttimizzare In listaPannelliDaOttimizzare
            itm.PassoSteccheDesiderato = passoPerAumentare
        Next

    End Sub

    ''' <summary>
    ''' The ratio is space over total rail capacity, else 1. Example: capacity 4 and space 1 give
    ''' 0.25, so a rail at 20 with max 24 becomes 21.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_AumentaSezioneTraversi(task As TaskDiOttimizzazione, spazioDaRiempire As Decimal)
        Dim results As EsitoAnalisiOttimizzazione = task.esitoAnalisiOttimizzazioneMisure

        Dim percentualeVariazioneDasRiempimento As Decimal
        If results.TRAVERSI_spazioRecuperabileInEspansione >= spazioDaRiempire Then
            percentualeVariazioneDasRiempimento = spazioDaRiempire / results.TRAVERSI_spazioRecuperabileInEspansione
        Else
            percentualeVariazioneDasRiempimento = 1
        End If

        For Each trvOttimizzato As traversoPerOttimizzazioneSezione In results.listaTraversiDaOttimizzare
            If percentualeVariazioneDasRiempimento = 1 Then

                ' At ratio 1 every rail goes to its maximum section, whether or not that exceeds
                ' the space.
                trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = trvOttimizzato.oItem.getSezioneMax

            Else
                trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = trvOttimizzato.sezione_attuale + (trvOttimizzato.oItem.getSezioneMax - trvOttimizzato.sezione_attuale) * percentualeVariazioneDasRiempimento
                trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 4)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors the increase, moving sections toward their minimum.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_DiminuisciSezioneTraversi(task As TaskDiOttimizzazione, spazioDaContrarre As Decimal)
        Dim results As EsitoAnalisiOttimizzazione = task.esitoAnalisiOttimizzazioneMisure

        Dim percentualeVariazioneDasRiempimento As Decimal
        If results.TRAVERSI_spazioRecuperabileInContrazione > spazioDaContrarre Then
            percentualeVariazioneDasRiempimento = spazioDaContrarre / results.TRAVERSI_spazioRecuperabileInContrazione
        Else
            percentualeVariazioneDasRiempimento = 1
        End If

        For Each trvOttimizzato As traversoPerOttimizzazioneSezione In results.listaTraversiDaOttimizzare

            If percentualeVariazioneDasRiempimento = 1 Then

                trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = trvOttimizzato.oItem.getSezioneMin

            Else
                trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = trvOttimizzato.sezione_attuale + (trvOttimizzato.oItem.getSezioneMin - trvOttimizzato.sezione_attuale) * percentualeVariazioneDasRiempimento
                trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(trvOttimizzato.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 4)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Derives final heights by spreading known heights to neighbours. A known lower height gives
    ''' upper = lower + measure, and a known upper height gives lower = upper − measure. With
    ''' neither, the item borrows from the previous upper height minus its own overlap, or from the
    ''' next lower height plus the next item's overlap, and the pass restarts. Free items are
    ''' skipped, so the leftover lands on them.
    ''' </summary>
    Private Sub ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items As List(Of ItemDaOttimizzare))
        Dim bDoUnCicloInPiu As Boolean = True
        Dim contatoreSafeDiControllo As Integer = 0
        Dim primoElementoDaOttimizzare As Integer = 0
        Do While bDoUnCicloInPiu
            bDoUnCicloInPiu = False
            contatoreSafeDiControllo += 1
            ' A limit of 2n+1 passes; an item that never gets a neighbour's height ends in this
            ' exception.
            If contatoreSafeDiControllo > items.Count * 2 + 1 Then
                contatoreSafeDiControllo = contatoreSafeDiControllo
                Throw New Exception("Errore durante il ciclo di ottimizzazione con elemento libero in altezza")
            End If

            For i As Integer = primoElementoDaOttimizzare To items.Count - 1
                Dim currItmSucc As ItemDaOttimizzare = items(i)

                If currItmSucc.isElementoConAltezzaLibera Then
                    'Ho un item senza quote alle spalle posso partire dal primo elemento Libero
                    If i = primoElementoDaOttimizzare + 1 Then
                        primoElementoDaOttimizzare = i
                    End If
                    Continue For
                End If

                If currItmSucc.quotaFinale_INF.HasValue Then
                    If Not currItmSucc.quotaFinale_SUP.HasValue Then
                        currItmSucc.quotaFinale_SUP = currItmSucc.quotaFinale_INF + currItmSucc.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                    End If

                    If i = primoElementoDaOttimizzare + 1 Then
                        primoElementoDaOttimizzare = i
                    End If

                ElseIf currItmSucc.quotaFinale_SUP.HasValue Then
                    If Not currItmSucc.quotaFinale_INF.HasValue Then
                        currItmSucc.quotaFinale_INF = currItmSucc.quotaFinale_SUP - currItmSucc.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                    End If

                Else
                    bDoUnCicloInPiu = True
                    Dim itmPrec As ItemDaOttimizzare = Nothing
                    Dim itmSucc As ItemDaOttimizzare = Nothing

                    If i > 0 Then
                        itmPrec = items(i - 1)
                        If itmPrec.quotaFinale_SUP.HasValue Then
                            ' Example: previous upper height 300 and overlap 2 give 298.
                            currItmSucc.quotaFinale_INF = itmPrec.quotaFinale_SUP.Value - currItmSucc.sormontoDaElementoPrecedente
                            Exit For
                        End If
                    End If
                    If i < items.Count - 1 Then
                        itmSucc = items(i + 1)
                        If itmSucc.quotaFinale_INF.HasValue Then
                            currItmSucc.quotaFinale_SUP = itmSucc.quotaFinale_INF.Value + itmSucc.sormontoDaElementoPrecedente
                            Exit For
                        End If
                    End If

                    ' When both neighbours are free, the item keeps its nominal heights, and the
                    ' next pass completes it.
                    If Not IsNothing(itmPrec) AndAlso Not IsNothing(itmSucc) AndAlso itmPrec.isElementoConAltezzaLibera AndAlso itmSucc.isElementoConAltezzaLibera Then
                        'Siamo nel caso in cui la prima ripartizione non ha coinvolto l'elemento intermedio, lo rimetto IDENTICO
                        currItmSucc.quotaFinale_SUP = currItmSucc.quotaNominale_SUP
                        currItmSucc.quotaFinale_INF = currItmSucc.quotaNominale_INF
                    End If
                End If

            Next
        Loop

        ' Only panels from primoElementoDaOttimizzare onward are marked as optimized.
        For i As Integer = primoElementoDaOttimizzare To items.Count - 1
            Dim currItmSucc As ItemDaOttimizzare = items(i)

            If TypeOf (currItmSucc.serItem) Is Pannello Then
                CType(currItmSucc.serItem, Pannello).statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneEffettuata
            End If

        Next

    End Sub

#End Region

#End Region

#Region " Riporto i risultati nelle proprià finali della struttura SER"

    ''' <summary>
    ''' Writes the results into the serItems of sash 1. The per-sash copy that follows reads them
    ''' from there.
    ''' </summary>
    Private Sub riassegnaQuoteComeDaOttimizzazione(itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        'Sbordamento max/min in modo da non permettere cmq ecceszivo sbordo le effetto/rottura delle parti singole delle steccaure

        'Pulizia e sinronizza delle misure per gli oggetti di ottimizzazione con dati.
        For Each iteM As ItemDaOttimizzare In itemsWithInfo.itemsOggettoDiOttimizzazione
            Try

                If IsNothing(iteM.serItem) Then Continue For

                If TypeOf (iteM.serItem) Is Affiancato Then
                    With CType(iteM.serItem, Affiancato)
                        If .isRichiestaOttimizzazioneSezione Then
                            ' The section is stored rounded to 2 decimals.
                            .setSezioneOttimizzata(getValoreArrotondato(iteM.Misura_ConsiderandoStatoAttualeDiOttimizzazione))
                        End If
                    End With
                ElseIf TypeOf (iteM.serItem) Is Divisore Then
                    With CType(iteM.serItem, Divisore)
                        If .isRichiestaOttimizzazioneSezione AndAlso iteM.quotaFinale_INF.HasValue Then
                            .setQuotaINF_Ottimizzata(getValoreArrotondato(iteM.quotaFinale_INF))
                        End If

                        If .isRichiestaOttimizzazioneSezione() Then
                            .setSezioneOttimizzata(getValoreArrotondato(iteM.Misura_ConsiderandoStatoAttualeDiOttimizzazione))
                        End If

                        ' A divider without an absolute height takes the optimized lower height
                        ' even when its section is not optimized.
                        If Not .hasQuotaAssoluta Then
                            'se la quota non è assoluta, in caso di definizione della quota sono da conciliare quote differenti
                            If iteM.quotaFinale_INF.HasValue Then
                                .setQuotaINF_Ottimizzata(getValoreArrotondato(iteM.quotaFinale_INF))
                            End If
                        End If

                    End With
                ElseIf TypeOf (iteM.serItem) Is Pannello Then
                    With CType(iteM.serItem, Pannello)
                        'Porto tutti i pannelli senza stecche in una modalità di funzionamento STANDRAD senza Stecca a posizione 0 e 100 %
                        If Not .isPannelloConMisureDiscretizzate Then
                            .statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                            'Pannelli senza stecche
                            Continue For
                        End If

                        If .isRichiestaOttimizzazioneStecche Then
                            .setStecche_NumeroOttimizzato(iteM.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                        End If
                        If .isRichiestaOttimizzazionePassoStecche() AndAlso .hasSteccheConPassoVariabile AndAlso
                                .isRichiestaOttimizzazionePassoStecche() Then
                            ' A single pitch value, when present, is applied with the min/max
                            ' check.
                            If iteM.PassoSteccheDesiderato.HasValue Then
                                'siamo in un caso di attiva ripartizione delle stecche con passo identico

                                .setStecche_PassoOttimizzato_VerificandoMinMax(iteM.PassoSteccheDesiderato)

                            Else
                                ' With no single pitch the pitch is derived from the panel's
                                ' measure at 2 decimals; the percentage methods clear
                                ' PassoSteccheDesiderato.
                                Dim valPasso As Decimal = getValoreArrotondato(iteM.Misura_ConsiderandoStatoAttualeDiOttimizzazione)
                                .ImpostaPassoStecche_da_MisuraDaOttenere(valPasso)
                            End If
                        End If


                    End With
                End If

            Catch ex As Exception
                Throw ex
            End Try

        Next 'Chiusura ciclo di copia con risultati di ottimizzazione dell'ITEM



        'Allineamento quote tra pannello delle singole luci (ogni luce ha un montante standard)
        For Each lucePadre In itemsWithInfo.listaLuciConMontanti
            'Verifico se ho più subluci con montante a comune in quel caso riporto gli stessi dati da luce tipo a tutte le altre luci SUBLUCI
            Dim luceTipo As Luce = lucePadre.listaDivisori(0).getLuceSx

            For Each sl As Luce In lucePadre.listaSubLuci
                If sl.Equals(luceTipo) Then Continue For
                'Lista c-pu da ottimizzare
                Dim GestoreItemListaTipo As New ItemsDaOttimizzare_WithInfoAgg
                popolaListaMisureDaOttimizzare_x_Luce(luceTipo, GestoreItemListaTipo)

                Dim GestoreItemListaSing As New ItemsDaOttimizzare_WithInfoAgg
                popolaListaMisureDaOttimizzare_x_Luce(sl, GestoreItemListaSing)

                'Aggiornamento item con informazioni correnti
                ImpostaLaStessaOttimizzazione(GestoreItemListaTipo.itemsOggettoDiOttimizzazione, GestoreItemListaSing.itemsOggettoDiOttimizzazione)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The sash group cannot be Nothing here. Without it no items are found and the caller returns
    ''' before this point.
    ''' </summary>
    Private Sub ImpostaLaStessaOttimizzazionePerTutteLeAnte(itemsOttimizzatiWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        Dim numAnteTotali As Integer = _ser.getTelaio().getLuce1().getGruppoAnte().getNumeroAnte()
        'Requisito primo cuclo di assegnazione successivo alla prima anta 
        For NumAnta As Integer = 2 To numAnteTotali

            Dim anteGestoreItemListaSing As New ItemsDaOttimizzare_WithInfoAgg

            popolaListaItemsDaOttimizzare(NumAnta, anteGestoreItemListaSing)

            'Aggiornamento item con informazioni correnti
            ImpostaLaStessaOttimizzazione(itemsOttimizzatiWithInfo.itemsOggettoDiOttimizzazione, anteGestoreItemListaSing.itemsOggettoDiOttimizzazione)

        Next

    End Sub

    ''' <summary>
    ''' Copies by position. If the counts differ nothing is copied, and positions whose types differ
    ''' or lack a serItem are skipped. Values come from the template's serItems, not from the
    ''' working items. For rails the template's request flag decides; for dividers the target's
    ''' does.
    ''' </summary>
    Private Sub ImpostaLaStessaOttimizzazione(itemsOttimizzati As List(Of ItemDaOttimizzare), itemsDaOttimizzare As List(Of ItemDaOttimizzare))
        'Presupposti: la lista viene prima pulita e sinronizzata all'interno dell'anta (item di riempimento)
        If itemsOttimizzati.Count <> itemsDaOttimizzare.Count Then Exit Sub

        'Versione rindondante (doppioccntrollo su corrispondenza call presuppesti


        For i As Integer = 0 To itemsOttimizzati.Count - 1
            Dim itemOttimizzato As ItemDaOttimizzare = itemsOttimizzati(i)
            Dim itemDaAggiornare As ItemDaOttimizzare = itemsDaOttimizzare(i)

            Try
                If IsNothing(itemDaAggiornare.serItem) Then
                    Continue For
                ElseIf itemDaAggiornare.serItem.GetType <> itemOttimizzato.serItem.GetType() Then
                    Continue For
                Else
                    If TypeOf (itemDaAggiornare.serItem) Is Affiancato Then
                        Dim affOttimizzato As Affiancato = itemOttimizzato.serItem
                        Dim affDaOptimizzare As Affiancato = itemDaAggiornare.serItem
                        If affOttimizzato.isRichiestaOttimizzazioneSezione Then
                            affDaOptimizzare.setSezioneOttimizzata(itemOttimizzato.serItem.getSezione)
                        End If
                    ElseIf TypeOf (itemDaAggiornare.serItem) Is Divisore Then
                        Dim divOttimizzato As Divisore = itemOttimizzato.serItem
                        Dim divDaOptimizzare As Divisore = itemDaAggiornare.serItem
                        If divDaOptimizzare.isRichiestaOttimizzazioneSezione Then
                            If divOttimizzato.getQuotaINF_Ottimizzata.HasValue Then
                                divDaOptimizzare.setQuotaINF_Ottimizzata(divOttimizzato.getQuotaINF_Ottimizzata())
                            End If
                        End If
                        If divDaOptimizzare.isRichiestaOttimizzazioneSezione Then
                            divDaOptimizzare.setSezioneOttimizzata(itemOttimizzato.serItem.getSezione)
                        End If

                        If Not divOttimizzato.hasQuotaAssoluta Then
                            If divOttimizzato.getQuotaINF_Ottimizzata.HasValue Then
                                divDaOptimizzare.setQuotaINF_Ottimizzata(divOttimizzato.getQuotaINF_Ottimizzata())
                            End If
                        End If

                    ElseIf TypeOf (itemDaAggiornare.serItem) Is Pannello Then
                        Dim pannOttimizzato As Pannello = itemOttimizzato.serItem
                        Dim pannDaOptimizzare As Pannello = itemDaAggiornare.serItem
                        'porto i panelli senza stecche in a modalità standard senza punto STECCA 
                        If Not pannDaOptimizzare.isPannelloConMisureDiscretizzate Then
                            pannDaOptimizzare.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                        Else
                            If pannOttimizzato.isRichiestaOttimizzazioneStecche Then
                                pannDaOptimizzare.setStecche_NumeroOttimizzato(pannOttimizzato.getNumeroSteccheOttimizzate)
                            End If
                            If pannOttimizzato.isRichiestaOttimizzazionePassoStecche Then
                                pannDaOptimizzare.setStecche_PassoOttimizzato(pannOttimizzato.getPassoStecche_DaProperty())
                            End If

                        End If

                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try


        Next

    End Sub

#End Region

#Region " Funzioni di procedura"


#Region " Funzioni private di OPERAZIONI PREPARATORIE"

    ''' <summary>
    ''' Decimal Math.Round rounds halves to even. Example: 2.345 gives 2.34 and 2.355 gives 2.36.
    ''' </summary>
    Private Function getValoreArrotondato(val As Decimal, Optional NumeroCifreDeciamli As Integer = 2) As Decimal
        Return Math.Round(val, NumeroCifreDeciamli)
    End Function

#End Region

#End Region

End Class
