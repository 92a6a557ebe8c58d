Friend Class OttimizzatoreMisure_PrimaVersione_x_Zenterio
    Inherits OttimizzatoreMisure_Base

    Private _ser As StrutturaSerramento
    Private _itemsOttimizzati As List(Of ItemDaOttimizzare)

    ''' <summary>
    ''' Works only on anta 1. Its list is optimized, written back to its own elements, then copied
    ''' position by position onto the other ante.
    ''' </summary>
    Friend Overrides Function OttimizzaMisureDelSerramento(ser As StrutturaSerramento) As OttimizzazioneResult
        _ser = ser
        _itemsOttimizzati = Nothing

        Try
            'recupera la lista degli elementi da ottimizzare
            'OTTIMIZZAZIONE ANTA per ANTA(Vedi Excel Zenterio - quote anta )
            Dim numAnta As Integer = 1
            Dim itemsDaOttimizzare As List(Of ItemDaOttimizzare) = getListaMisureDaOttimizzare(numAnta)
            ' Nothing here means the outer frame has no anta group. An empty list means the anta
            ' yielded no element at all.
            If utility.IsNothing(itemsDaOttimizzare) OrElse itemsDaOttimizzare.Count = 0 Then
                'NON esistono misure da ottimizare
                Return OttimizzazioneResult.OttimizzazioneNonNecessaria
            End If

            'esegue l'ottimizzazione dell'anta corrente
            eseguiOttimizzazione(itemsDaOttimizzare)

            'memorizza i dati ottimizzati dell'anta corrente
            _itemsOttimizzati = itemsDaOttimizzare

            'traferisce le misure ottimizzate del primo elemento, che fungerà da termine di paragone per le altre ante, 
            'sull'oggetto dei dati originali
            'affinchè poi in sede di stampa o in genere utilizzo, l'anta principale 
            'sarà quella già ottimizzata
            riassegnaQuoteComeDaOttimizzazione(itemsDaOttimizzare)

            'imposta la stessa ottimizzazione sugli elementi delle altre ante
            Me.ImpostaLaStessaOttimizzazionePerTutteLeAnte(_itemsOttimizzati)

            Return OttimizzazioneResult.OttimizzazioneEseguita

        Catch ex As Exception
            ' Any failure comes out as a new Exception carrying only the original message text.
            Throw New Exception("Errore durante l'ottimizzazone delle misure: " & vbCrLf & ex.Message)
        End Try
    End Function

    Private Function getListaMisureDaOttimizzare(numAnta As Integer) As List(Of ItemDaOttimizzare)
        ' Only the first light of the outer frame is searched for the anta group.
        Dim ga As GruppoAnte = _ser.getTelaio.getLuce1.getGruppoAnte
        If utility.IsNothing(ga) Then Return Nothing

        Dim anta As Anta = ga.getAnta(numAnta)
        Return Me.getListaMisureDaOttimizzare_x_Anta(anta)
    End Function


    ''' <summary>
    ''' Builds the list bottom to top: lower frame rail, then the light's contents, then the upper
    ''' frame rail. The section splitting, the quote propagation and the positional copy onto the
    ''' other ante all depend on this order.
    ''' </summary>
    Private Function getListaMisureDaOttimizzare_x_Anta(anta As Anta) As List(Of ItemDaOttimizzare)
        Dim lista As New List(Of ItemDaOttimizzare)

        Dim t As Telaio = anta.getTelaio()
        ' Without a frame the two rails are left out. The first and last items are then whatever
        ' the light yields, and they still receive the absolute INF and SUP.
        If t.tipoTelaio <> SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
            Dim item As ItemDaOttimizzare = New ItemDaOttimizzare
            item.serItem = t.getAffiancato_by_Pos("INF")
            lista.Add(item)
        End If

        Dim l1 As Luce = t.getLuce1
        Dim listaOttimizzazioneElementi_luce As New List(Of ItemDaOttimizzare)
        listaOttimizzazioneElementi_luce = getListaMisureDaOttimizzare_x_Luce(l1)
        If Not utility.IsNothing(listaOttimizzazioneElementi_luce) Then lista.AddRange(listaOttimizzazioneElementi_luce)

        If t.tipoTelaio <> SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
            Dim item As ItemDaOttimizzare = New ItemDaOttimizzare
            item.serItem = t.getAffiancato_by_Pos("SUP")
            lista.Add(item)
        End If


        Return lista
    End Function


    ''' <summary>
    ''' Zoccoli come first, then the filling, both bottom to top. An item with no serItem is later
    ''' treated as a free-height element.
    ''' </summary>
    Private Function getListaMisureDaOttimizzare_x_Luce(luce As Luce) As List(Of ItemDaOttimizzare)
        Dim lista As New List(Of ItemDaOttimizzare)

        'FASE 1
        'se esistono degli zoccoli, questi vanno ottimizzati come elementi a piena larghezza
        'ricordiamo che l'ordine è dal basso verso l'alto
        If luce.getNumeroZoccoli > 0 Then
            For Each z As Affiancato In luce.listaZoccoli
                Dim item As New ItemDaOttimizzare
                item.serItem = z
                lista.Add(item)
            Next
        End If
        'FASE 2
        'verifica il tipo di riempimento come criterio base per la ricerca di misure base 
        ' da ottimizzare
        '
        If luce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Vuota Then
            'nessuna misura da ottimizzare, poichè si tratta di un traverso unico senza quote specifiche,
            'in quanto funge semplicemente da distanziale tra gli zoccoli superiori ed inferiori
            Dim item As New ItemDaOttimizzare
            ' This item has no serItem, so it becomes free height and absorbs whatever the
            ' optimized elements leave over between its neighbours.
            lista.Add(item)
        ElseIf luce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Pannello Then
            Dim item As New ItemDaOttimizzare
            item.serItem = luce.getPannello
            lista.Add(item)
        ElseIf luce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Ante Then
            'ocorre lavorare sulla prima anta che comunque rappresenta anche le rimanenti ante
            'e poi in lavorazione normativa verrà effettuata l'ottimizzazione su tutto il gruppo
            Dim ga As GruppoAnte = luce.getGruppoAnte
            ' A missing group is handled like the single spacer: one free-height item.
            If utility.IsNothing(ga) Then
                Dim item As New ItemDaOttimizzare
                lista.Add(item)
            Else
                ' Only the first anta of a nested group is walked. The nested ante are not listed
                ' separately.
                Dim anta As Anta = ga.getAnta(1)

                Dim listaOttimizzazioneElementi_anta As New List(Of ItemDaOttimizzare)
                listaOttimizzazioneElementi_anta = getListaMisureDaOttimizzare_x_Anta(anta)
                If Not utility.IsNothing(listaOttimizzazioneElementi_anta) Then lista.AddRange(listaOttimizzazioneElementi_anta)

            End If
        ElseIf luce.getTipoRiempimento = Luce.TipoRiempimentoENUM.LuceConSubLuci Then

            Dim listaOttimizzazioneElementi_luce As New List(Of ItemDaOttimizzare)
            listaOttimizzazioneElementi_luce = getListaMisureDaOttimizzare_x_LuceConSubLuci(luce)
            If Not utility.IsNothing(listaOttimizzazioneElementi_luce) Then lista.AddRange(listaOttimizzazioneElementi_luce)
        End If
        Return lista
    End Function

    Private Function getListaMisureDaOttimizzare_x_LuceConSubLuci(luce As Luce) As List(Of ItemDaOttimizzare)

        ' With no divisors only the first sub-light is read. At least one sub-light must exist, or
        ' the indexer throws.
        If luce.listaDivisori.Count = 0 Then
            Dim sl As Luce = luce.listaSubLuci(0)
            Return getListaMisureDaOttimizzare_x_Luce(sl)

        Else
            Dim div As Divisore = luce.listaDivisori(0)

            'Sugli divisori laterali non esistono attributi da ottimizzare
            If div.getTipoDivisore = Divisore.tipoDivisoreENUM.Montante Then
                Return getListaMisureDaOttimizzare_x_Luce(div.getLuceSx)

            ElseIf div.getTipoDivisore = Divisore.tipoDivisoreENUM.Traverso Then
                'lavoriamo a partire dal basso
                'dalla luce inferiore al traverso, al traverso, alla sua luce superiore e poi a scalare
                Dim listaTotale As New List(Of ItemDaOttimizzare)
                Dim lista As New List(Of ItemDaOttimizzare)

                ' This assumes the divisors are ordered bottom to top, and that each divisor's
                ' upper light is the next divisor's lower light. That is why only the last upper
                ' light is added after the loop.
                For t As Integer = 0 To luce.listaDivisori.Count - 1

                    div = luce.listaDivisori(t)

                    'lavora sulla luce inferiore
                    lista = getListaMisureDaOttimizzare_x_Luce(div.getLuceInferiore)
                    If Not utility.IsNothing(lista) Then listaTotale.AddRange(lista)

                    'lavora sul traverso
                    Dim item As New ItemDaOttimizzare
                    item.serItem = div
                    listaTotale.Add(item)
                    ' Divisors referenced to a frame border get a fixed final quote here.
                    ' ridefinisci only fills quotes that have no value, so this one is kept.
                    If div.getRiferimento = SerramentoTYPE.TipoRiferimento.TelaioBordoINF OrElse div.getRiferimento = SerramentoTYPE.TipoRiferimento.TelaioBordoSUP Then
                        If div.getTipoQuota = SerramentoTYPE.TipoQuota.Inferiore Then
                            item.quotaFinale_INF = div.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                        ElseIf div.getTipoQuota = SerramentoTYPE.TipoQuota.Superiore Then
                            item.quotaFinale_SUP = div.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax
                        Else
                            item.quotaFinale_INF = div.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                        End If
                    End If

                Next
                lista = getListaMisureDaOttimizzare_x_Luce(div.getLuceSuperiore)
                If Not utility.IsNothing(lista) Then listaTotale.AddRange(lista)

                Return listaTotale
            Else
                ' Other divisor types give Nothing. Every caller checks for that before AddRange.
                Return Nothing
            End If

        End If

    End Function

    ''' <summary>
    ''' The tolerance is in the same unit as the quotes. Every comparison uses a strict less-than,
    ''' so a deviation of exactly 0.25 is still corrected.
    ''' </summary>
    Friend Shared Function getTolleranza() As Decimal
        Return 0.25
    End Function


    ''' <summary>
    ''' Splits the ordered bottom-to-top list into sections bounded by absolute quotes and optimizes
    ''' each section on its own. definisciQuoteInizialiNominali must run first, because the
    ''' splitting reads the absolute flags it sets: the first item gets absolute INF, the last gets
    ''' absolute SUP.
    ''' </summary>
    Private Sub eseguiOttimizzazione(items As List(Of ItemDaOttimizzare))
        'FASE SPECIALE
        'la prima misura e l'ultima, relative quindi al primo zoccolo Inferiore ed al traverso superiore
        'hanno le quote base, le quali possono essere specificate o derivate dalla lavorazione meccanica dell'ante
        'quindi la prima e l'ultima quota diventano automaticamente le quote assolute da osservare
        '
        'FASE 2 
        'DEFINISCE LE QUOTE INIZIALI NOMNALI DEGLI ELEMENTI
        Me.definisciQuoteInizialiNominali(items)

        'crea la lista degli items da ottimizzare
        'è possibile che a causa di quota assoluta sarà possibile ottimizzare 
        'gli elementi per SEZIONI      
        Dim itemsInOttimizzazione As New List(Of ItemDaOttimizzare)

        'FASE 2 
        'LANCIA LE OTTIMIZZAZIONI
        '
        For t As Integer = 0 To items.Count - 1

            Dim item As ItemDaOttimizzare = items(t)

            ' An item with absolute INF closes everything collected so far into one section, and
            ' that section is optimized before this item starts the next one. When nothing is
            ' pending, as with the first item, the item simply opens the first section.
            If item.isQuotaNominale_INF_Assoluta AndAlso itemsInOttimizzazione.Count > 0 Then
                'è una quota assoluta inferiore e sono stati precedentemente caricati item da ottimizzare:
                'IMPORTANTE
                'una quota assoluta inferiore in accoppiata ad una quota assoluta superiore è prevalente 
                'rispetto ad una qualsiasi ottimizzazione in corso 
                'occorre pertanto ottimizzare le misure precedenti!

                'prima di terminare il ciclo di ottimizzazione antecedente
                'inserisce l'elemento precedente come quota assoluta
                'in quanto ,per definizione, deve essere presente un elemento precedente con quota assoluta
                'ossia un elemento con quota SUP
                'se la quota SUP non è stata ancora impostata oppure non è stata mantenuta,
                'essa verrà adesso impostatarispetto alla quota INF
                itemsInOttimizzazione(itemsInOttimizzazione.Count - 1).isQuotaNominale_SUP_Assoluta = True
                ' If the closing item has no SUP yet, it is placed at this item's INF plus this
                ' item's overlap. INF 1000 with an overlap of 20 puts the previous SUP at 1020. A
                ' Nothing operand makes the nullable sum Nothing, and the SUP stays unset.
                If Not itemsInOttimizzazione(itemsInOttimizzazione.Count - 1).quotaNominale_SUP.HasValue Then itemsInOttimizzazione(itemsInOttimizzazione.Count - 1).quotaNominale_SUP = item.quotaNominale_INF + item.sormontoDaElementoPrecedente

                'ora svolge l'ottimizzazione dell'intero gruppo di elementi precedenti
                Me.ottimizzaItems(itemsInOttimizzazione)
                'azzera la lista e inizia con l'elemento corrente
                itemsInOttimizzazione.Clear()
                itemsInOttimizzazione.Add(item)

            Else
                'aggiunge l'elemento alla lista da ottimizzare
                itemsInOttimizzazione.Add(item)
            End If

            'per controllare 
            If item.isQuotaNominale_SUP_Assoluta Then
                'è stata rilevata una quota assoluta SUP
                'AL PROSSIMO ELEMENTO IMPONE UNA QUOTA ASSOLUTA INF,SE NON DEFINITA
                'AGISCE QUINDI COME ELEMENTO PRECEDENTE DI CONTROLLO PER I CALCOLI SUCCESSIVI 
                'RELATIVI ALL'OTTIMIZZAZIONE SIA DELL'ELEMENTO PRECEDENTE (AGENDO SULLA QUOTA INFERIORE)
                'SIA PER INIZIARE UNA NUOVA SERIE DI ELEMENTI AL SUPERAMENTO DELLA QUOTA INF
                If t < items.Count - 1 Then
                    'note
                    'questa operazione, semplice ma apparentemente "nascosta"
                    'assicura la stabilità e coerenza del codice di ottimizzazione
                    'in quanto crea su questo item successivo l'equivalente rapporto esistente tra questo
                    'item e quello precedente
                    items(t + 1).isQuotaNominale_INF_Assoluta = True
                    ' The next item is forced to absolute INF so that it opens a new section. If
                    ' its INF is unset, it is taken from this item's SUP less the next item's
                    ' overlap value.
                    If Not items(t + 1).quotaNominale_INF.HasValue Then items(t + 1).quotaNominale_INF = item.quotaNominale_SUP - items(t + 1).sormontoDaElementoPrecedente
                End If

                'effettua le ottimizzazioni con i dati 
                ottimizzaItems(itemsInOttimizzazione)
                'esce dal loop TERMINANDO l'ottimizzazione in corso
                itemsInOttimizzazione.Clear()
            End If


        Next

    End Sub


    ''' <summary>
    ''' Fills the nominal data, the absolute flags and the overlap of every item before any section
    ''' is formed. Final quotes already set while the list was built are kept as they are.
    ''' </summary>
    Private Sub definisciQuoteInizialiNominali(items As List(Of ItemDaOttimizzare))
        'Mediante lo zoccolo iniziale e la traversa superiore provvede a fissare le quote assolute
        '
        Dim QNOM_SUP As Decimal? = 0
        For t As Integer = 0 To items.Count - 1

            Dim item As ItemDaOttimizzare = items(t)

            If utility.IsNothing(item.serItem) Then
                'nessun item associato 
                '(per esempio, riempimento con traverso singolo senza zoccoli. Quindi non vi sono 
                'misure da ottimizzare)
                item.isElementoConAltezzaLibera = True
                ' After a free item the previous top is unknown, so the next item gets an overlap
                ' of 0.
                QNOM_SUP = Nothing
                Continue For
            End If

            'fissa le quote assolute base replicando le ultime quote effettive
            'poichè saranno queste che ,seppur modificate,
            'saranno da considerare in quanto tali
            If t = 0 Then
                'il primo item
                item.quotaNominale_INF = item.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                'inoltre,
                'trattandosi di uno zoccolo inferiore,
                'ne stabilisce la quota assoluta inferiore
                item.isQuotaNominale_INF_Assoluta = True
                item.quotaFinale_INF = item.quotaNominale_INF
            End If
            If t = items.Count - 1 Then
                'l'ultimo item coincide concettualmente con quello precedente solo che 
                'tratta della traversa superiore
                '
                item.quotaNominale_SUP = item.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX
                'inoltre
                'trattandosi della traversa superiore, in pieno accordo con lo zoccolo inferiore,
                'ne stabilisce la quota assoluta superiore
                item.isQuotaNominale_SUP_Assoluta = True
                item.quotaFinale_SUP = item.quotaNominale_SUP

            End If

            'definisce lo scostamento dall'elemento superiore per determinare la quota superiore nominale
            If QNOM_SUP.HasValue Then
                ' Previous top 1020 and this bottom 1000 give an overlap of 20. A negative value
                ' means a gap between the two elements.
                item.sormontoDaElementoPrecedente = QNOM_SUP.Value - item.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
            Else
                item.sormontoDaElementoPrecedente = 0
            End If

            'modifica per misure in c/luce 20240706
            'appurato che è un divisore ,ne verifica la possibilità di 
            'ottimizzazione per SEZIONE o per QUOTA ASSOLUTA
            If TypeOf (item.serItem) Is Divisore Then
                Dim divisore As Divisore = item.serItem
                If divisore.isRichiestaOttimizzazioneSezione Then
                    item.setSezioneNominale(divisore.getParametro_SezioneNominale)
                Else
                    item.setSezioneNominale(divisore.getSezione)
                End If
                item.quotaNominale_INF = divisore.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                item.quotaNominale_SUP = divisore.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX
                ' Only Inferiore and Superiore make a divisor absolute. Any other quote type
                ' leaves both flags false even with hasQuotaAssoluta.
                If divisore.hasQuotaAssoluta Then
                    If divisore.getTipoQuota = SerramentoTYPE.TipoQuota.Inferiore Then
                        item.isQuotaNominale_INF_Assoluta = True
                        item.quotaFinale_INF = divisore.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                    End If
                    If divisore.getTipoQuota = SerramentoTYPE.TipoQuota.Superiore Then
                        item.isQuotaNominale_SUP_Assoluta = True
                        item.quotaFinale_SUP = divisore.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX
                    End If

                End If


            End If

            'utilizzo futuro per codice ottimizzazione
            If TypeOf (item.serItem) Is Pannello Then
                Dim pannello As Pannello = item.serItem
                ' A panel without discretized measures is free height. A section containing one
                ' skips the step loop entirely.
                If Not pannello.isPannelloConMisureDiscretizzate Then
                    'NON è un pannello con misure discretizzate:
                    'la sua altezza è libera e non richiede ottimizzazione
                    item.isElementoConAltezzaLibera = True
                    pannello.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                Else
                    ' Both branches mark the panel as to be optimized. They differ only in where
                    ' the starting slat count comes from: the count fitting the nominal pitch, or
                    ' the stored count.
                    If pannello.isRichiestaOttimizzazioneStecche Then
                        'misure a quantità disperse!
                        item.setNumeroSteccheConDatiNominali(pannello.getNumeroSteccheConPassoNominale)
                        item.setPassoNominale(pannello.getParametroStecche_PassoNominale)

                        pannello.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.daOttimizzare
                    Else
                        'NON richiesta ottimizzazione stecche per passo variabile(quindi con passo intergo!)
                        item.setNumeroSteccheConDatiNominali(pannello.getStecche_Numero)
                        item.setPassoNominale(pannello.getParametroStecche_PassoNominale)

                        pannello.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.daOttimizzare
                    End If
                End If
            End If

            'modifica per misure in c/luce 20240706
            'appurato che è un affiancato ,ne verifica la possibilità di 
            'ottimizzazione per SEZIONE
            If TypeOf (item.serItem) Is Affiancato Then
                Dim affiancato As Affiancato = item.serItem
                If affiancato.isRichiestaOttimizzazioneSezione Then
                    item.setSezioneNominale(affiancato.getParametro_SezioneNominale)
                Else
                    item.setSezioneNominale(affiancato.getSezione)
                End If
                item.quotaNominale_INF = affiancato.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                item.quotaNominale_SUP = affiancato.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX
            End If


            'aggiorna il contatore delle quotenominali  
            'per l'assegnazione della quota superiore al prossimo elemento
            QNOM_SUP = item.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX
        Next

    End Sub


    ''' <summary>
    ''' With a free element the difference is unloaded onto it in one pass. Otherwise steps repeat
    ''' while they return partial.
    ''' </summary>
    Private Function ottimizzaItems(items As List(Of ItemDaOttimizzare)) As esitoPassoDiOttimizzazione

        'FASE 1
        'verifica se ha a che fare con elementi a quote libere
        If esisteElementoConAltezzaLibera(items) Then
            'esiste 1 elemento ad altezza libera
            'la ottimizzazione risulta sostanzialmente automatica e facile,
            'in quanto si deve operare su 1 solo parametro variabile nel gruppo (l'elemento libero)
            'in tutti gli altri casi 
            'si hanno piu parametri di possibile ottimizzazione e parametri costanti

            'basta redistribuire lo spazio/errore sull'elemento ad altezza libera
            Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
            Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else

            'siamo in presenza di una ottimizzazione complessa
            'Lo scostamento potrebbe essere positivo o negativo:
            'IMPORTANTE: 
            '+ scostamento: il gruppo di elementi deve espandere lo spazio per occupare tutto lo spazio di riempimento INF-SUP previsto

            Dim contaLoopOttimizzazione As Integer = 1

Riparte_OttimizzazioneGruppi:

            Dim esito As OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione = Me.eseguiUnPassoDiOttimizzazione(items)
            If esito = OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneRiuscita Then
                Return esito

            ElseIf esito = OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneImpossibile OrElse contaLoopOttimizzazione > 10 Then
                Return esito

            Else
                'riparte con l'ottimizzazione degli elementi
                contaLoopOttimizzazione = contaLoopOttimizzazione + 1
                GoTo Riparte_OttimizzazioneGruppi
            End If


        End If

    End Function


    Private Function esisteElementoConAltezzaLibera(items As List(Of ItemDaOttimizzare)) As Boolean
        For Each i As ItemDaOttimizzare In items
            If i.isElementoConAltezzaLibera Then Return True
        Next

        Return False
    End Function


    ''' <summary>
    ''' A positive deviation is empty space the panels must fill; a negative one is excess to
    ''' contract. The phases run in a fixed order, and each successful phase rebuilds the final
    ''' quotes before returning.
    ''' </summary>
    Private Function eseguiUnPassoDiOttimizzazione(items As List(Of ItemDaOttimizzare)) As esitoPassoDiOttimizzazione

        Dim spazioDaContrarre As Decimal = 0

        'PASSO 1
        'VERIFICA LO SCOSTAMENTO
        'lo scostamento determina lo spazio disponibile o in eccesso
        'quindi spazio da aggiungere o da contrarre rispetto al dimensionamento attuale
        'dovuto_a_dimensionamento_non_ottimale_raggruppamento_di_elementi
        Dim scostamento As Decimal = Me.getScostamentoDaCorreggere(items)
        If Math.Abs(scostamento) < getTolleranza() Then
            'l'errore è inferiore alla tolleranza ammessa.
            'l'ottimizzazione è completata, riscostruisce la catena delle quote mediante l'elemento ad altezza libera  
            Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
            Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        End If

        'verifica quale è lo spazio recuperabile senza modificare le misure dei traversi
        'in pratica analizzeremo gli spazi con aggiunte delle stecche o senza 
        'contrazione/espansione del passo delle stecche mobili
        Dim esitoAnalisiOptimize As OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione = Me.eseguiAnalisi_OttimizzazioneMisure(items)

        'A - FASE 2
        '
        'verifica se può recuperare spazi operando sui pannelli
        'Occorre verificare se riempire con stecche/steccati oppure 
        'se riempire fino al massimo con ottimizzazione del passo
        '
        If scostamento > 0 AndAlso scostamento >= esitoAnalisiOptimize.STECCHE_passo_attuale Then
            'vi è spazio su cui intervenire con il passo delle stecche 
            'per cui aggiunge le stecche mantenendo invariato il passo

                Dim itemConNuovoPassoDiStecche As ItemDaOttimizzare = esegui_Ottimizzazione_AggiungiElementoAlPannello(items)
                If Not utility.IsNothing(itemConNuovoPassoDiStecche) Then Return esitoPassoDiOttimizzazione.OttimizzazioneParziale

        End If


        'A.1 - FASE adozione "solo" passo STECCHE minimo o massimo (al di fuori della opzione aggiunta stecche)
        '
        'verifica se può recuperare spazi operando sui pannelli
        'Occorre verificare se riempire con stecche/steccati oppure 
        'se riempire fino al massimo con ottimizzazione del passi
        '
        If scostamento > 0 AndAlso esitoAnalisiOptimize.STECCHE_spazioRecuperabileInEspansione >= scostamento Then
            'vi è spazio su cui intervenire con il passo delle stecche 
            'per riempire lo spazio

            Dim esitoOttimizzazione As esitoPassoDiOttimizzazione = Me.esegui_Ottimizzazione_EspansionePassoSteccheMobili(esitoAnalisiOptimize, scostamento)
            'dovuto_a_dimensionamento_non_ottimale_raggruppamento_di_elementi
            ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
            Return esitoOttimizzazione
        End If

        'A.2 - FASE adozione "solo" passo STECCHE minimo o massimo (al di fuori della opzione aggiunta stecche)
        '
        'verifica se può recuperare spazi operando sui pannelli
        'Occorre verificare se riempire con stecche/steccati oppure 
        'se riempire fino al massimo con ottimizzazione del passi
        '
        If esitoAnalisiOptimize.STECCHE_spazioRecuperabileInContrazione >= (esitoAnalisiOptimize.STECCHE_passo_attuale - scostamento) Then
            'CONTRAZIONE SPazio fra le stecche per l'aggiunta di una stecca in più

            Dim ItemPannello_1 As ItemDaOttimizzare = esegui_Ottimizzazione_AggiungiElementoAlPannello(items)
            If Not utility.IsNothing(ItemPannello_1) Then

                'ricalcola gli spazi con aggiunta del nuovo item
                'si noti che esitoAnalisiOptimize.STECCHE_passo_attuale viene automaticamente incrementato
                'infatti ,per adozione numStecche + 1 , automaticamente il passo si riduce qualsiasi sia il tipo di calcolo
                esitoAnalisiOptimize = Me.eseguiAnalisi_OttimizzazioneMisure(items)


                'come strategia di adozione potremmo EXTRAPOLARE AUMENTANDO DI 1 i parametri di variazione INTERI
                ' e assumendo come parametro VARIABILE quello NON INTERO
                'ESEMPIO: variazione di stecche con passo NON INTEGER: 4 stecche passo 28.33 cm
                'adozione di 5 stecche, quindi con passo inizialmente 28.33 cm + 0.33 cm in totale
                '
                'resta da definire quale dei due:
                'o i parametrI INTEGER o quello non INTEGER
                'Dovrebbe essere piu pratico che sia il parametro non INTERO a variare 
                ' (soprattutto ai fini della lavorazione, visto che sui parametri interi non si possono adottare
                'dimensioni "spezzate" pur essendo un'eventualità da prendere in seria considerazione

                'ci troviamo quindi ad avere un eccesso e dobbiamo contrarre "un passo" preparando 
                'per l'inserimento 1 nuova stecca, quindi in sostanza operiamo già 
                'IMPORTANTE CONTRAZIONE DEL PASSO PARAMETRO VARIABILE FRATTO
                'il nuovo spazio sarà quindi
                'spazioNecessarioPerNuovaStecca(fittizzio) + EccessoAttuale(scostamento)
                spazioDaContrarre = ItemPannello_1.passo_ConsiderandoStatoAttualeDiOttimizzazione - scostamento
                ' Pitch of the panel that got the slat, minus the deviation measured before the
                ' slat was added.
                Dim esitoOttimizzazione As esitoPassoDiOttimizzazione = Me.esegui_Ottimizzazione_ContrazionePassoSteccheMobili(esitoAnalisiOptimize, spazioDaContrarre)
                'dovuto_a_dimensionamento_non_ottimale_raggruppamento_di_elementi
                ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoOttimizzazione

            End If
        End If


        'B - FASE 3
        '
        'CONTRAZIONE PASSO STECCHE:
        'avendo tenuto conto della possibilità di aggiungere una stecca ed EVENTUALMENTE AL MASSIMO TOLLERATO ESPANDERE 
        'in caso di necessità, ora verifichiamo se eventualmente è adottabile un'automatismo di contrazione del passo delle stecche 
        'IMPORTANTE
        'le modifiche infatti SUI PANNELLI saranno sempre nette:
        'o diminuzione o aggiunta delle stecche.
        'per quanto riguarda i pannelli è impensabile creare grossi spazi di eccesso,
        'mentre è importante prima di toccare i traversi, valutare se il miglior modo di ottimizzare le proporzioni sia in quella 
        'di riempire uno spazio aggiungendo o togliendo una stecca DENAURALIZZANDO ogni misura,
        'o laddove CONVENIENTE, agire mediante contrazione ed espansione dello spazio allocato dai vari pannelli



Verifica_SE_Convenga_Riequilibrare_Pannello:
        ' The space to contract if one slat were added. With pitch 30 and gap 10 this is 20.
        Dim amountSteccheUpgraded As Decimal = esitoAnalisiOptimize.STECCHE_passo_attuale - scostamento
        Dim attuazioneOttimizzazione As OttimizzatoreMisure_PrimaVersione_x_Zenterio.opzioneTipoOttimizzazione

        ' Both capacities are also 0 when no panel has a variable pitch with pitch optimization
        ' requested.
        If esitoAnalisiOptimize.STECCHE_spazioRecuperabileInContrazione = 0 AndAlso esitoAnalisiOptimize.STECCHE_spazioRecuperabileInEspansione = 0 Then
            If scostamento > 0 Then
                'decidere se conviene espandere o contrarre il passo stecche rispetto all'incremento dell'eccesso
                'sappiamo comunque che NON vi è spazio per stecche variabili
                'SE SOMMARO <> 0 ALLORA ESPANDIAMO PER UN SOMMARIO RECUPERO(Creazione spazio eccesso)
                'poichè di quest'ultimo ce ne occuperemo nella ridistribuzione sui traversi se ve ne fosse necessità
                attuazioneOttimizzazione = OpzioneTipoOttimizzazione.ESPANSIONE
            Else
                'SE SOMMARO <>0 ALLORA CONTRAZIONE SOMMARIA PER RECUPERO
                attuazioneOttimizzazione = OpzioneTipoOttimizzazione.CONTRAZIONE
            End If

        ElseIf amountSteccheUpgraded < scostamento Then
            'verifichiamo quale spazio risulta più conveniente 
            'per redistribuire/allocare il nuovo spazio da gestire
            'sia in valore dell'eccesso da gestire, che in ottica di contrazione/espansione delle stecche
            'questo per non alterare le funzionalità  e la logica 
            'di contrazione/espansione di passo
            If esitoAnalisiOptimize.TRAVERSI_spazioRecuperabileInContrazione >= amountSteccheUpgraded Then
                'il limite sarà la contrazione dei traversi fino al limite di recupero spazi
                attuazioneOttimizzazione = OpzioneTipoOttimizzazione.CONTRAZIONE
            ElseIf esitoAnalisiOptimize.TRAVERSI_spazioRecuperabileInEspansione >= scostamento Then
                attuazioneOttimizzazione = OpzioneTipoOttimizzazione.ESPANSIONE
            Else
                attuazioneOttimizzazione = OpzioneTipoOttimizzazione.CONTRAZIONE
            End If

        ElseIf scostamento > 0 AndAlso esitoAnalisiOptimize.TRAVERSI_spazioRecuperabileInEspansione >= scostamento Then
            attuazioneOttimizzazione = OpzioneTipoOttimizzazione.ESPANSIONE
        ElseIf esitoAnalisiOptimize.TRAVERSI_spazioRecuperabileInContrazione >= amountSteccheUpgraded Then
            attuazioneOttimizzazione = OpzioneTipoOttimizzazione.CONTRAZIONE
        Else
            attuazioneOttimizzazione = OpzioneTipoOttimizzazione.ESPANSIONE
        End If

        'effettua le ottimizzazioni in base all'opzione adottata per la contrazione/espansione delle stecche
        If esitoAnalisiOptimize.STECCHE_spazioRecuperabileInContrazione = 0 AndAlso esitoAnalisiOptimize.STECCHE_spazioRecuperabileInEspansione = 0 Then
            'nessuno spazio recuperabile sulle stecche:
            'l'eventuale eccesso sarà da contrarre sui traversi
            If scostamento < 0 Then spazioDaContrarre = -scostamento

        ElseIf attuazioneOttimizzazione = OpzioneTipoOttimizzazione.ESPANSIONE Then
            'ESPANSIONE
            '
            'Qualsiasi sia lo spazio ,anche se superiore allo spazio di espansione della stecca,
            'per ora non adottiamo la soluzione di aggiungere una nuova stecca, in quanto questa in ottica di "morbidezza"
            'comporterebbe un calo delle sezioni per il recupero degli spazi e quindi una situazione evidentemente peggiorativa 
            'in termini di qualità del prodotto

            Dim esitoOttimizzazione As esitoPassoDiOttimizzazione = Me.esegui_Ottimizzazione_EspansionePassoSteccheMobili(esitoAnalisiOptimize, scostamento)
            ' Re-measured after the expansion, so the checks below and the traversi phase work on
            ' the residual gap.
            scostamento = Me.getScostamentoDaCorreggere(items)

            ' PUNTO 1
            If Math.Abs(scostamento) < getTolleranza() Then
                'l'errore è inferiore alla tolleranza ammessa.
                'l'ottimizzazione è completata, riscostruisce la catena delle quote mediante l'elemento ad altezza libera  
                Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
            End If
            If scostamento < 0 Then
                ' Expansion must never overshoot into excess. A negative residual stops the whole
                ' optimization.
                Throw New Exception("Errore in fase di espansione degli elementi: riscontrato un riempimento per eccesso!")
            End If

        ElseIf attuazioneOttimizzazione = OpzioneTipoOttimizzazione.CONTRAZIONE Then
            'CONTRAZIONE passo
            '
            'si tenta l'aggiunta di una nuova stecca contraendo il passo delle stecche mobili

            Dim ItemPannello_Add As ItemDaOttimizzare = esegui_Ottimizzazione_AggiungiElementoAlPannello(items)
            If Not utility.IsNothing(ItemPannello_Add) Then
                'ricalcola gli spazi con aggiunta del nuovo item
                'si noti che esitoAnalisiOptimize.STECCHE_passo_attuale viene automaticamente incrementato
                'infatti ,per adozione numStecche + 1, automaticamente il passo si riduce qualsiasi sia il tipo di calcolo
                esitoAnalisiOptimize = Me.eseguiAnalisi_OttimizzazioneMisure(items)
                ' If no panel can take a slat, this block is skipped, and spazioDaContrarre keeps
                ' any value set in the phases above.
                spazioDaContrarre = ItemPannello_Add.passo_ConsiderandoStatoAttualeDiOttimizzazione - scostamento
                Me.esegui_Ottimizzazione_ContrazionePassoSteccheMobili(esitoAnalisiOptimize, spazioDaContrarre)
            End If

            'verifichiamo se al di fuori dell'aggiunta della stecca lo spazio da contrarre è negativo
            'e quindi lo spazio finale positivo e da espandere
            '
            'ATTENZIONE
            'IN TERMINI DI QUALITA DI PRODOTTO SAREBBE PEGGIORATIVO PER DIMINUZIONE DELLE SEZIONI DEI TRAVERSI E 
            'BRUSCA DIMINUZIONE DEL PASSO STECCHE
            '
            'Ma operativamente meglio di nulla
            Dim scostamentoResiduo As Decimal = Me.getScostamentoDaCorreggere(items)
            ' After the contraction the residual must be zero or excess. Empty space here stops
            ' the whole optimization.
            If scostamentoResiduo > 0 Then
                'lo spazio recuperabile sarà esclusivamente dall'operazione sui traversi
                'i quali, a priori, dovrebbero AUMENTARE SENSIBILMENTE  IN PROPORZIONE rispetto ai casi diversi
                'impossbile gestire spazio negativo : LO SCOSTAMENTO che si riverserà totalmente sul traverso
                '                                     è in eccesso ,quindi:in termini SEZIONI DEI TRAVERSI,
                '                                     SE CONTRAZIONE DELLE STECCHE  ad uno step = Contrazione delle sezioni
                '                                     di tutti i traversi
                '
                Throw New Exception("Errore in fase di contrazione degli elementi, con l'aggiunta di un nuovo elemento: riscontrato spazio vuoto anzichè in eccesso e da contrarre!")
            End If

            'lo scostamento residuo non è positivo: l'eventuale eccesso
            'diventa lo spazio da contrarre sui traversi

            spazioDaContrarre = scostamentoResiduo * -1
            If Math.Abs(spazioDaContrarre) < getTolleranza() Then
                'l'errore è inferiore alla tolleranza ammessa.
                'l'ottimizzazione è completata, riscostruisce la catena delle quote mediante l'elemento ad altezza libera  
                Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
            End If


        End If
        '

        'C - FASE 4
        'OTTIMIZZA I TRAVERSI
        'Operiamo con la ridistribuzione degli spazi sui traversi nella misura 
        'dello scostamento attuale
        'i traversi saranno tendenzialmente senza variazione alcuna di sezione prevista.
        'in sezione e quindi occorre lavorare con LO SCOSTAMENTO RESIDUO solo per la parte di misure non libere

        If attuazioneOttimizzazione = OpzioneTipoOttimizzazione.ESPANSIONE AndAlso scostamento > 0 AndAlso esitoAnalisiOptimize.TRAVERSI_spazioRecuperabileInEspansione > 0 Then
            'TRAVERSI in sviluppo
            'verifica se lo spazio residuo da riempire è compatibile con le quote di 
            'sezione massima e sez minima dei traversi
            If esegui_Ottimizzazione_AumentaSezioneTraversi(esitoAnalisiOptimize, scostamento) = esitoPassoDiOttimizzazione.OttimizzazioneRiuscita Then
                'lo scostamento è andato a buon fine ed è stato completamente riempito (o svuotato se c'è eccesso)
                'si torna alla procedura originale del metodo

                'ricalcola gli spazi con aggiunta del nuovo item e del conseguente nuovo spazio
                Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
            End If

            scostamento = Me.getScostamentoDaCorreggere(items)
            If Math.Abs(scostamento) < getTolleranza() Then
                'l'errore è inferiore alla tolleranza ammessa.
                'l'ottimizzazione è completata, riscostruisce la catena delle quote mediante l'elemento ad altezza libera  
                Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
            End If
            'AVVISO
            'qui arrivo solo se lo spazio non è completamente riempibile per l'espansione/contrazione di pannelli/steccati
            'e dei traversi per sez min/max, ,ma risulta ancora necessario
            'un riempimento/svuotamento che altera la relazione delle quote Nominali a quelle di stato optimize
            Return esitoPassoDiOttimizzazione.OttimizzazioneImpossibile


        ElseIf attuazioneOttimizzazione = OpzioneTipoOttimizzazione.CONTRAZIONE AndAlso spazioDaContrarre > 0 AndAlso esitoAnalisiOptimize.TRAVERSI_spazioRecuperabileInContrazione > 0 Then

            'verifica se lo spazio residuo da contrarre è compatibile con le quote di 
            'sezione massima e sez minima dei traversi
            If esegui_Ottimizzazione_DiminuisciSezioneTraversi(esitoAnalisiOptimize, spazioDaContrarre) = esitoPassoDiOttimizzazione.OttimizzazioneRiuscita Then
                'lo scostamento è andato a buon fine ed è stato completamente riempito (o svuotato se c'è eccesso)
                'si torna alla procedura originale del metodo

                'ricalcola gli spazi con aggiunta del nuovo item e del conseguente nuovo spazio
                Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
            End If

            scostamento = Me.getScostamentoDaCorreggere(items)
            If Math.Abs(scostamento) < getTolleranza() Then
                'l'errore è inferiore alla tolleranza ammessa.
                'l'ottimizzazione è completata, riscostruisce la catena delle quote mediante l'elemento ad altezza libera  
                Me.ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items)
                Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
            End If
            'AVVISO
            'qui arrivo solo se lo spazio non è completamente riempibile per l'espansione/contrazione di pannelli/steccati
            'e dei traversi per sez min/max, ,ma risulta ancora necessario
            'un riempimento/svuotamento che altera la relazione delle quote Nominali a quelle di stato optimize
            Return esitoPassoDiOttimizzazione.OttimizzazioneImpossibile

        Else
            ' The chosen direction has no traversi capacity or no amount left to move.
            Return esitoPassoDiOttimizzazione.OttimizzazioneImpossibile
        End If


    End Function

    ''' <summary>
    ''' Sums, over discretized panels only, the border height minus the height built from the
    ''' current slat count and pitch. Positive means space to fill.
    ''' </summary>
    Private Function getScostamentoDaCorreggere(items As List(Of ItemDaOttimizzare)) As Decimal
        Dim scostamento As Decimal = 0
        For t As Integer = 0 To items.Count - 1
            Dim item As OttimizzatoreMisure_PrimaVersione_x_Zenterio.ItemDaOttimizzare = items(t)

            If TypeOf item.serItem Is Pannello Then
                Dim pannello As Pannello = CType(item.serItem, Pannello)
                If pannello.isPannelloConMisureDiscretizzate Then
                    'è un pannello o steccato dove lo scostamento è facilmente ottimizzabile
                    'la differenza tra l'altezza attuale e quella calcolata sarà applicabile su tutti 
                    'gli elementi per altezze libere
                    Dim scostamentoPannello_attuale As Decimal = pannello.getHBordo_su_LatoBasso - pannello.getHConsiderandoStecche(item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione, item.passo_ConsiderandoStatoAttualeDiOttimizzazione)
                    'è stato rilevato ,a volte,
                    'uno scarto di 1-2 millesimi in difetto (verosimilmente causa troncamento nel calcolo delle steccate incrociate )
                    'poichè interpreto il valore dello scostamento negativo come "altezza/lunghezza in eccesso"
                    'quando si supera la tolleranza a favore del "superamento della misua nominale del pannello"
                    'qualora presente io assegno il valore in negativo
                    'al solo scopo,in questo caso, di l'altezza totale del pannello non risulterebbe completa 
                    'con l'elemento disegnato o in stampa. 
                    scostamentoPannello_attuale = Math.Round(scostamentoPannello_attuale, 2)
                    ' Per-panel deviations under the tolerance are zeroed before summing. Small
                    ' rounding remainders on several panels therefore cannot add up to a deviation
                    ' that looks real.
                    If Math.Abs(scostamentoPannello_attuale) < getTolleranza() Then
                        'non vi è scostamento poichè è all'interno della tolleranza
                        scostamentoPannello_attuale = 0
                    End If
                    scostamento = scostamento + scostamentoPannello_attuale

                End If
            End If

        Next

        Return scostamento
    End Function

    ''' <summary>
    ''' Only the first panel with a variable pitch and slat optimization requested gets the slat.
    ''' Its count changes in place and its pitch is left as it is. Nothing means no panel qualified.
    ''' </summary>
    Private Function esegui_Ottimizzazione_AggiungiElementoAlPannello(items As List(Of ItemDaOttimizzare)) As ItemDaOttimizzare
        'Cicla tra gli elementi per individuare il primo elemento che senza trovarsi in condizione di passo fisso
        '(come steccati o pannelli con 1 stecca singola o pannelli che sono diventati con 1 sola stecca), 
        'reperisce un elemento
        '
        'aggiunge 1 stecca  riferisce al gestore di ottimizzazione ,l'effettiva adozione
        '
        For Each it As ItemDaOttimizzare In items
            If TypeOf it.serItem Is Pannello Then
                Dim pannello As Pannello = it.serItem
                If pannello.hasSteccheConPassoVariabile AndAlso pannello.isRichiestaOttimizzazioneStecche Then
                    'vi è un'elemento che può essere adottato per variazione stecche,
                    'quindi aggiunge una stecca che per adozione ACCORPERA' L'ECCESSO RESIDUA ALLA STECCA AGGIUNTA
                    it.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione += 1
                    Return it
                End If
            End If
        Next


        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the capacities for the current state. The slat capacity counts only panels with
    ''' pitch optimization requested, which is a different flag from the one checked when adding a
    ''' slat.
    ''' </summary>
    Private Function eseguiAnalisi_OttimizzazioneMisure(items As List(Of ItemDaOttimizzare)) As OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione
        Dim ritorno As New OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione

        Dim PASSO_cur As Decimal
        Dim PASSO_old As Decimal

        For t As Integer = 0 To items.Count - 1
            Dim item As ItemDaOttimizzare = items(t)

            If TypeOf item.serItem Is Pannello Then

                Dim pannelloOttimizzare As New OttimizzatoreMisure_PrimaVersione_x_Zenterio.pannelloPerOttimizzazionePassoStecche
                pannelloOttimizzare.oItem = item
                pannelloOttimizzare.pannello = CType(item.serItem, Pannello)

                If pannelloOttimizzare.pannello.hasSteccheConPassoVariabile AndAlso pannelloOttimizzare.pannello.isRichiestaOttimizzazionePassoStecche Then
                    'è un pannello che consente di variare il passo delle stecche entro certi limiti 
                    ritorno.listaPannelliDaOttimizzare.Add(pannelloOttimizzare)

                    pannelloOttimizzare.passo_attuale = pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione
                    pannelloOttimizzare.passo_max = pannelloOttimizzare.pannello.getParametroStecche_PassoMax
                    pannelloOttimizzare.passo_min = pannelloOttimizzare.pannello.getParametroStecche_PassoMin
                    pannelloOttimizzare.numero_stecche = pannelloOttimizzare.oItem.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione
                    ' A pitch of 0 counts as not yet set. The first variable panel's pitch is the
                    ' reference, and a fixed panel's pitch is used only when no variable panel
                    ' sets one.
                    If PASSO_cur = 0 Then
                        PASSO_cur = pannelloOttimizzare.passo_attuale
                    End If
                    'nulla vieta ci siano piu pannelli a passo variabile (purchè lo stesso spazio sia
                    'condiviso da piu parti.
                    'In caso di necessità,NON SI PUO ADOTTARE UN MEDESIMO SPAZIO PER SOLUZIONI DIVERSE
                    'IMMAGINARE IL FAKKO ELICOIDALE con passo 4cm contro 3 e 4, per il lato a vista risulterebbe ben differente!

                    '-- 20240901
                    'lo spazio recuperabile in espansione sarà ottenuto 
                    'espandendo verso il passo massimo mentre lo spazio recuperabile in contrazione sarà calcolato
                    'considerando il passo minimo permesso

                    ritorno.STECCHE_spazioRecuperabileInEspansione = ritorno.STECCHE_spazioRecuperabileInEspansione + pannelloOttimizzare.getSpazioRecuperabileInEspansione
                    ritorno.STECCHE_spazioRecuperabileInContrazione = ritorno.STECCHE_spazioRecuperabileInContrazione + pannelloOttimizzare.getSpazioRecuperabileInContrazione

                Else
                    'NON è un pannello che consente la modifica del passo stecche
                    'utilizza il passo come riferimento qualora non vi siano pannelli variabili per calcolare lo spazio rimanente con MISURE FISSE
                    ' per riallocare lo spazio eventualment trovato
                    'memorizza il nuovo passo attuale calcolato
                    pannelloOttimizzare.passo_attuale = pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione
                    If PASSO_old = 0 Then
                        PASSO_old = pannelloOttimizzare.passo_attuale
                    End If

                End If

            ElseIf TypeOf item.serItem Is Affiancato OrElse TypeOf item.serItem Is Divisore Then
                'verifica se l'affiancato è un elemento a quote assolute o può essere manipolato mediante 
                'espansione o contrazione del traverso


                'verifica se occorre calcolare lo spazio recuperabile in RIEPILOGO ALTEZZA TRAVERSO
                Dim traversoOttimizzanteSezione As New OttimizzatoreMisure_PrimaVersione_x_Zenterio.traversoPerOttimizzazioneSezione
                traversoOttimizzanteSezione.oItem = item
                If traversoOttimizzanteSezione.isRichiestaOttimizzazioneSezione Then
                    ' For affiancati and divisori this is the current working section, so it
                    ' always has a value here.
                    traversoOttimizzanteSezione.sezione_attuale = item.getAltezzaOttimizzata
                    ritorno.TRAVERSI_spazioRecuperabileInEspansione = ritorno.TRAVERSI_spazioRecuperabileInEspansione + traversoOttimizzanteSezione.getSpazioRecuperabileInEspansione
                    ritorno.TRAVERSI_spazioRecuperabileInContrazione = ritorno.TRAVERSI_spazioRecuperabileInContrazione + traversoOttimizzanteSezione.getSpazioRecuperabileInContrazione
                    ritorno.listaTraversiDaOttimizzare.Add(traversoOttimizzanteSezione)
                End If


            End If

        Next

        ritorno.STECCHE_passo_attuale = PASSO_cur
        ' Stays 0 when the list holds no panel at all.
        If ritorno.STECCHE_passo_attuale = 0 Then
            ritorno.STECCHE_passo_attuale = PASSO_old
        End If

        Return ritorno
    End Function

    ''' <summary>
    ''' Moves every variable panel's pitch toward its maximum by the same fraction of the way,
    ''' chosen so that the total expansion matches the requested space.
    ''' </summary>
    Private Function esegui_Ottimizzazione_EspansionePassoSteccheMobili(esitoAnalisiOttimizzazioneStecche As OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione, spazioPannelliDaRiempire As Decimal) As OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione
        'MODIFICANDO IL PASSO DELLE STECCHE
        'ESPANDE LE STECCHE O PANNELLI inglobando lo spazio da riempire 
        'l'ottimizzazione è una PROPORZIONE tra le parti incidendo "gradatamente" SULLO STATO DEGLI ITEM con possibili 
        'vistose discrepanze rispetto alle quote nominali degli item
        '
        'Potrebbe infatti albergare la soluzione con un'operazione di espansione del passo rispetto al max ammesso
        'e l'aggiunta di una stecca
        'in questo caso lo spazio rimasto per errore di ottimizzazione sarà ottimizzato mediante la correzione degli spazi sui traversi
        '
        Dim variazioneStepOttimizzazione As Decimal
        If esitoAnalisiOttimizzazioneStecche.STECCHE_spazioRecuperabileInEspansione > spazioPannelliDaRiempire Then
            ' Capacity 10 and space 4 give 0.4. A pitch of 30 with maximum 32 becomes 30 + 2 × 0.4
            ' = 30.8.
            variazioneStepOttimizzazione = spazioPannelliDaRiempire / esitoAnalisiOttimizzazioneStecche.STECCHE_spazioRecuperabileInEspansione
        Else
            variazioneStepOttimizzazione = 1
        End If

        For Each pannelloOttimizzare As OttimizzatoreMisure_PrimaVersione_x_Zenterio.pannelloPerOttimizzazionePassoStecche In esitoAnalisiOttimizzazioneStecche.listaPannelliDaOttimizzare
            If variazioneStepOttimizzazione = 1 Then
                'variazione con espansione massima dei pannelli variabili senza aggiunta di nessuna stecca
                pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione = pannelloOttimizzare.passo_max
            Else
                'VARIAZIONE PARZIALE del parametro del passo variabile
                '
                'partiamo dal passo attuale e lo avviciniamo al passo massimo
                'in proporzione allo spazio da riempire
                pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione = pannelloOttimizzare.passo_attuale + ((pannelloOttimizzare.passo_max - pannelloOttimizzare.passo_attuale) * variazioneStepOttimizzazione)
                pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione = Math.Round(pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione, 4)
            End If

        Next

        ' Capacity equal to the space counts as fully filled. Less capacity leaves every pitch at
        ' its maximum and returns partial.
        If esitoAnalisiOttimizzazioneStecche.STECCHE_spazioRecuperabileInEspansione >= spazioPannelliDaRiempire Then
            'è stato riempito completamente lo spazio in eccesso

            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneParziale
        End If

    End Function

    Private Function esegui_Ottimizzazione_ContrazionePassoSteccheMobili(esitoAnalisiOttimizzazioneStecche As OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione, spazioDaContrarre As Decimal) As OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione


        'MODIFICANDO IL PASSO DELLE STECCHE
        'CONTRAE i PASSI DELLE STECCHE inglobando lo spazio da contrarre, quindi restringendone l'accoppiamento tra gli elementi
        'l'ottimizzazione è una PROPORZIONE tra le parti incidendo "gradatamente" SULLO STATO DEGLI ITEM con possibili 
        'vistose discrepanze rispetto alle quote nominali degli item

        Dim variazioneStepOttimizzazione As Decimal
        ' The sign is dropped, so a negative amount is contracted the same as a positive one.
        Dim spazioDaContrarre_ASSOLUTO As Decimal = Math.Abs(spazioDaContrarre)
        If esitoAnalisiOttimizzazioneStecche.STECCHE_spazioRecuperabileInContrazione > spazioDaContrarre_ASSOLUTO Then
            variazioneStepOttimizzazione = spazioDaContrarre_ASSOLUTO / esitoAnalisiOttimizzazioneStecche.STECCHE_spazioRecuperabileInContrazione
        Else
            variazioneStepOttimizzazione = 1
        End If

        For Each pannelloOttimizzare As OttimizzatoreMisure_PrimaVersione_x_Zenterio.pannelloPerOttimizzazionePassoStecche In esitoAnalisiOttimizzazioneStecche.listaPannelliDaOttimizzare
            If variazioneStepOttimizzazione = 1 Then
                'variazione con contrazione massima dei pannelli variabili senza aggiunta di nessuna stecca
                pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione = pannelloOttimizzare.passo_min
            Else
                'VARIAZIONE PARZIALE del parametro del passo variabile
                '
                'partiamo dal passo attuale e lo avviciniamo al passo minimo
                'in proporzione allo spazio da contrarre
                pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione = pannelloOttimizzare.passo_attuale + ((pannelloOttimizzare.passo_min - pannelloOttimizzare.passo_attuale) * variazioneStepOttimizzazione)
                pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione = Math.Round(pannelloOttimizzare.oItem.passo_ConsiderandoStatoAttualeDiOttimizzazione, 4)
            End If

        Next
        'il numeratore passo_Step indica di  ricostruire quanto percentuale le dimensioni variabili
        'possono contribuire a modificare le misure complessive, differendo di fatto la correzione dei valori 
        'anche su ottimizzazioni ulteriori.

        If esitoAnalisiOttimizzazioneStecche.STECCHE_spazioRecuperabileInContrazione >= spazioDaContrarre_ASSOLUTO Then
            'è stato contratto completamente lo spazio in eccesso
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneParziale
        End If


    End Function

    ''' <summary>
    ''' Same proportional rule as for the pitches, applied to the traversi sections toward
    ''' getSezioneMax. Sections are rounded to 4 decimals.
    ''' </summary>
    Private Function esegui_Ottimizzazione_AumentaSezioneTraversi(esitoAnalisiOttimizzazioneTraversi As OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione, spazioDaRiempire As Decimal) As OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione

        Dim variazioneStepOttimizzazione As Decimal
        If esitoAnalisiOttimizzazioneTraversi.TRAVERSI_spazioRecuperabileInEspansione > spazioDaRiempire Then
            variazioneStepOttimizzazione = spazioDaRiempire / esitoAnalisiOttimizzazioneTraversi.TRAVERSI_spazioRecuperabileInEspansione
        Else
            variazioneStepOttimizzazione = 1
        End If


        For Each traversoOttimizzare As OttimizzatoreMisure_PrimaVersione_x_Zenterio.traversoPerOttimizzazioneSezione In esitoAnalisiOttimizzazioneTraversi.listaTraversiDaOttimizzare
            If variazioneStepOttimizzazione = 1 Then
                'variazione con sezione massima dei traversi
                traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione = traversoOttimizzare.oItem.getSezioneMax
            Else
                'VARIAZIONE PARZIALE della sezione
                '
                'partiamo dalla sezione attuale e la avviciniamo alla sezione massima
                'in proporzione allo spazio da riempire
                traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione = traversoOttimizzare.sezione_attuale + ((traversoOttimizzare.oItem.getSezioneMax - traversoOttimizzare.sezione_attuale) * variazioneStepOttimizzazione)
                traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione = Math.Round(traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione, 4)
            End If
        Next

        If esitoAnalisiOttimizzazioneTraversi.TRAVERSI_spazioRecuperabileInEspansione >= spazioDaRiempire Then
            'è stato riempito completamente lo spazio
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneParziale
        End If


    End Function

    ''' <summary>
    ''' Same proportional rule toward getSezioneMin. Here the amount is used as given, so a
    ''' non-positive value gives a fraction of 0 or below.
    ''' </summary>
    Private Function esegui_Ottimizzazione_DiminuisciSezioneTraversi(esitoAnalisiOttimizzazioneTraversi As OttimizzatoreMisure_PrimaVersione_x_Zenterio.EsitoAnalisiOttimizzazione, spazioDaContrarre As Decimal) As OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione

        Dim variazioneStepOttimizzazione As Decimal
        If esitoAnalisiOttimizzazioneTraversi.TRAVERSI_spazioRecuperabileInContrazione > spazioDaContrarre Then
            variazioneStepOttimizzazione = spazioDaContrarre / esitoAnalisiOttimizzazioneTraversi.TRAVERSI_spazioRecuperabileInContrazione
        Else
            variazioneStepOttimizzazione = 1
        End If


        For Each traversoOttimizzare As OttimizzatoreMisure_PrimaVersione_x_Zenterio.traversoPerOttimizzazioneSezione In esitoAnalisiOttimizzazioneTraversi.listaTraversiDaOttimizzare
            If variazioneStepOttimizzazione = 1 Then
                'variazione con sezione minima dei traversi
                traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione = traversoOttimizzare.oItem.getSezioneMin
            Else
                'VARIAZIONE PARZIALE della sezione
                '
                'partiamo dalla sezione attuale e la avviciniamo alla sezione minima
                'in proporzione allo spazio da contrarre
                traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione = traversoOttimizzare.sezione_attuale + ((traversoOttimizzare.oItem.getSezioneMin - traversoOttimizzare.sezione_attuale) * variazioneStepOttimizzazione)
                traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione = Math.Round(traversoOttimizzare.oItem.sezione_ConsiderandoStatoAttualeDiOttimizzazione, 4)
            End If
        Next

        If esitoAnalisiOttimizzazioneTraversi.TRAVERSI_spazioRecuperabileInContrazione >= spazioDaContrarre Then
            'è stato contratto completamente lo spazio in eccesso
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else
            Return OttimizzatoreMisure_PrimaVersione_x_Zenterio.esitoPassoDiOttimizzazione.OttimizzazioneParziale
        End If


    End Function


    ''' <summary>
    ''' Propagates final quotes from items that have them to neighbours that do not, using each
    ''' item's optimized height. Free-height items are never given quotes; they take up what is left
    ''' between their neighbours.
    ''' </summary>
    Private Sub ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(items As List(Of ItemDaOttimizzare))

        Dim riparte As Boolean = True
        Dim conta As Integer = 0
        Dim igl As Integer = 0

        'Deve distribuire gradatamente lo sforamento negli spazi assegnabili
        While riparte
            riparte = False

            'crea il motivo per l'uscita dal metodo evitando il Loop
            'a causa errore logico
            conta = conta + 1
            ' Each pass fixes at least one quote or proves nothing more can be fixed. More than 2n
            ' + 1 passes is treated as a loop and throws.
            If conta > items.Count * 2 + 1 Then
                conta = conta
                Throw New Exception("Errore durante il ciclo di ottimizzazione con elemento libero in altezza")
            End If

            For t As Integer = igl To items.Count - 1

                Dim item As ItemDaOttimizzare = items(t)
                If item.isElementoConAltezzaLibera Then
                    ' igl advances only across a contiguous run of settled items. Later passes
                    ' skip that prefix but rescan the item at igl itself.
                    If t = igl + 1 Then igl = t
                    Continue For
                End If

                If item.quotaFinale_INF.HasValue Then
                    If Not item.quotaFinale_SUP.HasValue Then
                        'possiamo calcolare immediatamente la quota SUP mediante la logica sommatoriale tra le quote
                        'di lavoro in quanto l'altezza ottimizzata è immodificabile sul ramo INF->SUP
                        item.quotaFinale_SUP = item.quotaFinale_INF + item.getAltezzaOttimizzata
                    End If
                    If t = igl + 1 Then igl = t
                    Continue For
                End If

                ' Items known only from their SUP do not advance igl, so later passes scan them
                ' again.
                If item.quotaFinale_SUP.HasValue Then
                    If Not item.quotaFinale_INF.HasValue Then
                        'possiamo calcolare immediatamente la quota INF mediante la logica sommatoriale tra le quote
                        'di lavoro in quanto l'altezza ottimizzata è immodificabile
                        'ramo SUP<-- INF
                        item.quotaFinale_INF = item.quotaFinale_SUP - item.getAltezzaOttimizzata
                    End If
                    Continue For
                End If

                'Lo spazio deve essere allocato nel caso essa non disponga di quote di riferimento
                'ricava lo spazio disponibile di lavoro per allocare/redistribuire i
                'parametri da ricostruire sul successivo elemnto a quota libera
                'si parte dalla quota superiore o inferiore in quanto lo spazio dell'elemento libero
                'sarà da riallocare in funzione delle quote precedenti e/o successive

                riparte = True

                'verifica se è un elemento sormontante quello precedente o può essere stretto tra i cosiddetti 2 buchi successivi all'elemento precedente e successivo


                Dim itemPrecedente As ItemDaOttimizzare = Nothing
                Dim itemSuccessivo As ItemDaOttimizzare = Nothing

                ' The previous top, less this item's overlap, gives this item's bottom. A previous
                ' SUP of 1020 with an overlap of 20 gives 1000.
                If t > 0 Then
                    itemPrecedente = items(t - 1)
                    If itemPrecedente.quotaFinale_SUP.HasValue Then
                        item.quotaFinale_INF = itemPrecedente.quotaFinale_SUP.Value - item.sormontoDaElementoPrecedente
                        ' One quote per pass. Leaving the For with riparte set restarts from igl,
                        ' and the new quote then spreads upward or downward on the next pass.
                        Exit For
                    End If
                End If
                If t < items.Count - 1 Then
                    itemSuccessivo = items(t + 1)
                    If itemSuccessivo.quotaFinale_INF.HasValue Then
                        item.quotaFinale_SUP = itemSuccessivo.quotaFinale_INF.Value + itemSuccessivo.sormontoDaElementoPrecedente
                        Exit For
                    End If
                End If

                'tale che , questa sezione locale,
                'è richiamata esclusivamente nel caso i due elementi precedente e successivo siano con altezza libera
                If Not utility.IsNothing(itemPrecedente) AndAlso Not utility.IsNothing(itemSuccessivo) Then
                    ' Nominal quotes are used only when both neighbours are free height. Otherwise
                    ' the item waits for a later pass, and the bound above throws if it never gets
                    ' a quote.
                    If itemPrecedente.isElementoConAltezzaLibera AndAlso itemSuccessivo.isElementoConAltezzaLibera Then
                        'sono 2 elementi a quote libere non associabili tra di loro 
                        'in quanto ognuno possiede delle quote non note assegniamo alle quote Finali
                        '
                        item.quotaFinale_SUP = item.quotaNominale_SUP
                        item.quotaFinale_INF = item.quotaNominale_INF
                    End If
                End If

            Next
        End While
    End Sub

    ''' <summary>
    ''' Writes the working values of anta 1 back onto its own elements. Affiancati receive only
    ''' their section, never their quotes.
    ''' </summary>
    Private Sub riassegnaQuoteComeDaOttimizzazione(itemsOttimizzati As List(Of ItemDaOttimizzare))


        'essendo le ante solidali tra di loro e speculari, non vi è alcun motivo per 
        'differenziare le quote tra le ante e pertanto 
        'esse debbono essere speculari, ed effettuata l'ottimizzazione se richiesta
        'sulla prima anta, la medesima ottimizzazione va ovviamente applicata alle 
        'rimanenti ante

        For Each itemOttimizzato As ItemDaOttimizzare In itemsOttimizzati
            Try
                If utility.IsNothing(itemOttimizzato.serItem) Then Continue For

                If TypeOf itemOttimizzato.serItem Is Affiancato Then
                    'dato l'affiancato
                    Dim affiancato As Affiancato = CType(itemOttimizzato.serItem, Affiancato)
                    If affiancato.isRichiestaOttimizzazioneSezione Then
                        affiancato.setSezioneOttimizzata(itemOttimizzato.sezione_ConsiderandoStatoAttualeDiOttimizzazione)
                    End If
                ElseIf TypeOf itemOttimizzato.serItem Is Divisore Then
                    'dato il divisore
                    Dim divisore As Divisore = CType(itemOttimizzato.serItem, Divisore)
                    ' A divisor that has section optimization requested and no absolute quote
                    ' passes both checks, so it receives the same INF twice.
                    If divisore.isRichiestaOttimizzazioneSezione AndAlso itemOttimizzato.quotaFinale_INF.HasValue Then
                        divisore.setQuotaINF_Ottimizzata(itemOttimizzato.quotaFinale_INF)
                    End If

                    If divisore.isRichiestaOttimizzazioneSezione Then
                        divisore.setSezioneOttimizzata(itemOttimizzato.sezione_ConsiderandoStatoAttualeDiOttimizzazione)
                    End If

                    If Not divisore.hasQuotaAssoluta AndAlso itemOttimizzato.quotaFinale_INF.HasValue Then
                        divisore.setQuotaINF_Ottimizzata(itemOttimizzato.quotaFinale_INF)
                    End If

                ElseIf TypeOf itemOttimizzato.serItem Is Pannello Then
                    'dato il pannello
                    Dim pannello As Pannello = CType(itemOttimizzato.serItem, Pannello)
                    ' Panels with free height are marked as not needing optimization, and their
                    ' slat data is left alone.
                    If Not pannello.isPannelloConMisureDiscretizzate Then
                        pannello.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                        Continue For
                    End If

                    If pannello.isRichiestaOttimizzazioneStecche Then
                        pannello.setStecche_NumeroOttimizzato(itemOttimizzato.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                    End If

                    If pannello.isRichiestaOttimizzazionePassoStecche Then
                        pannello.setStecche_PassoOttimizzato(itemOttimizzato.passo_ConsiderandoStatoAttualeDiOttimizzazione)
                    End If

                End If
            Catch ex As Exception
                Throw ex
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The parameter has the same name as the field and hides it inside this method. Ante are
    ''' counted from 2, because anta 1 is the source.
    ''' </summary>
    Private Sub ImpostaLaStessaOttimizzazionePerTutteLeAnte(_itemsOttimizzati As List(Of ItemDaOttimizzare))

        ' The group exists here: without it the entry method has already returned before this
        ' call.
        Dim numAnte As Integer = _ser.getTelaio.getLuce1.getGruppoAnte.getNumeroAnte
        For numAnta As Integer = 2 To numAnte

            Dim items As List(Of ItemDaOttimizzare) = Me.getListaMisureDaOttimizzare(numAnta)
            ImpostaLaStessaOttimizzazione(_itemsOttimizzati, items)
        Next

    End Sub


    Private Sub ImpostaLaStessaOttimizzazione(itemsOttimizzati As List(Of ItemDaOttimizzare), itemsDaOttimizzare As List(Of ItemDaOttimizzare))

        'è possibile validare l'operazione 
        If itemsOttimizzati.Count <> itemsDaOttimizzare.Count Then Exit Sub

        For t As Integer = 0 To itemsOttimizzati.Count - 1
            Dim io As ItemDaOttimizzare = itemsOttimizzati(t)
            Dim id As ItemDaOttimizzare = itemsDaOttimizzare(t)
            Try
                If utility.IsNothing(id.serItem) Then Continue For
                ' An element whose type differs from the one in the same position on anta 1 is
                ' skipped, and the rest are still copied.
                If id.serItem.GetType <> io.serItem.GetType Then Continue For


                If TypeOf id.serItem Is Affiancato Then
                    'possibile dubbio inserire l'elemento anta o telaio che lo contiene per ovviare a problemi di letture errate e incrociate
                    Dim affiancato As Affiancato = CType(id.serItem, Affiancato)
                    If affiancato.isRichiestaOttimizzazioneSezione Then
                        ' This reads the section back from the first anta's element, not from
                        ' io.sezione_ConsiderandoStatoAttualeDiOttimizzazione.
                        ' riassegnaQuoteComeDaOttimizzazione must therefore run on anta 1 before
                        ' this copy, or the other ante receive whatever that element held before.
                        affiancato.setSezioneOttimizzata(io.serItem.getSezione)
                    End If
                ElseIf TypeOf id.serItem Is Divisore Then
                    'possibile dubbio inserire l'elemento anta o telaio che lo contiene per ovviare a problemi di letture errate e incrociate
                    Dim divisore As Divisore = CType(id.serItem, Divisore)
                    If divisore.isRichiestaOttimizzazioneSezione AndAlso io.quotaFinale_INF.HasValue Then
                        divisore.setQuotaINF_Ottimizzata(io.quotaFinale_INF)
                    End If

                    If divisore.isRichiestaOttimizzazioneSezione Then
                        divisore.setSezioneOttimizzata(io.serItem.getSezione)
                    End If

                    If Not divisore.hasQuotaAssoluta AndAlso io.quotaFinale_INF.HasValue Then
                        divisore.setQuotaINF_Ottimizzata(io.quotaFinale_INF)
                    End If
                ElseIf TypeOf id.serItem Is Pannello Then
                    'dato il pannello
                    'possibile dubbio inserire l'elemento anta o telaio che lo contiene per ovviare a problemi di letture errate e incrociate
                    Dim pannello As Pannello = CType(id.serItem, Pannello)
                    If Not pannello.isPannelloConMisureDiscretizzate Then
                        pannello.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                        Continue For
                    End If
                    If pannello.isRichiestaOttimizzazioneStecche Then
                        pannello.setStecche_NumeroOttimizzato(io.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                    End If
                    If pannello.isRichiestaOttimizzazionePassoStecche Then
                        pannello.setStecche_PassoOttimizzato(io.passo_ConsiderandoStatoAttualeDiOttimizzazione)
                    End If

                End If
            Catch ex As Exception
                Throw ex
            End Try

        Next

    End Sub


#Region "CLASSI DI APPOGGIO PER OGNI ITEM PER OTTIMIZZARE LE MISURE"

    ''' <summary>
    ''' Per-element working state. The nominal values are kept as set. The ConsiderandoStatoAttuale
    ''' fields are what the steps change. A final quote of Nothing means not yet placed.
    ''' </summary>
    Private Class ItemDaOttimizzare
        Friend serItem As SerItem

        Friend isElementoConAltezzaLibera As Boolean
        Friend quotaNominale_SUP As Decimal?
        Private sezioneNominale As Decimal?
        Friend sezione_ConsiderandoStatoAttualeDiOttimizzazione As Decimal
        Private _sezione_max_bufferizzata As Decimal = 0
        Private _sezione_min_bufferizzata As Decimal = 0

        Friend quotaNominale_INF As Decimal?
        Friend isQuotaNominale_SUP_Assoluta As Boolean
        Friend isQuotaNominale_INF_Assoluta As Boolean

        Friend quotaFinale_INF As Decimal?
        Friend quotaFinale_SUP As Decimal?

        Friend sormontoDaElementoPrecedente As Decimal?

        Private numeroSteccheConDatiNominali As Integer
        Friend numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione As Integer
        Private passoNominale As Decimal
        Friend passo_ConsiderandoStatoAttualeDiOttimizzazione As Decimal

        Friend Sub setSezioneNominale(sezione As Decimal)
            Me.sezioneNominale = sezione
            Me.sezione_ConsiderandoStatoAttualeDiOttimizzazione = sezione
        End Sub


        Friend Function getSezioneMax() As Decimal
            ' A value of 0 doubles as not yet cached, so an element whose real maximum is 0 is
            ' re-read on every call.
            If _sezione_max_bufferizzata <> 0 Then Return _sezione_max_bufferizzata

            ' -999 is returned without caching when there is no element behind the item.
            If utility.IsNothing(Me.serItem) Then Return -999
            If TypeOf Me.serItem Is Affiancato Then
                Dim affiancato As Affiancato = CType(Me.serItem, Affiancato)
                _sezione_max_bufferizzata = affiancato.getParametro_SezioneMax
            ElseIf TypeOf Me.serItem Is Divisore Then
                Dim divisore As Divisore = CType(Me.serItem, Divisore)
                _sezione_max_bufferizzata = divisore.getParametro_SezioneMax
            End If

            Return _sezione_max_bufferizzata
        End Function


        Friend Function getSezioneMin() As Decimal
            If _sezione_min_bufferizzata <> 0 Then Return _sezione_min_bufferizzata

            If utility.IsNothing(Me.serItem) Then Return -999
            If TypeOf Me.serItem Is Affiancato Then
                Dim affiancato As Affiancato = CType(Me.serItem, Affiancato)
                _sezione_min_bufferizzata = affiancato.getParametro_SezioneMin
            ElseIf TypeOf Me.serItem Is Divisore Then
                Dim divisore As Divisore = CType(Me.serItem, Divisore)
                _sezione_min_bufferizzata = divisore.getParametro_SezioneMin
            End If

            Return _sezione_min_bufferizzata
        End Function


        Friend Sub setNumeroSteccheConDatiNominali(num As Integer)
            Me.numeroSteccheConDatiNominali = num
            Me.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione = num
        End Sub

        Friend Sub setPassoNominale(passo As Decimal)
            Me.passoNominale = passo
            Me.passo_ConsiderandoStatoAttualeDiOttimizzazione = passo
        End Sub

        ''' <summary>
        ''' Nothing for items without an element. Free-height items are skipped before this value is
        ''' used.
        ''' </summary>
        Friend Function getAltezzaOttimizzata() As Decimal?
            If utility.IsNothing(Me.serItem) Then Return Nothing

            If TypeOf Me.serItem Is Divisore Then
                Return Me.sezione_ConsiderandoStatoAttualeDiOttimizzazione
            ElseIf TypeOf Me.serItem Is Affiancato Then
                Return Me.sezione_ConsiderandoStatoAttualeDiOttimizzazione
            ElseIf TypeOf Me.serItem Is Pannello Then
                Dim pannello As Pannello = CType(Me.serItem, Pannello)
                Return pannello.getHConsiderandoStecche(numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione, passo_ConsiderandoStatoAttualeDiOttimizzazione)
            Else
                Return Nothing
            End If
        End Function


    End Class

    ''' <summary>
    ''' Pitch limits and slat count of one variable panel. These are captured once per analysis and
    ''' are not refreshed if the item changes afterwards.
    ''' </summary>
    Private Class pannelloPerOttimizzazionePassoStecche
        Friend oItem As ItemDaOttimizzare
        Friend pannello As Pannello
        Friend passo_attuale As Decimal
        Friend passo_max As Decimal
        Friend passo_min As Decimal
        Friend numero_stecche As Decimal

        Friend Function getSpazioRecuperabileInEspansione() As Decimal
            ' n slats leave n - 1 gaps. With pitch 30, maximum 32 and 6 slats the capacity is 2 ×
            ' 5 = 10. A single slat gives 0.
            Return (passo_max - passo_attuale) * (numero_stecche - 1)
        End Function
        Friend Function getSpazioRecuperabileInContrazione() As Decimal
            Return (passo_attuale - passo_min) * (numero_stecche - 1)
        End Function

    End Class

    ''' <summary>
    ''' Totals from one analysis pass. They must be recomputed after a slat is added, because the
    ''' slat counts are captured per panel.
    ''' </summary>
    Private Class EsitoAnalisiOttimizzazione
        Friend STECCHE_passo_attuale As Decimal = 0
        Friend STECCHE_spazioRecuperabileInEspansione As Decimal = 0
        Friend STECCHE_spazioRecuperabileInContrazione As Decimal = 0
        Friend listaPannelliDaOttimizzare As List(Of pannelloPerOttimizzazionePassoStecche) = New List(Of pannelloPerOttimizzazionePassoStecche)

        Friend TRAVERSI_spazioRecuperabileInEspansione As Decimal = 0
        Friend TRAVERSI_spazioRecuperabileInContrazione As Decimal = 0
        Friend listaTraversiDaOttimizzare As List(Of traversoPerOttimizzazioneSezione) = New List(Of traversoPerOttimizzazioneSezione)

    End Class

    Private Class traversoPerOttimizzazioneSezione
        Friend oItem As ItemDaOttimizzare
        Friend sezione_attuale As Decimal

        ''' <summary>
        ''' Falls off the end for other element types and so returns False, the Boolean default.
        ''' </summary>
        Friend Function isRichiestaOttimizzazioneSezione() As Boolean
            If utility.IsNothing(Me.oItem.serItem) Then Return False
            If TypeOf Me.oItem.serItem Is Affiancato Then
                Dim affiancato As Affiancato = Me.oItem.serItem
                Return affiancato.isRichiestaOttimizzazioneSezione
            ElseIf TypeOf Me.oItem.serItem Is Divisore Then
                Dim divisore As Divisore = Me.oItem.serItem
                Return divisore.isRichiestaOttimizzazioneSezione
            End If

        End Function
        Friend Function getSpazioRecuperabileInEspansione() As Decimal
            Return Me.oItem.getSezioneMax - Me.sezione_attuale
        End Function

        Friend Function getSpazioRecuperabileInContrazione() As Decimal
            Return Me.sezione_attuale - Me.oItem.getSezioneMin
        End Function

    End Class

    ''' <summary>
    ''' Partial tells ottimizzaItems to run another step. Impossible and Successful both end the
    ''' loop.
    ''' </summary>
    Private Enum esitoPassoDiOttimizzazione
        OttimizzazioneRiuscita
        OttimizzazioneParziale
        OttimizzazioneImpossibile
    End Enum

    Private Enum opzioneTipoOttimizzazione
        CONTRAZIONE
        ESPANSIONE
    End Enum


#End Region


End Class
