' Adjusts the vertical measures of the elements stacked inside a StrutturaSerramento so that
' together they fill their nominal span within GetTolleranza. Pannello heights change through the
' stecche count and one shared step, and Affiancato and Divisore sections change between their min
' and max. OttimizzaMisureDelSerramento flattens the first Anta bottom to top into
' ItemDaOttimizzare records, sets nominal quotes and splits the list into runs at absolute quotes.
' Each run goes to ottimizzaItemsSubList, which tries cloned TaskDiOttimizzazione candidates and
' keeps a winner. The winning values are written onto the serItem objects, then copied by position
' to the other ante and to the sub-lights beside a Montante.
Imports PelroVan.SerramentoTYPE

''' <summary>
''' Overrides OttimizzaMisureDelSerramento from OttimizzatoreMisure_Base. All other members are
''' nested working types, shared option switches or helpers called from that method.
''' </summary>
Class OttimizzatoreMisure
    Inherits OttimizzatoreMisure_Base

    ''' <summary>
    ''' Set at the start of OttimizzaMisureDelSerramento. Later steps read it to reach the telaio's
    ''' first luce and its GruppoAnte, both when flattening anta 1 and when copying the result to
    ''' the other ante.
    ''' </summary>
    Dim _ser As StrutturaSerramento

    ''' <summary>
    ''' Result of one flattening pass: the items in bottom-to-top order, plus every Luce whose first
    ''' divisor is a Montante. Those luci are kept so that riassegnaQuoteComeDaOttimizzazione can
    ''' later copy the left sub-luce's result onto the others. Both lists start empty, so callers
    ''' can Add to them without null checks.
    ''' </summary>
    Private Class ItemsDaOttimizzare_WithInfoAgg
        Public itemsOggettoDiOttimizzazione As List(Of ItemDaOttimizzare)
        Public listaLuciConMontanti As List(Of Luce)
        Public Sub New()
            itemsOggettoDiOttimizzazione = New List(Of ItemDaOttimizzare)
            listaLuciConMontanti = New List(Of Luce)
        End Sub
    End Class
    ''' <summary>
    ''' Working record for one element of the vertical stack. serItem is Nothing for an empty luce,
    ''' or for an Ante fill without a group, and such a record becomes a free-height gap. Clones
    ''' share the same serItem object, so state set through it (such as statoPostOttimizzazione)
    ''' reaches the real element from any clone.
    ''' </summary>
    Private Class ItemDaOttimizzare

        Friend serItem As SerItem
        ''' <summary>
        ''' Points at the original item in the list handed to ottimizzaItemsSubList. getClone keeps
        ''' the same root through any number of cloning levels, and that is how
        ''' ImpostaItemsOriginali_ConDatiElaboratiNelTask finds where to write the winning values.
        ''' </summary>
        Friend RiferimentoItemPrincipaleClonato As ItemDaOttimizzare = Nothing

        ''' <summary>
        ''' True for items whose height is not forced: placeholders without serItem, and Pannello
        ''' items without discretised measures. ridefinisciQuote gives these items no quotes, so
        ''' they absorb whatever gap is left between their neighbours.
        ''' </summary>
        Friend isElementoConAltezzaLibera As Boolean
        ''' <summary>
        ''' Set once an item has been given its own branch of stecche counts in the candidate
        ''' search. Clones inherit the flag, so deeper recursion moves on to the next Pannello.
        ''' </summary>
        Friend isItemAnalizzatoPerTaskDiOttimizzazione As Boolean = False
        Friend quotaNominale_SUP As Decimal?  'quota superiore in base ai valori nominali
        Friend quotaNominale_INF As Decimal?  'quota inferiore in base ai valori nominali
        Friend isQuotaNominale_SUP_Assoluta As Boolean  '(E' indipendente dall'ottimizzazione - La quota è impostata ad un valore nominale assoluto)
        Friend isQuotaNominale_INF_Assoluta As Boolean  '(E' indipendente dall'ottimizzazione - La quota è impostata ad un valore nominale assoluto)
        Friend quotaDesiderata_SUP As Decimal?  ' il valore è presente quando la quota è indicativa o a passo 
        Friend quotaDesiderata_INF As Decimal?  ' il valore è presente quando la quota è indicativa o a passo
        Friend sormontoDaElementoPrecedente As Decimal?     'La distanza che interviene tra il connettore superiore del precedente e quello inferiore di questo elemento se si ha un comportamento nominale
        ''' <summary>
        ''' Target measure of the element: the nominal or current section for Affiancato and
        ''' Divisore, the bordo height for Pannello. It is written only through setMisuraNominale.
        ''' </summary>
        Private _MisuraNominale As Decimal?
        ''' <summary>
        ''' Measure changed by the optimisation steps. Its difference from _MisuraNominale is what
        ''' the gap totals add up.
        ''' </summary>
        Friend Misura_ConsiderandoStatoAttualeDiOttimizzazione As Decimal
        Friend PassoSteccheDesiderato As Decimal? 'Serve solo per correggere le stecche che abbiano un decimale indesiderato
        ''' <summary>
        ''' Stecche count tried in this candidate. The subtask search raises it by one per attempt,
        ''' always on cloned lists.
        ''' </summary>
        Friend numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione As Integer
        ''' <summary>
        ''' Caches for getSezioneMax and getSezioneMin; 0 means the limit has not been read yet.
        ''' </summary>
        Private _MisuraMax_bufferizzata As Decimal = 0
        Private _MisuraMin_bufferizzata As Decimal = 0

        'OUTPUT  ............dati finali atti a valutare la quota finale e conseguentemente quella reale dove collocare il componente
        Friend quotaFinale_INF As Decimal?  'quota inferiore in base ai valori ottimizzati
        Friend quotaFinale_SUP As Decimal?  'quota superiore in base ai valori ottimizzati


        ''' <summary>
        ''' Height limits of a Pannello with passo variabile at the current stecche count, filled
        ''' during the analysis. They bound how far the stecche steps can stretch or shrink it.
        ''' </summary>
        Friend HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione As Decimal
        Friend HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione As Decimal
        ''' <summary>
        ''' Returns serItem typed as Pannello, or Nothing when serItem is missing or of another
        ''' type.
        ''' </summary>
        Friend Function getPannello() As Pannello

            If IsNothing(Me.serItem) = False AndAlso TypeOf Me.serItem Is Pannello Then
                Return serItem
            End If

            Return Nothing

        End Function
        ''' <summary>
        ''' Copies every working field into a new item that shares the same serItem. Example:
        ''' cloning original A gives B with root A, and cloning B gives C whose root is still A, not
        ''' B.
        ''' </summary>
        Friend Function getClone() As ItemDaOttimizzare
            Dim it As New ItemDaOttimizzare()
            With it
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
            Return it

        End Function
        ''' <summary>
        ''' Also resets the working measure, so the item starts with no deviation from nominal.
        ''' </summary>
        Friend Sub setMisuraNominale(ByVal Misura As Decimal)
            _MisuraNominale = Misura
            Misura_ConsiderandoStatoAttualeDiOttimizzazione = Misura
        End Sub
        Friend Function getMisuraNominale() As Decimal
            Return _MisuraNominale
        End Function
        ''' <summary>
        ''' Reads the max section from the Affiancato or Divisore parameter once and caches it. A
        ''' missing serItem returns -999 without caching. Any other type returns 0, which leaves the
        ''' cache empty, and a real limit of 0 is read again on every call.
        ''' </summary>
        Friend Function getSezioneMax() As Decimal

            If _MisuraMax_bufferizzata = 0 Then
                If IsNothing(serItem) Then
                    Return -999
                ElseIf TypeOf serItem Is Affiancato Then
                    Dim a As Affiancato = serItem
                    _MisuraMax_bufferizzata = a.getParametro_SezioneMax.Value
                ElseIf TypeOf serItem Is Divisore Then
                    Dim d As Divisore = serItem
                    _MisuraMax_bufferizzata = d.getParametro_SezioneMax.Value

                End If
            End If
            Return _MisuraMax_bufferizzata

        End Function
        ''' <summary>
        ''' Same caching rule as getSezioneMax, applied to the lower section limit.
        ''' </summary>
        Friend Function getSezioneMin() As Decimal

            If _MisuraMin_bufferizzata = 0 Then
                If IsNothing(serItem) Then
                    Return -999
                ElseIf TypeOf serItem Is Affiancato Then
                    Dim a As Affiancato = serItem
                    _MisuraMin_bufferizzata = a.getParametro_SezioneMin.Value
                ElseIf TypeOf serItem Is Divisore Then
                    Dim d As Divisore = serItem
                    _MisuraMin_bufferizzata = d.getParametro_SezioneMin.Value

                End If
            End If
            Return _MisuraMin_bufferizzata

        End Function
        Friend Sub setNumeroSteccheConDatiNominali(ByVal num As Integer)

            numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione = num
        End Sub
        ''' <summary>
        ''' Returns the working measure only for Divisore, Affiancato and Pannello, and Nothing for
        ''' a placeholder or any other type. The NOTE call has an empty body.
        ''' </summary>
        Friend Function getMisura_ConsiderandoStatoAttualeDiOttimizzazione() As Decimal?
            If IsNothing(serItem) Then
                Return Nothing
            ElseIf TypeOf serItem Is Divisore Then
                Return Misura_ConsiderandoStatoAttualeDiOttimizzazione
            ElseIf TypeOf serItem Is Affiancato Then
                Return Misura_ConsiderandoStatoAttualeDiOttimizzazione
            ElseIf TypeOf serItem Is Pannello Then
                NOTE_VariazioneMisuraPannelloStecche()
                Return Misura_ConsiderandoStatoAttualeDiOttimizzazione
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Room a Pannello still has to grow up to HMax at the current stecche count. It is clamped
        ''' at 0, so an item already beyond the limit adds nothing to the totals. Example: HMax 520
        ''' and current 505 give 15.
        ''' </summary>
        Friend Function getSpazioRecuperabileConEspansioneStecche() As Decimal

            Dim misura As Decimal = Me.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione - Me.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
            If misura < 0 Then misura = 0
            Return misura
        End Function
        ''' <summary>
        ''' Mirror of the expansion figure: current measure minus HMin, never below 0. Example:
        ''' current 505 and HMin 498 give 7.
        ''' </summary>
        Friend Function getSpazioRecuperabileConContrazioneStecche() As Decimal

            Dim misura As Decimal = Me.getMisura_ConsiderandoStatoAttualeDiOttimizzazione - Me.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione
            If misura < 0 Then misura = 0
            Return misura

        End Function

    End Class
    ''' <summary>
    ''' One candidate solution. It holds its own cloned item list, the analysis computed on that
    ''' list and, after quote propagation, the summed divisor error used to rank successful
    ''' candidates.
    ''' </summary>
    Private Class TaskDiOttimizzazione
        Friend spazioDaRiempire As Decimal
        Friend esitoAnalisiOttimizzazioneMisure As EsitoAnalisiOttimizzazione
        Friend ItemsDaOttimizzare As List(Of ItemDaOttimizzare)
        Friend SommaErroriSuiDivisori As Decimal
    End Class

    ''' <summary>
    ''' Totals gathered for one task by eseguiAnalisi_TaskOttimizzazioneMisure.
    ''' SpazioDaRiempireRispettoAiValoriNominali is the sum of nominal minus working measures: a
    ''' positive value means the items are short of their span, a negative value means they
    ''' overshoot it.
    ''' </summary>
    Private Class EsitoAnalisiOttimizzazione
        Friend SpazioDaRiempireRispettoAiValoriNominali As Decimal
        ''' <summary>
        ''' Sum of Pannello deviations that exceed the tolerance; ottimizzaItemsSubList rejects the
        ''' nominal task when this sum is negative.
        ''' </summary>
        Friend STECCHE_ScostamentoTotaleDaCorreggere As Decimal = 0
        Friend STECCHE_spazioRecuperabileInEspansione As Decimal = 0
        Friend STECCHE_spazioRecuperabileInContrazione As Decimal = 0

        ''' <summary>
        ''' Pannelli that have passo variabile and a step optimisation request; the stecche steps
        ''' change only these.
        ''' </summary>
        Friend listaPannelliDaOttimizzare As New List(Of ItemDaOttimizzare)

        Friend TRAVERSI_spazioRecuperabileInEspansione As Decimal = 0
        Friend TRAVERSI_spazioRecuperabileInContrazione As Decimal = 0
        Friend listaTraversiDaOttimizzare As List(Of traversoPerOttimizzazioneSezione) = New List(Of traversoPerOttimizzazioneSezione)

        Friend Function getSpazioRecuperabileEseguendoUnaEspansioneMassima() As Decimal
            Return Me.STECCHE_spazioRecuperabileInEspansione + Me.TRAVERSI_spazioRecuperabileInEspansione
        End Function
        Friend Function getSpazioRecuperabileEseguendoUnaContrazione() As Decimal
            Return Me.STECCHE_spazioRecuperabileInContrazione + Me.TRAVERSI_spazioRecuperabileInContrazione
        End Function
        ''' <summary>
        ''' Largest gap the task could take: the current gap plus everything that contraction could
        ''' give back.
        ''' </summary>
        Friend Function getSpazioMassimoCheSiPotrebbeInserire() As Decimal
            Return SpazioDaRiempireRispettoAiValoriNominali + getSpazioRecuperabileEseguendoUnaContrazione()
        End Function
        ''' <summary>
        ''' Quick feasibility check made before any measure is changed. Example: a gap of 5 with
        ''' stecche room 3 and traversi room 2 gives 5 &lt; 5.25, so true. A gap of -4 with
        ''' contraction room 3.5 gives 4 &lt; 3.75, so false. A zero gap is handled as a contraction
        ''' case.
        ''' </summary>
        Friend Function isOttimizzazioneForsePossibile() As Boolean
            'Se dobbiamo allargare la misura complessiva
            If SpazioDaRiempireRispettoAiValoriNominali > 0 Then
                'Controlliamo che possa essere recuperato lo spazio necessario
                If SpazioDaRiempireRispettoAiValoriNominali < Me.getSpazioRecuperabileEseguendoUnaEspansioneMassima + GetTolleranza() Then
                    Return True
                End If

            Else

                'In questo caso lo spazio è negativo quindi va ridotta la quota
                If Math.Abs(SpazioDaRiempireRispettoAiValoriNominali) < Me.getSpazioRecuperabileEseguendoUnaContrazione + GetTolleranza() Then
                    Return True
                End If

            End If
            Return False
        End Function


    End Class
    Private Class EsitoRipartizioneSpazi
        Friend variazioneApplicata As Decimal
    End Class
    ''' <summary>
    ''' Wraps an Affiancato or Divisore item together with the section it had at analysis time. The
    ''' traversi steps interpolate from this stored value, not from the item's later working
    ''' measure.
    ''' </summary>
    Private Class traversoPerOttimizzazioneSezione
        Friend oItem As ItemDaOttimizzare
        Friend sezione_attuale As Decimal

        ''' <summary>
        ''' Returns False for a placeholder and for any serItem that is neither Affiancato nor
        ''' Divisore, since the function then ends without a Return.
        ''' </summary>
        Friend Function isRichiestaOttimizzazioneSezione() As Boolean
            If IsNothing(oItem.serItem) Then
                Return False
            ElseIf TypeOf oItem.serItem Is Affiancato Then
                Return DirectCast(oItem.serItem, Affiancato).isRichiestaOttimizzazioneSezione()

            ElseIf TypeOf oItem.serItem Is Divisore Then
                Return DirectCast(oItem.serItem, Divisore).isRichiestaOttimizzazioneSezione()
            End If

        End Function

        ''' <summary>
        ''' Unlike the Pannello figures, these are not clamped at 0, so a section already outside
        ''' its limits makes a negative contribution to the totals.
        ''' </summary>
        Friend Function getSpazioRecuperabileInEspansione() As Decimal

            Return oItem.getSezioneMax - sezione_attuale

        End Function
        Friend Function getSpazioRecuperabileInContrazione() As Decimal
            Return sezione_attuale - oItem.getSezioneMin
        End Function
    End Class
    ''' <summary>
    ''' Returned only by esegui_Ottimizzazione_PortaPannelliAMisuraNominale; nothing in this class
    ''' produces OttimizzazioneParziale.
    ''' </summary>
    Private Enum esitoPassoDiOttimizzazione
        OttimizzazioneRiuscita = 0
        OttimizzazioneParziale = 1
        OttimizzazioneImpossibile = 2

    End Enum

    ''' <summary>
    ''' The NOTE methods have empty bodies, so calling them has no effect on any result.
    ''' </summary>
    Private Shared Sub NOTE_Algoritmo_e_Documentazione()

        NOTE_VariazioneMisuraPannelloStecche()
        NOTE_OttimizzazioneSteccheAPassoVariabile()

    End Sub
    ''' <summary>
    ''' Constant True, so both stecche steps always take the passo-unico branch and never reach the
    ''' percentage methods.
    ''' </summary>
    Friend Shared Function IsAttivaOpzioneOttimizzaSteccheConPassoIdentico() As Boolean
        Return True

    End Function
    ''' <summary>
    ''' Constant True, so a Divisore with an absolute quote only records quotaDesiderata and never
    ''' becomes a split point between runs.
    ''' </summary>
    Friend Shared Function IsAttivaOpzionePerQuoteIndicative() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Used with &lt; in the success tests and with &gt; in the tests that decide whether work is
    ''' needed. So a gap of exactly 0.25 triggers no adjustment and still counts as not resolved
    ''' when a single task is tried.
    ''' </summary>
    Friend Shared Function GetTolleranza() As Decimal
        'Rappresenta la tolleranza sulla misura complessiva!!!
        Return 0.25D
    End Function
    ''' <summary>
    ''' Returns OttimizzazioneNonNecessaria when anta 1 yields no items, and OttimizzazioneEseguita
    ''' otherwise whatever each run returned. Any exception is rethrown as a new one carrying a
    ''' fixed prefix and the inner message.
    ''' </summary>
    Friend Overrides Function OttimizzaMisureDelSerramento(ser As StrutturaSerramento) As OttimizzazioneResult
        _ser = ser
        Try
            ' Only anta 1 is analysed; the other ante receive its result afterwards.
            Dim numAnta As Integer = 1
            '------------------Esegui Ottimizzazione Telaio-----
            Dim itemsConInfoAgg As New ItemsDaOttimizzare_WithInfoAgg()

            'il passo successivo carica gli item della prima anta in itemsWithInfo.itemsOggettoDiOttimizzazione----------------
            popolaListaItemsDaOttimizzare(numAnta, itemsConInfoAgg)
            '========================================================================

            If IsNothing(itemsConInfoAgg.itemsOggettoDiOttimizzazione) = True OrElse itemsConInfoAgg.itemsOggettoDiOttimizzazione.Count = 0 Then
                Return OttimizzazioneResult.OttimizzazioneNonNecessaria
            Else
                ' Order matters here. The optimisation changes only the ItemDaOttimizzare records,
                ' riassegnaQuoteComeDaOttimizzazione then writes them onto the serItem objects,
                ' and copying to the other ante reads those serItem values back, so the copy must
                ' come last.
                eseguiOttimizzazioneDegliItems(itemsConInfoAgg)

                riassegnaQuoteComeDaOttimizzazione(itemsConInfoAgg)

                ImpostaLaStessaOttimizzazionePerTutteLeAnte(itemsConInfoAgg)

            End If

            'L'array inizia dal primo elemento inferiore e arriva all'ultimo superiore...Ogni elemento è rappresentato dai campi 
            '   serItem
            '   sormontoDaElementoPrecedente
            '   quotaInferiore
            '   quotaSuperiore

        Catch ex As Exception
            Throw New Exception("Errore durante l'ottimizzazone delle misure: " & vbNewLine & ex.Message)
        End Try
        Return OttimizzazioneResult.OttimizzazioneEseguita
    End Function
    ''' <summary>
    ''' Goes through _ser's telaio and first luce to its GruppoAnte. When there is no group nothing
    ''' is added, and the caller then treats the structure as not needing optimisation.
    ''' </summary>
    Private Sub popolaListaItemsDaOttimizzare(ByVal numAnta As Integer, ByVal itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        Dim gruppoAnte As GruppoAnte = _ser.getTelaio.getLuce1.getGruppoAnte
        If IsNothing(gruppoAnte) = False Then
            Dim anta As Anta = gruppoAnte.getAnta(numAnta)

            popolaListaItemsDaOttimizzare_x_Anta(anta, itemsWithInfo)

        End If

    End Sub
    ''' <summary>
    ''' Builds the list bottom to top: the INF Affiancato, everything inside the anta's first luce,
    ''' then the SUP Affiancato. A telaio of type Telaio_No_Telaio contributes no frame items.
    ''' </summary>
    Private Sub popolaListaItemsDaOttimizzare_x_Anta(ByVal anta As Anta, ByVal itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        Dim telaio As Telaio = anta.getTelaio
        Dim luce As Luce

        '1. Verifichiamo se è presente un telaio
        If telaio.tipoTelaio <> SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
            'In basso
            Dim item_inf As New ItemDaOttimizzare
            item_inf.serItem = telaio.getAffiancato_by_Pos("INF")
            itemsWithInfo.itemsOggettoDiOttimizzazione.Add(item_inf)
        End If

        '2. Analizziamo la luce centrale che contiene tutto
        luce = telaio.getLuce1()
        popolaListaMisureDaOttimizzare_x_Luce(luce, itemsWithInfo)

        If telaio.tipoTelaio <> SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
            'In alto
            Dim item_sup As New ItemDaOttimizzare
            item_sup.serItem = telaio.getAffiancato_by_Pos("SUP")
            itemsWithInfo.itemsOggettoDiOttimizzazione.Add(item_sup)
        End If
    End Sub
    ''' <summary>
    ''' Appends the zoccoli first, then the content chosen by fill type. An empty luce, or an Ante
    ''' fill without GruppoAnte, adds one item with no serItem, which becomes a free-height gap and
    ''' resets the sormonto chain. An Ante fill recurses into its first anta only.
    ''' </summary>
    Private Sub popolaListaMisureDaOttimizzare_x_Luce(ByVal luce As Luce, ByVal itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        '1. Analizziamo gli zoccoli 
        '   totalmente slegati dalla tipologia di riempimento della luce
        If luce.getNumeroZoccoli > 0 Then
            For Each aff As Affiancato In luce.listaZoccoli
                Dim Item As New ItemDaOttimizzare
                Item.serItem = aff
                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(Item)
            Next
        End If


        If luce.getTipoRiempimento() = Luce.TipoRiempimentoENUM.Vuota Then
            'Deve gestire solo con quote assolute
            Dim Item As New ItemDaOttimizzare
            itemsWithInfo.itemsOggettoDiOttimizzazione.Add(Item)
            Return
        End If


        If luce.getTipoRiempimento() = Luce.TipoRiempimentoENUM.Pannello Then
            Dim Item As New ItemDaOttimizzare()
            Item.serItem = luce.getPannello()
            itemsWithInfo.itemsOggettoDiOttimizzazione.Add(Item)
            Return
        End If


        If luce.getTipoRiempimento() = Luce.TipoRiempimentoENUM.Ante Then

            Dim GrAnte As GruppoAnte = luce.getGruppoAnte()

            If IsNothing(GrAnte) Then
                Dim Item As New ItemDaOttimizzare()
                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(Item)
                Return

            End If

            Dim Anta As Anta = GrAnte.getAnta(1)
            Me.popolaListaItemsDaOttimizzare_x_Anta(Anta, itemsWithInfo)

            Return

        End If

        If luce.getTipoRiempimento() = Luce.TipoRiempimentoENUM.LuceConSubLuci Then
            popolaListaMisureDaOttimizzare_x_LuceConSubLuci(luce, itemsWithInfo)
        End If


    End Sub
    ''' <summary>
    ''' Without divisors it recurses into the first sub-luce. Otherwise the kind of the first
    ''' divisor decides the layout, Montante or Traverso.
    ''' </summary>
    Private Sub popolaListaMisureDaOttimizzare_x_LuceConSubLuci(ByVal luce As Luce, ByVal itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)


        '1. Verificato che è a tutta Luce (per metro di lavorazione deve essere così, ma da controllare xchè in realtà manca il fatto degli affiancati Solari o dei gruppi di luci)


        If luce.listaDivisori().Count = 0 Then
            popolaListaMisureDaOttimizzare_x_Luce(luce.listaSubLuci(0), itemsWithInfo)
            Return
        End If

        Dim divisore As Divisore = luce.listaDivisori()(0)


        '2. Verifica se divisore montante
        If divisore.getTipoDivisore = Divisore.tipoDivisoreENUM.Montante Then

            'Il montante inizia dal rapporto con la luce
            popolaListaMisureDaOttimizzare_x_Luce(divisore.getLuceSx, itemsWithInfo)

            'Aggiungiamo la luce con montante per l'ottimizzazione successiva
            itemsWithInfo.listaLuciConMontanti.Add(luce)


        ElseIf divisore.getTipoDivisore = Divisore.tipoDivisoreENUM.Traverso Then

            Dim listaItemXLuce_superioreeInferiore As New List(Of ItemDaOttimizzare)

            For j As Integer = 0 To luce.listaDivisori.Count - 1
                divisore = luce.listaDivisori()(j)

                popolaListaMisureDaOttimizzare_x_Luce(divisore.getLuceInferiore, itemsWithInfo)

                Dim item As New ItemDaOttimizzare
                item.serItem = divisore
                itemsWithInfo.itemsOggettoDiOttimizzazione.Add(item)

            Next
            popolaListaMisureDaOttimizzare_x_Luce(divisore.getLuceSuperiore, itemsWithInfo)

        End If


    End Sub
    ''' <summary>
    ''' Sets the nominal quotes, then cuts the list into runs whose ends are absolute quotes and
    ''' optimises each run on its own. A run closes at an item with an absolute SUP, or just before
    ''' an item with an absolute INF. The neighbour across the cut receives the matching absolute
    ''' quote through sormonto. With only the frame edges absolute, the whole list is one run,
    ''' closed by the last item.
    ''' </summary>
    Private Function eseguiOttimizzazioneDegliItems(ByVal itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg) As OttimizzazioneResult

        definisciQuoteInizialiNominali(itemsWithInfo.itemsOggettoDiOttimizzazione)

        'Successivamente i singoli oggetti eseguono l'ottimizzazione
        'e ci ritornano una o + liste di dati adeguate per la successiva ottimizzazione da parte di altri oggetti
        Dim esitoFinaleDellaOttimizzazione As OttimizzazioneResult
        '-----------------------------
        'Creo la lista delle misure da ottimizzare
        Dim listaItemAppoggio As New List(Of ItemDaOttimizzare)
        For i As Integer = 0 To itemsWithInfo.itemsOggettoDiOttimizzazione.Count - 1
            Dim item As ItemDaOttimizzare = itemsWithInfo.itemsOggettoDiOttimizzazione(i)

            ' An absolute INF means the item before it must end at a fixed height. That item's SUP
            ' is derived as this INF plus this item's sormonto, and the pending run is optimised
            ' before this item starts a new one. Example: INF 1000 and sormonto 20 give the
            ' previous item SUP 1020.
            If item.isQuotaNominale_INF_Assoluta = True AndAlso listaItemAppoggio.Count > 0 Then
                listaItemAppoggio(listaItemAppoggio.Count - 1).isQuotaNominale_SUP_Assoluta = True
                If listaItemAppoggio(listaItemAppoggio.Count - 1).quotaNominale_SUP Is Nothing Then
                    listaItemAppoggio(listaItemAppoggio.Count - 1).quotaNominale_SUP = item.quotaNominale_INF + item.sormontoDaElementoPrecedente
                End If

                Me.ottimizzaItemsSubList(listaItemAppoggio)
                listaItemAppoggio.Clear()

                listaItemAppoggio.Add(item)
            Else
                listaItemAppoggio.Add(item)

            End If

            ' An absolute SUP closes the run including this item and fixes the next item's INF as
            ' this SUP minus the next sormonto. Example: SUP 1020 and a next sormonto of 20 give
            ' INF 1000. When that next item is reached the run is empty, so it simply starts the
            ' new one.
            If item.isQuotaNominale_SUP_Assoluta = True Then
                If i < itemsWithInfo.itemsOggettoDiOttimizzazione.Count - 1 Then
                    itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).isQuotaNominale_INF_Assoluta = True
                    If itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).quotaNominale_INF Is Nothing Then


                        itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).quotaNominale_INF = item.quotaNominale_SUP - itemsWithInfo.itemsOggettoDiOttimizzazione(i + 1).sormontoDaElementoPrecedente
                    End If
                End If

                Me.ottimizzaItemsSubList(listaItemAppoggio)
                listaItemAppoggio.Clear()

            End If

        Next

    End Function
    ''' <summary>
    ''' Fills nominal measures and quotes from each serItem's outer border, ignoring arcs. The first
    ''' item's bottom and the last item's top become absolute and final at once; every other final
    ''' quote is left for ridefinisciQuote.
    ''' </summary>
    Private Sub definisciQuoteInizialiNominali(ByVal items As List(Of ItemDaOttimizzare))
        ' Holds the previous item's rounded top, or Nothing after a placeholder, so the item that
        ' follows a gap gets sormonto 0. Starting at 0 gives the first item a sormonto of minus
        ' its own YMin, a value the later steps read only for items after the first.
        Dim distanzaPrecedente As Decimal? = 0

        For i As Integer = 0 To items.Count - 1
            Dim item As ItemDaOttimizzare = items(i)

            If IsNothing(item.serItem) Then
                'Questa situazione capita quando incontra un vuoto dove deve gestire solo quote assolute
                item.isElementoConAltezzaLibera = True
                distanzaPrecedente = Nothing
            Else


                If i = 0 Then
                    'Nel primo elemento La distanza dal telaio è il bordo inferiore
                    'Nell'ultimo elemento il bordo superiore
                    item.quotaNominale_INF = getValoreArrotondato(item.serItem.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().YMin, 2)
                    item.isQuotaNominale_INF_Assoluta = True
                    item.quotaFinale_INF = item.quotaNominale_INF

                End If
                If i = items.Count - 1 Then

                    item.quotaNominale_SUP = getValoreArrotondato(item.serItem.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_SX, 2)
                    item.isQuotaNominale_SUP_Assoluta = True
                    item.quotaFinale_SUP = item.quotaNominale_SUP


                End If

                'Definiamo Ora il sormonto a partire dal secondo elemento
                If distanzaPrecedente IsNot Nothing Then
                    ' Sormonto is the previous top minus this item's bottom. Example: a previous
                    ' YMax of 1020 and a YMin of 1000 give 20.
                    item.sormontoDaElementoPrecedente = distanzaPrecedente.Value - getValoreArrotondato(item.serItem.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().YMin, 4)
                Else
                    item.sormontoDaElementoPrecedente = 0

                End If

                ' For Divisore and Affiancato the nominal measure is the nominal section parameter
                ' when section optimisation is requested, otherwise the current section. The
                ' quotes taken next from the border overwrite the nominal quotes set above for the
                ' first or last item, but the final quotes set there remain.
                If TypeOf item.serItem Is Divisore Then
                    Dim div As Divisore = DirectCast(item.serItem, Divisore)
                    If div.isRichiestaOttimizzazioneSezione() Then
                        item.setMisuraNominale(div.getParametro_SezioneNominale)
                    Else
                        item.setMisuraNominale(div.getSezione)
                    End If

                    'Le quote non dipendono da chi ha la richiesta di un valore nominale
                    item.quotaNominale_INF = div.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                    item.quotaNominale_SUP = div.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX

                    ' With the indicative-quote option always on, an absolute quote on a divisor
                    ' is only stored as quotaDesiderata. The else branches, reached only if that
                    ' option returned False, would pin the quote as absolute and final.
                    If div.hasQuotaAssoluta() Then
                        If div.getTipoQuota() = SerramentoTYPE.TipoQuota.Inferiore Then
                            If IsAttivaOpzionePerQuoteIndicative() Then
                                item.quotaDesiderata_INF = item.quotaNominale_INF
                            Else
                                item.isQuotaNominale_INF_Assoluta = True
                                item.quotaFinale_INF = item.quotaNominale_INF
                            End If
                        End If
                        If div.getTipoQuota() = SerramentoTYPE.TipoQuota.Superiore Then
                            If IsAttivaOpzionePerQuoteIndicative() Then
                                item.quotaDesiderata_SUP = item.quotaNominale_SUP
                            Else
                                item.isQuotaNominale_SUP_Assoluta = True
                                item.quotaFinale_SUP = item.quotaNominale_SUP
                            End If
                        End If
                    End If
                End If

                ' The nominal measure is the bordo height on the lower side, rounded to 2
                ' decimals. A Pannello without discretised measures becomes free in height and is
                ' marked ottimizzazioneNonRichiesta. Otherwise its starting stecche count is the
                ' count for the nominal step when stecche optimisation is requested, else its
                ' current count, and it is marked daOttimizzare.
                If TypeOf item.serItem Is Pannello Then
                    Dim pan As Pannello = DirectCast(item.serItem, Pannello)
                    item.setMisuraNominale(getValoreArrotondato(pan.getHBordo_su_LatoBasso(), 2))

                    If pan.isPannelloConMisureDiscretizzate() = False Then
                        item.isElementoConAltezzaLibera = True
                        pan.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta

                    Else
                        If pan.isRichiestaOttimizzazioneStecche() = True Then

                            item.setNumeroSteccheConDatiNominali(pan.getNumeroSteccheConPassoNominale())
                            pan.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.daOttimizzare
                        Else

                            item.setNumeroSteccheConDatiNominali(pan.getStecche_Numero())
                            pan.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.daOttimizzare
                        End If

                    End If

                End If

                If TypeOf item.serItem Is Affiancato Then
                    Dim aff As Affiancato = DirectCast(item.serItem, Affiancato)

                    If aff.isRichiestaOttimizzazioneSezione() Then
                        item.setMisuraNominale(aff.getParametro_SezioneNominale)
                    Else
                        item.setMisuraNominale(aff.getSezione)
                    End If

                    'Le quote non dipendono da chi ha la richiesta di un valore nominale
                    item.quotaNominale_INF = getValoreArrotondato(aff.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato.YMin, 2)
                    item.quotaNominale_SUP = getValoreArrotondato(aff.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX, 2)
                End If
                ' Rounded to 2 decimals, while the next item's sormonto subtracts a YMin rounded
                ' to 4.
                distanzaPrecedente = getValoreArrotondato(item.serItem.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX, 2)
            End If

        Next


    End Sub
    ''' <summary>
    ''' Works only on clones, so a rejected candidate leaves the caller's items unchanged, apart
    ''' from state set through the shared serItem. It first tries the nominal stecche counts; if
    ''' that fails, it builds candidates with more stecche, tries each one and keeps the successful
    ''' one with the lowest SommaErroriSuiDivisori. When no candidate succeeds, nothing is written
    ''' back.
    ''' </summary>
    Private Function ottimizzaItemsSubList(ByVal ItemsOriginaliDaOttimizzare As List(Of ItemDaOttimizzare)) As OttimizzazioneResult

        'Nota bene:
        ' su questa lista viene modificato il Misura_ConsiderandoStatoAttualeDiOttimizzazione
        ' dei cloni; i dati del task vincente vengono poi riportati sugli item originali

        Dim taskDiOttimizzazionePrincipale As New TaskDiOttimizzazione
        taskDiOttimizzazionePrincipale.ItemsDaOttimizzare = getListaClone_x_ItemsDaOttimizzare(ItemsOriginaliDaOttimizzare)
        eseguiAnalisi_TaskOttimizzazioneMisure(taskDiOttimizzazionePrincipale)


        ' Rejects a starting state in which the items at nominal already overshoot their span by
        ' more than the tolerance, since the candidate search only ever adds stecche. Example: a
        ' gap of -0.4 throws, while -0.2 passes.
        If taskDiOttimizzazionePrincipale.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali < 0 AndAlso
            Math.Abs(taskDiOttimizzazionePrincipale.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali) > GetTolleranza() Then

            Throw New Exception("Errore durante l'ottimizzazione: è necessario verificare il primo task con dati nominali")
        End If

        If taskDiOttimizzazionePrincipale.esitoAnalisiOttimizzazioneMisure.STECCHE_ScostamentoTotaleDaCorreggere < 0 Then


            Throw New Exception("Errore durante l'ottimizzazione: è necessario verificare il primo task con dati nominali")
        End If

        Dim TaskVincente As TaskDiOttimizzazione = Nothing

        '------------------------------------------
        'Tentiamo senza task subordinati
        Dim taskSenzaSub As New TaskDiOttimizzazione
        ' Cloned again, so the nominal task keeps its measures as the starting point for the
        ' candidate search.
        taskSenzaSub.ItemsDaOttimizzare = getListaClone_x_ItemsDaOttimizzare(taskDiOttimizzazionePrincipale.ItemsDaOttimizzare)

        If Me.EseguiTentativoDiOttimizzazioneDelSingloTask(taskSenzaSub) = OttimizzazioneResult.OttimizzazioneEseguita Then
            'Termina il task principale
            TaskVincente = taskSenzaSub

        Else

            'Se il task SENZA subTask termina male allora proviamo a cercarne altri con task subordinati
            'Quindi andiamo a cercare Task preliminari che:
            '1. alleggeriscano la misura attuale
            Dim listaSubTasks As New List(Of TaskDiOttimizzazione)
            PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(taskDiOttimizzazionePrincipale, listaSubTasks)
            Dim SommaErroriSuiDivisoriMin As Decimal? = Nothing

            For Each task In listaSubTasks
                If Me.EseguiTentativoDiOttimizzazioneDelSingloTask(task) = OttimizzazioneResult.OttimizzazioneEseguita Then

                    ' The strict comparison keeps the earliest candidate when two have the same
                    ' error.
                    If SommaErroriSuiDivisoriMin Is Nothing OrElse SommaErroriSuiDivisoriMin > task.SommaErroriSuiDivisori Then
                        TaskVincente = task
                        SommaErroriSuiDivisoriMin = task.SommaErroriSuiDivisori
                    End If

                End If
            Next

        End If


        If IsNothing(TaskVincente) = False Then
            ImpostaItemsOriginali_ConDatiElaboratiNelTask(TaskVincente)
            Return OttimizzazioneResult.OttimizzazioneEseguita
        Else
            Return OttimizzazioneResult.OttimizzazioneNONRiuscita
        End If

    End Function
    ''' <summary>
    ''' Only the stecche count, working measure, desired step and final quotes go back. The nominal
    ''' fields of the originals stay as definisciQuoteInizialiNominali set them.
    ''' </summary>
    Private Sub ImpostaItemsOriginali_ConDatiElaboratiNelTask(ByVal TaskDaOttimizzare As TaskDiOttimizzazione)
        For Each itemDelTask As ItemDaOttimizzare In TaskDaOttimizzare.ItemsDaOttimizzare

            Dim item As ItemDaOttimizzare = itemDelTask.RiferimentoItemPrincipaleClonato 'Item Principale dal quale sono 
            'state clonati tutti questi item del Task
            item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione = itemDelTask.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione
            item.Misura_ConsiderandoStatoAttualeDiOttimizzazione = itemDelTask.Misura_ConsiderandoStatoAttualeDiOttimizzazione
            item.PassoSteccheDesiderato = itemDelTask.PassoSteccheDesiderato
            item.quotaFinale_INF = itemDelTask.quotaFinale_INF
            item.quotaFinale_SUP = itemDelTask.quotaFinale_SUP
        Next
    End Sub
    ''' <summary>
    ''' Depth-first enumeration of stecche counts. It picks the first discretised Pannello not yet
    ''' given a branch and first recurses with its count unchanged, so later pannelli get explored.
    ''' It then raises that count one step at a time, adding each candidate that passes
    ''' isOttimizzazioneForsePossibile.
    ''' </summary>
    Private Sub PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(ByVal UltimoTaskAnalizzato As TaskDiOttimizzazione,
                                                                    ByVal ListaTasksDiOttimizzazione As List(Of TaskDiOttimizzazione))


        ' Cloning first lets this level set the analysed flags without touching the caller's list.
        Dim Task As New TaskDiOttimizzazione
        Task.ItemsDaOttimizzare = getListaClone_x_ItemsDaOttimizzare(UltimoTaskAnalizzato.ItemsDaOttimizzare)

        '===================================================================================================================
        'Cerchiamo se ci sono pannelli che devono ancora essere analizzati
        '1. Stecche
        Dim pannelloDaOttimizzare As ItemDaOttimizzare = Nothing
        ' Items before the chosen Pannello that are not discretised pannelli are marked as
        ' analysed along the way, so the next level starts its search after them.
        For Each item As ItemDaOttimizzare In Task.ItemsDaOttimizzare
            If item.isItemAnalizzatoPerTaskDiOttimizzazione = False Then
                If TypeOf item.serItem Is Pannello Then
                    If DirectCast(item.serItem, Pannello).isPannelloConMisureDiscretizzate() = True Then
                        pannelloDaOttimizzare = item
                        Exit For

                    Else
                        item.isItemAnalizzatoPerTaskDiOttimizzazione = True
                    End If
                Else
                    'Un elemento non pannello è trattato da subito
                    item.isItemAnalizzatoPerTaskDiOttimizzazione = True

                End If
            End If
        Next

        '===================================================================================================================
        '1. Stecche
        If IsNothing(pannelloDaOttimizzare) = False Then
            'Quindi aggiunge i task in cui il pannello ha un numero di stecche crescente
            pannelloDaOttimizzare.isItemAnalizzatoPerTaskDiOttimizzazione = True

            'facciamo un recall a se stessa in modo da risolvere gli eventuali pannelli mancanti
            PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(Task, ListaTasksDiOttimizzazione)

            Dim listaItemsDaModificare As List(Of ItemDaOttimizzare) = Task.ItemsDaOttimizzare
            Dim esciDaTutto As Boolean = False
            ' Each pass clones the previous pass's list and adds one stecca to the chosen
            ' Pannello. It is matched by getID because the clones are different objects. Feasible
            ' tasks, and tasks still short of the span, also recurse so that later pannelli vary
            ' with this count.
            Do
                listaItemsDaModificare = getListaClone_x_ItemsDaOttimizzare(listaItemsDaModificare)

                'Alzo il numero delle stecche del pannello
                For Each item As ItemDaOttimizzare In listaItemsDaModificare
                    If item.serItem IsNot Nothing AndAlso item.serItem.getID() = pannelloDaOttimizzare.serItem.getID Then
                        item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione += 1
                        Exit For
                    End If
                Next

                Dim TaskAlleggerito As New TaskDiOttimizzazione()
                TaskAlleggerito.ItemsDaOttimizzare = listaItemsDaModificare
                eseguiAnalisi_TaskOttimizzazioneMisure(TaskAlleggerito)

                If TaskAlleggerito.esitoAnalisiOttimizzazioneMisure.isOttimizzazioneForsePossibile Then
                    ListaTasksDiOttimizzazione.Add(TaskAlleggerito)
                End If

                If TaskAlleggerito.esitoAnalisiOttimizzazioneMisure.isOttimizzazioneForsePossibile() _
                    OrElse TaskAlleggerito.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali > 0 Then
                    PopolaRicorsivamenteListaSubTask_EseguendoAnalisiOttimizzazione(TaskAlleggerito, ListaTasksDiOttimizzazione)
                End If

                ' Continues while the gap and the largest insertable space are both positive. The
                ' first failure of this test still allows one more count; the second ends the
                ' loop. Example: counts 11 short, 12 over: 12 sets the flag, 13 is tried, and the
                ' loop ends if 13 also fails.
                If TaskAlleggerito.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali > 0 AndAlso
                        TaskAlleggerito.esitoAnalisiOttimizzazioneMisure.getSpazioMassimoCheSiPotrebbeInserire > 0 Then
                    Continue Do
                Else
                    If esciDaTutto Then
                        Exit Do
                    Else
                        esciDaTutto = True
                    End If
                End If
            Loop

        End If

    End Sub
    ''' <summary>
    ''' Clones every item in order. The clones keep the root reference of their originals, so
    ''' results can be traced back.
    ''' </summary>
    Private Function getListaClone_x_ItemsDaOttimizzare(ByVal items As List(Of ItemDaOttimizzare)) As List(Of ItemDaOttimizzare)
        Dim listaItemDaRitornare As List(Of ItemDaOttimizzare) = New List(Of ItemDaOttimizzare)

        For Each item In items
            Dim a As ItemDaOttimizzare = item.getClone

            listaItemDaRitornare.Add(a)

        Next

        Return listaItemDaRitornare

    End Function
    ''' <summary>
    ''' Applies the steps in a fixed order: the stecche step, then the traversi sections for what is
    ''' left, then quote propagation. Propagation always runs and also sets SommaErroriSuiDivisori.
    ''' The gap is recomputed from the working measures after each step, and success needs the final
    ''' gap strictly below GetTolleranza.
    ''' </summary>
    Private Function EseguiTentativoDiOttimizzazioneDelSingloTask(ByVal TaskDiOttimizzazione As TaskDiOttimizzazione) As OttimizzazioneResult
        ' Candidates from the search already carry their analysis; the plain clone of the nominal
        ' task does not.
        If IsNothing(TaskDiOttimizzazione.esitoAnalisiOttimizzazioneMisure) Then
            Me.eseguiAnalisi_TaskOttimizzazioneMisure(TaskDiOttimizzazione)
        End If

        Dim SpazioAncoraDaRiempire As Decimal = TaskDiOttimizzazione.esitoAnalisiOttimizzazioneMisure.SpazioDaRiempireRispettoAiValoriNominali
        If Math.Abs(SpazioAncoraDaRiempire) > GetTolleranza() Then
            If SpazioAncoraDaRiempire > 0 Then

                ' The whole gap goes to the stecche step even when their room is smaller; the
                ' traversi step then covers whatever remains.
                esegui_Ottimizzazione_EspansionePassoSteccheConPassoVariabile(TaskDiOttimizzazione.esitoAnalisiOttimizzazioneMisure)
                'vedere se va ancora ottimizzata
                SpazioAncoraDaRiempire = getMisuraSpazioAncoraDaRiempire(TaskDiOttimizzazione.ItemsDaOttimizzare)

            Else
                esegui_Ottimizzazione_ContrazionePassoSteccheConPassoVariabile(TaskDiOttimizzazione.esitoAnalisiOttimizzazioneMisure)
                'vedere se va ancora ottimizzata
                SpazioAncoraDaRiempire = getMisuraSpazioAncoraDaRiempire(TaskDiOttimizzazione.ItemsDaOttimizzare)
            End If

        End If

        'Cambia la sezione dei traversi in funzione dello spazio da riempire
        If Math.Abs(SpazioAncoraDaRiempire) > GetTolleranza() Then
            If SpazioAncoraDaRiempire > 0 Then
                ' The traversi step reads the limits and sections stored by the analysis made
                ' before the stecche change.
                esegui_Ottimizzazione_AumentaSezioneTraversi(TaskDiOttimizzazione, SpazioAncoraDaRiempire)
            Else
                esegui_Ottimizzazione_DiminuisciSezioneTraversi(TaskDiOttimizzazione, Math.Abs(SpazioAncoraDaRiempire))
            End If
            SpazioAncoraDaRiempire = getMisuraSpazioAncoraDaRiempire(TaskDiOttimizzazione.ItemsDaOttimizzare)

        End If

        'Ricalcola le quote
        ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(TaskDiOttimizzazione)

        If Math.Abs(SpazioAncoraDaRiempire) < GetTolleranza() Then
            Return OttimizzazioneResult.OttimizzazioneEseguita

        Else
            Return OttimizzazioneResult.OttimizzazioneNONRiuscita
        End If

    End Function
    ''' <summary>
    ''' Placeholders are skipped. Example: a Pannello with nominal 500 now at 497 and a traverso
    ''' with nominal 60 still at 60 give 3.
    ''' </summary>
    Private Function getMisuraSpazioAncoraDaRiempire(ByVal items As List(Of ItemDaOttimizzare)) As Decimal
        Dim MisuraSpazioAncoraDaRiempire As Decimal
        For Each i In items
            If IsNothing(i.serItem) Then
                Continue For
            End If

            MisuraSpazioAncoraDaRiempire += i.getMisuraNominale - i.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
        Next

        Return MisuraSpazioAncoraDaRiempire

    End Function
    ''' <summary>
    ''' True as soon as one item is flagged as free height.
    ''' </summary>
    Private Function esisteElementoConAltezzaLibera(ByVal items As List(Of ItemDaOttimizzare)) As Boolean
        For Each i In items
            If i.isElementoConAltezzaLibera Then
                Return True
            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Rebuilds the analysis from scratch for one task. It recomputes each discretised Pannello
    ''' height from its stecche count at the nominal step and collects the pannelli with passo
    ''' variabile and the section-optimisable traversi, with their room to grow or shrink. It also
    ''' sums the total gap.
    ''' </summary>
    Private Sub eseguiAnalisi_TaskOttimizzazioneMisure(ByVal Task As TaskDiOttimizzazione)
        Dim esito As New EsitoAnalisiOttimizzazione()
        Task.esitoAnalisiOttimizzazioneMisure = esito

        For Each item As ItemDaOttimizzare In Task.ItemsDaOttimizzare

            'Pannelli
            If TypeOf item.serItem Is Pannello Then
                ' The working measure is reset here from the stecche count, so a new analysis
                ' discards any earlier step change on this item.
                If item.getPannello.isPannelloConMisureDiscretizzate Then
                    'Esegue l'analisi e valutazione dei dati
                    item.Misura_ConsiderandoStatoAttualeDiOttimizzazione = item.getPannello.getHConsiderandoStecche_ConsiderandoPassoNominale(item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)

                    If item.getPannello.hasSteccheConPassoVariabile() AndAlso item.getPannello.isRichiestaOttimizzazionePassoStecche Then
                        esito.listaPannelliDaOttimizzare.Add(item)

                        'Lo scostamento deve essere calcolato solo sul Pannello
                        If DirectCast(item.serItem, Pannello).isPannelloConMisureDiscretizzate Then
                            ' Rounded to 2 decimals and ignored below the tolerance. Example:
                            ' nominal 500 and height 499.80 give 0.20, which is ignored, while
                            ' 499.50 gives 0.50, which is added.
                            Dim Scostamento As Decimal = item.getMisuraNominale - item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                            Scostamento = Math.Round(Scostamento, 2)
                            If Math.Abs(Scostamento) < GetTolleranza() Then
                                Scostamento = 0
                            Else
                                esito.STECCHE_ScostamentoTotaleDaCorreggere += Scostamento
                            End If
                        End If

                        item.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione = item.getPannello.getH_ConEspansioneMassima(item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                        item.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione = item.getPannello.getH_ConContrazioneMassima(item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)

                        esito.STECCHE_spazioRecuperabileInEspansione += item.getSpazioRecuperabileConEspansioneStecche
                        esito.STECCHE_spazioRecuperabileInContrazione += item.getSpazioRecuperabileConContrazioneStecche

                    Else
                        Dim Scostamento As Decimal = item.getMisuraNominale - item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                        'Ignora la variazione
                    End If
                Else
                    'Non essendo un pannello con misure discretizzate un min max esula dall'ottimizzazione
                End If

                'Divisori e Affiancati
            ElseIf (TypeOf item.serItem Is Affiancato OrElse TypeOf item.serItem Is Divisore) Then

                Dim traversoPrincipaleX_Spazi As New traversoPerOttimizzazioneSezione()
                traversoPrincipaleX_Spazi.oItem = item

                ' Traversi without section optimisation skip the gap tally. Their working measure
                ' equals their nominal, so they would add 0 anyway.
                If traversoPrincipaleX_Spazi.isRichiestaOttimizzazioneSezione = False Then
                    Continue For
                End If


                ' The section at analysis time is stored so that the later interpolation starts
                ' from it.
                traversoPrincipaleX_Spazi.sezione_attuale = item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                esito.TRAVERSI_spazioRecuperabileInEspansione += traversoPrincipaleX_Spazi.getSpazioRecuperabileInEspansione
                esito.TRAVERSI_spazioRecuperabileInContrazione += traversoPrincipaleX_Spazi.getSpazioRecuperabileInContrazione

                esito.listaTraversiDaOttimizzare.Add(traversoPrincipaleX_Spazi)


            End If
            ' Every item with a serItem adds its nominal minus its working measure; placeholders
            ' add nothing.
            If IsNothing(item.serItem) = False Then
                'Verifica quanto spazio è ancora da riempire(positivo) o va sottratto (negativo)
                esito.SpazioDaRiempireRispettoAiValoriNominali += item.getMisuraNominale - item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione

            End If
        Next



    End Sub
    ''' <summary>
    ''' Sets every listed Pannello back to its nominal measure. It reports OttimizzazioneImpossibile
    ''' when one of them lacks room: on expansion when the room is at most the gap, on contraction
    ''' when it is strictly less. Example: a gap of 5 with room 5 is flagged, a gap of -5 with room
    ''' 5 is not.
    ''' </summary>
    Private Function esegui_Ottimizzazione_PortaPannelliAMisuraNominale(ByVal esitoAnalisiOttimizzazioneStecche As EsitoAnalisiOttimizzazione) As esitoPassoDiOttimizzazione
        Dim ScostamentoNonAMisuraSoddisfatto As Boolean = False

        For Each item In esitoAnalisiOttimizzazioneStecche.listaPannelliDaOttimizzare
            Dim scostamentoDaRipianare As Decimal = item.getMisuraNominale - item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
            If scostamentoDaRipianare <> 0 Then
                If scostamentoDaRipianare > 0 Then
                    'Deve espandere una o + stecche
                    If item.getSpazioRecuperabileConEspansioneStecche() <= scostamentoDaRipianare Then
                        ScostamentoNonAMisuraSoddisfatto = True

                    End If

                Else
                    'Deve contrarre una o + stecche
                    If item.getSpazioRecuperabileConContrazioneStecche() < Math.Abs(scostamentoDaRipianare) Then
                        ScostamentoNonAMisuraSoddisfatto = True

                    End If
                End If
            End If

            'AggiornamentoDellaMisuraImpostandoIlNominale
            item.Misura_ConsiderandoStatoAttualeDiOttimizzazione = item.getMisuraNominale
        Next

        If ScostamentoNonAMisuraSoddisfatto = False Then
            Return esitoPassoDiOttimizzazione.OttimizzazioneRiuscita
        Else
            Return esitoPassoDiOttimizzazione.OttimizzazioneImpossibile
        End If

    End Function

    Private Shared Sub NOTE_OttimizzazioneSteccheAPassoVariabile()

    End Sub

    Friend Shared Sub NOTE_VariazioneMisuraPannelloStecche()

    End Sub
    ''' <summary>
    ''' Does nothing when no Pannello qualifies. Otherwise the full gap goes to the shared-step
    ''' method.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_EspansionePassoSteccheConPassoVariabile(ByVal esitoAnalisiOttimizzazione As EsitoAnalisiOttimizzazione)

        NOTE_OttimizzazioneSteccheAPassoVariabile()

        If esitoAnalisiOttimizzazione.listaPannelliDaOttimizzare.Count = 0 Then
            'Non ci sono pannelli stecche da sistemare
        Else

            Dim spazioDaRiempireDaStecche As Decimal = esitoAnalisiOttimizzazione.SpazioDaRiempireRispettoAiValoriNominali
            NOTE_VariazioneMisuraPannelloStecche()
            If IsAttivaOpzioneOttimizzaSteccheConPassoIdentico() Then
                'Variazione Passo identico-------------
                EseguiVariazionePannelliConStecche_MetodoPassoUnico(esitoAnalisiOttimizzazione.listaPannelliDaOttimizzare, spazioDaRiempireDaStecche)

            Else
                'variazione percentuale dello spazio a disposizione

                Dim percentualeSulloSpazioDisponibile As Decimal
                ' Ratio of the gap to the recoverable room, capped at 1. Example: a gap of 2 with
                ' room 8 gives 0.25, so each Pannello grows by a quarter of its own room.
                If esitoAnalisiOttimizzazione.STECCHE_spazioRecuperabileInEspansione > spazioDaRiempireDaStecche Then
                    percentualeSulloSpazioDisponibile = spazioDaRiempireDaStecche / esitoAnalisiOttimizzazione.STECCHE_spazioRecuperabileInEspansione
                Else
                    percentualeSulloSpazioDisponibile = 1

                End If


                'Modifica la variazione 
                EseguiEspansionePannelliConStecche_MetodoVariazionePercentuale(esitoAnalisiOttimizzazione.listaPannelliDaOttimizzare, percentualeSulloSpazioDisponibile)

            End If

        End If
    End Sub
    ''' <summary>
    ''' Same as the expansion, but the gap is negated before it reaches the shared-step method. The
    ''' ratio computed here serves only the percentage branch.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_ContrazionePassoSteccheConPassoVariabile(ByVal esitoAnalisiOttimizzazione As EsitoAnalisiOttimizzazione)
        NOTE_OttimizzazioneSteccheAPassoVariabile()

        If esitoAnalisiOttimizzazione.listaPannelliDaOttimizzare.Count = 0 Then
            'Non ci sono pannelli stecche da sistemare
        Else

            Dim spazioDaContrarre As Decimal = Math.Abs(esitoAnalisiOttimizzazione.SpazioDaRiempireRispettoAiValoriNominali)
            Dim percentualeSulloSpazioDisponibile As Decimal
            If esitoAnalisiOttimizzazione.STECCHE_spazioRecuperabileInContrazione > spazioDaContrarre Then
                percentualeSulloSpazioDisponibile = spazioDaContrarre / esitoAnalisiOttimizzazione.STECCHE_spazioRecuperabileInContrazione
            Else
                percentualeSulloSpazioDisponibile = 1

            End If
            NOTE_VariazioneMisuraPannelloStecche()
            If IsAttivaOpzioneOttimizzaSteccheConPassoIdentico() Then
                'Variazione Passo identico-------------
                EseguiVariazionePannelliConStecche_MetodoPassoUnico(esitoAnalisiOttimizzazione.listaPannelliDaOttimizzare, -spazioDaContrarre)

            Else


                'Modifica la variazione 
                EseguiContrazionePannelliConStecche_MetodoVariazionePercentuale(esitoAnalisiOttimizzazione.listaPannelliDaOttimizzare, percentualeSulloSpazioDisponibile)

            End If
        End If

    End Sub
    ''' <summary>
    ''' With ratio 1 each Pannello jumps to its HMax rounded to 4 decimals; otherwise it grows by
    ''' its own room times the ratio. Clearing PassoSteccheDesiderato makes riassegnaQuote derive
    ''' the step from the final height instead.
    ''' </summary>
    Private Sub EseguiEspansionePannelliConStecche_MetodoVariazionePercentuale(ByVal listaPannelliDaOttimizzare As List(Of ItemDaOttimizzare),
                                                                  ByVal percentualeSulloSpazioDisponibile As Decimal)
        Dim esito As New EsitoRipartizioneSpazi

        For Each item As ItemDaOttimizzare In listaPannelliDaOttimizzare
            If percentualeSulloSpazioDisponibile = 1 Then
                Dim diff As Decimal = item.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione - item.Misura_ConsiderandoStatoAttualeDiOttimizzazione
                item.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(item.HMax_ConMassimaEspansione_ConsiderandoStatoAttualeDiOttimizzazione, 4)
                esito.variazioneApplicata += diff
            Else

                Dim valoreVariazione As Decimal = item.getSpazioRecuperabileConEspansioneStecche() * percentualeSulloSpazioDisponibile

                item.Misura_ConsiderandoStatoAttualeDiOttimizzazione += valoreVariazione
                esito.variazioneApplicata += valoreVariazione

            End If
            item.PassoSteccheDesiderato = Nothing

        Next

    End Sub

    Private Sub EseguiContrazionePannelliConStecche_MetodoVariazionePercentuale(ByVal listaPannelliDaOttimizzare As List(Of ItemDaOttimizzare),
                                                                  ByVal percentualeSulloSpazioDisponibile As Decimal)
        Dim esito As New EsitoRipartizioneSpazi

        For Each item As ItemDaOttimizzare In listaPannelliDaOttimizzare
            ' With ratio 1 each Pannello drops to its HMin rounded to 4 decimals. As in the
            ' expansion, PassoSteccheDesiderato is cleared so that the step is later derived from
            ' the height.
            If percentualeSulloSpazioDisponibile = 1 Then
                Dim diff As Decimal = item.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione - item.Misura_ConsiderandoStatoAttualeDiOttimizzazione
                item.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(item.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione, 4)
                esito.variazioneApplicata += diff
            Else

                Dim valoreVariazione As Decimal = item.HMin_ConMassimaContrazione_ConsiderandoStatoAttualeDiOttimizzazione -
                                                        item.Misura_ConsiderandoStatoAttualeDiOttimizzazione * percentualeSulloSpazioDisponibile

                item.Misura_ConsiderandoStatoAttualeDiOttimizzazione -= valoreVariazione
                esito.variazioneApplicata += valoreVariazione

            End If

            item.PassoSteccheDesiderato = Nothing

        Next

    End Sub

    ''' <summary>
    ''' Finds one step, shared by all listed pannelli, that moves their summed height by
    ''' VariazioneDaApplicare within GetTolleranza. It starts from the first Pannello's nominal step
    ''' and corrects it by the remaining difference spread over the spaces between stecche. Once the
    ''' target has been missed from both sides it switches to bisection. The callers only pass
    ''' non-empty lists.
    ''' </summary>
    Private Sub EseguiVariazionePannelliConStecche_MetodoPassoUnico(ByVal listaPannelliDaOttimizzare As List(Of ItemDaOttimizzare),
                                                                  ByVal VariazioneDaApplicare As Decimal)

        'Verifica quale altezza complessiva dei pannelli occorre ottenere
        Dim accAltezzaPannellixStato As Decimal = 0
        Dim accAltezzaPannelliFinale As Decimal = 0
        For Each pannello As ItemDaOttimizzare In listaPannelliDaOttimizzare
            accAltezzaPannellixStato += pannello.Misura_ConsiderandoStatoAttualeDiOttimizzazione
        Next
        ' Example: two pannelli at 500 and 300 with a variation of 6 give a target of 806.
        accAltezzaPannelliFinale = accAltezzaPannellixStato + VariazioneDaApplicare

        'Parte dal passo nominale delle stecche
        Dim passoStecche As Decimal? = listaPannelliDaOttimizzare(0).getPannello.getParametroStecche_PassoNominale()
        If passoStecche Is Nothing Then
            Throw New Exception("Impossibile calcolare il passo delle stecche: impossibile determinare il valore nominale!")
        End If

        'Confronta l'altezza ottenibile con il passo attuale con quella desiderata
        'e modifica il passo delle stecche portandolo alla misura precisa imposta per quanto possibile
        Dim iter As Integer = 0
        Dim StopAlPassoSuperiore As Decimal = 0
        Dim StopAlPassoInferiore As Decimal = 0

        Do


            'Porta la misura al decimillesimo di mm arrotondandola a 4 cifre
            'Quindi anche se faccio + controlli la misura non devia, al + oscilla di 1/10000 di mm.....il 2000mm diventano 1999,999
            passoStecche = Math.Round(passoStecche.Value, 4)

            Dim AltezzaPannelloFinaleSeUsiamoPassoAttuale As Decimal = 0
            Dim StecchePannellixStato As Integer = 0

            For Each pannello As ItemDaOttimizzare In listaPannelliDaOttimizzare
                'Genera le misure ottimizzate
                pannello.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(pannello.getPannello.getHConsiderandoStecche(pannello.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione, passoStecche), 4)

                AltezzaPannelloFinaleSeUsiamoPassoAttuale += pannello.Misura_ConsiderandoStatoAttualeDiOttimizzazione

                ' Counts the spaces between stecche: n stecche give n−1. Example: 10 and 8 stecche
                ' give 16.
                StecchePannellixStato += (pannello.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione - 1)
            Next
            Dim DifferenzaTraVariazioneDesideratoEAttuale As Decimal = accAltezzaPannelliFinale - AltezzaPannelloFinaleSeUsiamoPassoAttuale

            ' Stops when the total is within tolerance, or when both bounds are set and lie less
            ' than 0.001 apart; in that second case the current step is kept even if the total is
            ' still off.
            If Math.Abs(DifferenzaTraVariazioneDesideratoEAttuale) < GetTolleranza() OrElse
                (StopAlPassoSuperiore > 0 AndAlso StopAlPassoInferiore > 0 AndAlso
                Convert.ToDouble(Math.Abs(StopAlPassoSuperiore - StopAlPassoInferiore)) < 0.001) Then
                'Siamo OK con il passo Attuale
                Exit Do

            Else
                'Non siamo OK con il passo

                iter += 1
                ' An exception is raised when an eleventh correction would be needed. Nothing
                ' between here and OttimizzaMisureDelSerramento catches it, so it ends the whole
                ' optimisation.
                If iter > 10 Then
                    Throw New Exception("Impossibile calcolare il passo delle stecche: il dato non converge a un valore stabile!")
                End If

                ' The total is short of the target, so the current step becomes
                ' StopAlPassoSuperiore. Until a step has been found too large, the step grows
                ' linearly: a difference of 4 over 16 spaces adds 0.25. After that it bisects with
                ' StopAlPassoInferiore.
                If DifferenzaTraVariazioneDesideratoEAttuale > 0 Then
                    'DEVE SEMPRE ALLARGARE....SEMPRE
                    StopAlPassoSuperiore = passoStecche.Value
                    If StopAlPassoInferiore = 0 Then
                        ' Needs at least one Pannello with two or more stecche; with zero spaces
                        ' the Decimal division throws DivideByZeroException.
                        passoStecche += (DifferenzaTraVariazioneDesideratoEAttuale / StecchePannellixStato)

                    Else
                        passoStecche = (passoStecche + StopAlPassoInferiore) / 2

                    End If

                Else
                    'DEVE SEMPRE RESTRINGERE....SEMPRE
                    StopAlPassoInferiore = passoStecche.Value

                    If StopAlPassoSuperiore = 0 Then
                        passoStecche += (DifferenzaTraVariazioneDesideratoEAttuale / StecchePannellixStato)

                    Else
                        passoStecche = (passoStecche + StopAlPassoSuperiore) / 2

                    End If
                End If
            End If


        Loop

        'Impostiamo il passo stecche trovato sui pannelli
        For Each item In listaPannelliDaOttimizzare
            ' Every Pannello gets the same step; riassegnaQuote later applies it through
            ' setStecche_PassoOttimizzato_VerificandoMinMax.
            item.PassoSteccheDesiderato = passoStecche
        Next

    End Sub
    ''' <summary>
    ''' Spreads the gap over the traversi in proportion to each one's room to grow. Example: a
    ''' traverso at 60 with max 70, a total room of 10 and a gap of 5 give ratio 0.5 and a new
    ''' section of 65. When the total room is smaller than the gap, every traverso goes to its max.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_AumentaSezioneTraversi(ByVal task As TaskDiOttimizzazione, ByVal spazioDaRiempire As Decimal)
        'perc iniziale di valore da ottenere come espansione
        Dim RapportoDiEspsnTraversi As Decimal

        Dim esito As EsitoAnalisiOttimizzazione = task.esitoAnalisiOttimizzazioneMisure
        If esito.TRAVERSI_spazioRecuperabileInEspansione >= spazioDaRiempire Then
            RapportoDiEspsnTraversi = spazioDaRiempire / esito.TRAVERSI_spazioRecuperabileInEspansione
        Else
            RapportoDiEspsnTraversi = 1

        End If

        For Each traverso In esito.listaTraversiDaOttimizzare
            If RapportoDiEspsnTraversi = 1 Then
                traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = traverso.oItem.getSezioneMax
            Else
                traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = traverso.sezione_attuale + (traverso.oItem.getSezioneMax - traverso.sezione_attuale) * RapportoDiEspsnTraversi
                traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 4)

            End If
        Next

    End Sub
    ''' <summary>
    ''' Mirror of the expansion, but ratio 1 is also used when the room equals the excess exactly.
    ''' Example: section 60, min 54, total room 6 and excess 3 give 57.
    ''' </summary>
    Private Sub esegui_Ottimizzazione_DiminuisciSezioneTraversi(ByVal task As TaskDiOttimizzazione, ByVal spazioDaContrarre As Decimal)
        'perc iniziale di valore da ottenere come contrazione
        Dim RapportoDiEspsnTraversi As Decimal

        Dim esito As EsitoAnalisiOttimizzazione = task.esitoAnalisiOttimizzazioneMisure
        If esito.TRAVERSI_spazioRecuperabileInContrazione > spazioDaContrarre Then
            RapportoDiEspsnTraversi = spazioDaContrarre / esito.TRAVERSI_spazioRecuperabileInContrazione
        Else
            RapportoDiEspsnTraversi = 1

        End If

        For Each traverso In esito.listaTraversiDaOttimizzare
            If RapportoDiEspsnTraversi = 1 Then
                traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = traverso.oItem.getSezioneMin
            Else
                traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = traverso.sezione_attuale + (traverso.oItem.getSezioneMin - traverso.sezione_attuale) * RapportoDiEspsnTraversi
                traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione = getValoreArrotondato(traverso.oItem.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 4)

            End If
        Next


    End Sub
    ''' <summary>
    ''' Turns working measures into final INF and SUP quotes by propagating from items that already
    ''' have one. An item with one quote gets the other from its measure. An item with none takes
    ''' its INF from the previous item's SUP minus its own sormonto, or its SUP from the next item's
    ''' INF plus that item's sormonto.
    ''' </summary>
    Private Sub ridefinisciQuote_ScaricandoLoScostamentoSullElementoLibero(ByVal TaskDiOttimizzazione As TaskDiOttimizzazione)
        Dim Loop1 As Boolean = True
        Dim numIter1 As Integer = 0

        Dim IndexPassato_UltimoIndexConQuotaCertificata As Integer = 0   'Serve a ottimizzare i tempi di lavoro captando l'ultimo elemento che ha una quota certificata


        Dim items As List(Of ItemDaOttimizzare) = TaskDiOttimizzazione.ItemsDaOttimizzare

        Do While Loop1

            Loop1 = False
            numIter1 += 1

            ' Guards against endless restarts: a pass beyond twice the item count plus one raises
            ' an exception, so with 5 items the 12th pass throws.
            If numIter1 > items.Count * 2 + 1 Then
                numIter1 = numIter1
                Throw New Exception("Errore durante il ciclo di ottimizzazione con elemento libero in altezza")
            End If

            Dim HoTrovatoUnaQuotaSuperiore As Boolean = False
            For i As Integer = IndexPassato_UltimoIndexConQuotaCertificata To items.Count - 1
                Dim item As ItemDaOttimizzare = items(i)

                ' Free items receive no quotes. Example: frame INF (final INF 0, measure 80), a
                ' free Pannello, then frame SUP (final SUP 2000, measure 80): the first gets SUP
                ' 80, the last gets INF 1920, and the Pannello keeps the 1840 between them.
                If item.isElementoConAltezzaLibera Then
                    If i = IndexPassato_UltimoIndexConQuotaCertificata + 1 Then
                        IndexPassato_UltimoIndexConQuotaCertificata = i
                    End If
                Else

                    If item.quotaFinale_INF IsNot Nothing Then

                        'Trovato che ha una quota inferiore Se c'è un elemento senza quota mi predispongo come se io inserissi la quota superiore a suo favore
                        If item.quotaFinale_SUP Is Nothing Then
                            ' Example: INF 0 and measure 80 give SUP 80. The certified index only
                            ' advances over items that are contiguous with it.
                            item.quotaFinale_SUP = item.quotaFinale_INF + item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                            HoTrovatoUnaQuotaSuperiore = True
                        End If

                        If i = IndexPassato_UltimoIndexConQuotaCertificata + 1 Then
                            IndexPassato_UltimoIndexConQuotaCertificata = i
                        End If
                        Continue For
                    End If

                    ' Known SUP only: INF is derived back from the measure, so SUP 2000 and
                    ' measure 80 give 1920.
                    If item.quotaFinale_SUP IsNot Nothing Then

                        If item.quotaFinale_INF IsNot Nothing Then
                            'già, come è possibile che ci sia un errore in QuotaSup?????
                        Else
                            'Trovato che ha una quota Superiore Se c'è un elemento senza quota mi predispongo come se io inserissi la quota inferiore a suo favore
                            item.quotaFinale_INF = item.quotaFinale_SUP - item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione

                            'Trovata un quota Inferiore
                            HoTrovatoUnaQuotaSuperiore = True

                        End If
                        Continue For
                    End If
                End If

                'Se un elemento non ha nessuna quota ragionevolmente per ora l'Ottimizzazione Generale non è risolvibile
                'Quindi è necessario un nuovo ciclo
                Loop1 = True

                ' Continue Do restarts the scan from the certified index, so each derived quote is
                ' visible to the items before it on the next pass.
                If item.quotaFinale_INF Is Nothing AndAlso i > 0 Then
                    Dim ItemPrecedente As ItemDaOttimizzare = items(i - 1)
                    If ItemPrecedente.quotaFinale_SUP IsNot Nothing Then
                        item.quotaFinale_INF = ItemPrecedente.quotaFinale_SUP.Value - item.sormontoDaElementoPrecedente
                        Continue Do
                    End If
                End If

                'Se manca la quota superiore devo ottenerla dall'inferiore del prox elemento
                If item.quotaFinale_SUP Is Nothing AndAlso i < items.Count - 1 Then
                    Dim ItemSuccessivo As ItemDaOttimizzare = items(i + 1)
                    If ItemSuccessivo.quotaFinale_INF IsNot Nothing Then
                        item.quotaFinale_SUP = ItemSuccessivo.quotaFinale_INF.Value + ItemSuccessivo.sormontoDaElementoPrecedente
                        Continue Do
                    End If
                End If

            Next

            'Questa condizione forza l'ottenimento del confronto con il 
            'puntatore di indice che Verifica le quote precedenti
            If HoTrovatoUnaQuotaSuperiore = False AndAlso IndexPassato_UltimoIndexConQuotaCertificata < items.Count - 1 Then

                ' When a pass derives nothing, the item at the certified index gets its SUP from
                ' INF plus its measure and the index moves on, which forces progress.
                Dim item As ItemDaOttimizzare = items(IndexPassato_UltimoIndexConQuotaCertificata)
                item.quotaFinale_SUP = item.quotaFinale_INF + item.getMisura_ConsiderandoStatoAttualeDiOttimizzazione
                IndexPassato_UltimoIndexConQuotaCertificata += 1
            End If

        Loop

        'Reimposta lo stato dei pannelli
        For i As Integer = 0 To items.Count - 1
            Dim item As ItemDaOttimizzare = items(i)
            If TypeOf item.serItem Is Pannello Then
                ' serItem is shared with the originals, so every attempted task, winning or not,
                ' marks the real Pannello as ottimizzazioneEffettuata.
                DirectCast(item.serItem, Pannello).statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneEffettuata
            End If
        Next

        TaskDiOttimizzazione.SommaErroriSuiDivisori = 0

        ' Ranking figure for ottimizzaItemsSubList: the sum over divisori of the absolute
        ' difference between nominal and final INF. Example: one divisor with nominal 800 ending
        ' at 803.5 and another with nominal 1200 ending at 1199 give 4.5.
        For i As Integer = 0 To items.Count - 1
            Dim item As ItemDaOttimizzare = items(i)
            If TypeOf item.serItem Is Divisore Then
                Dim erroreFinoX_QuotaDesiderataInf As Decimal = item.quotaNominale_INF - item.quotaFinale_INF
                TaskDiOttimizzazione.SommaErroriSuiDivisori += Math.Abs(erroreFinoX_QuotaDesiderataInf)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the winning values from the anta 1 items onto their serItem objects, rounded to 2
    ''' decimals. It then copies the left sub-luce of each Montante onto its sibling sub-lights.
    ''' </summary>
    Private Sub riassegnaQuoteComeDaOttimizzazione(ByVal itemsWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        For Each item As ItemDaOttimizzare In itemsWithInfo.itemsOggettoDiOttimizzazione

            Try


                If IsNothing(item.serItem) Then
                    Continue For
                End If
                If TypeOf item.serItem Is Affiancato Then
                    Dim aff As Affiancato = DirectCast(item.serItem, Affiancato)
                    If aff.isRichiestaOttimizzazioneSezione Then
                        aff.setSezioneOttimizzata(getValoreArrotondato(item.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 2))
                    End If

                ElseIf TypeOf item.serItem Is Divisore Then
                    Dim div As Divisore = DirectCast(item.serItem, Divisore)
                    ' A divisor gets its optimised INF when it has section optimisation, and also
                    ' when it has no absolute quote. One with an absolute quote and no section
                    ' request keeps its quote.
                    If div.isRichiestaOttimizzazioneSezione() AndAlso item.quotaFinale_INF IsNot Nothing Then
                        div.setQuotaINF_Ottimizzata(getValoreArrotondato(item.quotaFinale_INF, 2))
                    End If


                    If div.isRichiestaOttimizzazioneSezione Then
                        div.setSezioneOttimizzata(getValoreArrotondato(item.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 2))
                    End If

                    If div.hasQuotaAssoluta = False Then
                        If item.quotaFinale_INF IsNot Nothing Then
                            div.setQuotaINF_Ottimizzata(getValoreArrotondato(item.quotaFinale_INF, 2))
                        End If
                    End If

                ElseIf TypeOf item.serItem Is Pannello Then
                    Dim pan As Pannello = DirectCast(item.serItem, Pannello)

                    If pan.isPannelloConMisureDiscretizzate = False Then
                        pan.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                        Continue For


                    Else
                        If pan.isRichiestaOttimizzazioneStecche = True Then
                            pan.setStecche_NumeroOttimizzato(item.numeroStecche_ConsiderandoStatoAttualeDiOttimizzazione)
                        End If

                        ' A step from the shared-step method is applied with the min/max check.
                        ' After a percentage change the step is derived from the height instead.
                        If pan.isRichiestaOttimizzazionePassoStecche = True AndAlso pan.hasSteccheConPassoVariabile = True Then
                            If pan.isRichiestaOttimizzazionePassoStecche Then
                                If item.PassoSteccheDesiderato IsNot Nothing Then
                                    pan.setStecche_PassoOttimizzato_VerificandoMinMax(item.PassoSteccheDesiderato)

                                Else
                                    Dim altezzaPannello As Decimal = getValoreArrotondato(item.Misura_ConsiderandoStatoAttualeDiOttimizzazione, 2)
                                    pan.ImpostaPassoStecche_da_MisuraDaOttenere(altezzaPannello)

                                End If

                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try

        Next


        For Each luce In itemsWithInfo.listaLuciConMontanti
            ' Only the first divisor is read; it is the Montante that caused this luce to be
            ' recorded.
            Dim divisore As Divisore = luce.listaDivisori()(0)
            Dim luceSx As Luce = divisore.getLuceSx()

            ' Each sibling sub-luce is paired with a fresh list for the left one, built by the
            ' same traversal. Positions match only when both sides have the same structure, and
            ' ImpostaLaStessaOttimizzazione skips pairs of different length.
            For Each item In luce.listaSubLuci
                'Nell'elenco bisogna eliminare la luce sx che è già stata trattata come confine
                If item.Equals(luceSx) = False Then
                    Dim itemWithInfoSubLuceSx As New ItemsDaOttimizzare_WithInfoAgg()
                    popolaListaMisureDaOttimizzare_x_Luce(luceSx, itemWithInfoSubLuceSx)

                    Dim itemWithInfoSubLuce As New ItemsDaOttimizzare_WithInfoAgg()
                    popolaListaMisureDaOttimizzare_x_Luce(item, itemWithInfoSubLuce)

                    Me.ImpostaLaStessaOttimizzazione(itemWithInfoSubLuceSx.itemsOggettoDiOttimizzazione, itemWithInfoSubLuce.itemsOggettoDiOttimizzazione)


                End If

            Next
        Next

    End Sub
    ''' <summary>
    ''' Reached only after anta 1 produced items, which requires _ser's GruppoAnte to exist. Each
    ''' anta from 2 on is flattened the same way and receives anta 1's values by position.
    ''' </summary>
    Private Sub ImpostaLaStessaOttimizzazionePerTutteLeAnte(ByVal itemsOttimizzatiWithInfo As ItemsDaOttimizzare_WithInfoAgg)

        Dim numeroAnte As Integer = _ser.getTelaio.getLuce1.getGruppoAnte.getNumeroAnte
        For i As Integer = 2 To numeroAnte
            'Per le ante dalla 2 in poi esegue la duplicazione
            Dim itemsDaOttimizzareAnta_i As New ItemsDaOttimizzare_WithInfoAgg()
            Me.popolaListaItemsDaOttimizzare(i, itemsDaOttimizzareAnta_i)

            ImpostaLaStessaOttimizzazione(itemsOttimizzatiWithInfo.itemsOggettoDiOttimizzazione, itemsDaOttimizzareAnta_i.itemsOggettoDiOttimizzazione)

        Next

    End Sub
    ''' <summary>
    ''' Copies by position from serItem values already written, so it must run after
    ''' riassegnaQuoteComeDaOttimizzazione. Lists of different length are left untouched, and pairs
    ''' with a missing target serItem or a different type are skipped.
    ''' </summary>
    Private Sub ImpostaLaStessaOttimizzazione(ByVal itemsOttimizzati As List(Of ItemDaOttimizzare), ByVal itemsDaOttimizzare As List(Of ItemDaOttimizzare))

        If itemsOttimizzati.Count <> itemsDaOttimizzare.Count Then
            'Non ottimizza
            Return
        End If

        For i As Integer = 0 To itemsOttimizzati.Count - 1
            Dim itemOttimizzato As ItemDaOttimizzare = itemsOttimizzati(i)
            Dim item As ItemDaOttimizzare = itemsDaOttimizzare(i)
            Try


                If IsNothing(item.serItem) Then
                    Continue For
                End If
                If item.serItem.GetType() <> itemOttimizzato.serItem.GetType() Then
                    Continue For
                End If

                If TypeOf item.serItem Is Affiancato Then
                    Dim affOtt As Affiancato = DirectCast(itemOttimizzato.serItem, Affiancato)
                    Dim aff As Affiancato = DirectCast(item.serItem, Affiancato)
                    ' For Affiancato the source's request flag decides. For Divisore the target's
                    ' flag governs the section and the quote, and the source's absolute-quote flag
                    ' governs the extra quote copy.
                    If affOtt.isRichiestaOttimizzazioneSezione Then
                        aff.setSezioneOttimizzata(itemOttimizzato.serItem.getSezione)
                    End If

                ElseIf TypeOf item.serItem Is Divisore Then
                    Dim divOttimizzato As Divisore = DirectCast(itemOttimizzato.serItem, Divisore)
                    Dim div As Divisore = DirectCast(item.serItem, Divisore)
                    If div.isRichiestaOttimizzazioneSezione Then
                        If divOttimizzato.getQuotaINF_Ottimizzata IsNot Nothing Then
                            div.setQuotaINF_Ottimizzata(divOttimizzato.getQuotaINF_Ottimizzata)
                        End If
                    End If

                    If div.isRichiestaOttimizzazioneSezione Then
                        div.setSezioneOttimizzata(itemOttimizzato.serItem.getSezione)
                    End If

                    If divOttimizzato.hasQuotaAssoluta = False Then
                        If divOttimizzato.getQuotaINF_Ottimizzata IsNot Nothing Then
                            div.setQuotaINF_Ottimizzata(divOttimizzato.getQuotaINF_Ottimizzata)
                        End If
                    End If

                ElseIf TypeOf item.serItem Is Pannello Then
                    Dim panOttimizzato As Pannello = DirectCast(itemOttimizzato.serItem, Pannello)
                    Dim pan As Pannello = DirectCast(item.serItem, Pannello)

                    If pan.isPannelloConMisureDiscretizzate = False Then
                        pan.statoPostOttimizzazione = SerItem.StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
                        Continue For
                    End If


                    ' Stecche count and step follow the source Pannello's flags; the step is
                    ' copied without the min/max check used for anta 1.
                    If panOttimizzato.isRichiestaOttimizzazioneStecche = True Then
                        pan.setStecche_NumeroOttimizzato(panOttimizzato.getNumeroSteccheOttimizzate)
                    End If

                    If panOttimizzato.isRichiestaOttimizzazionePassoStecche = True Then
                        pan.setStecche_PassoOttimizzato(panOttimizzato.getPassoStecche_DaProperty)
                    End If


                End If

            Catch ex As Exception
                Throw ex
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Math.Round on Decimal uses banker's rounding by default, so 2.345 becomes 2.34 and 2.355
    ''' becomes 2.36.
    ''' </summary>
    Private Function getValoreArrotondato(ByVal val As Decimal, Optional ByVal NumeroCifreDeciamli As Integer = 2) As Decimal
        Return Math.Round(val, NumeroCifreDeciamli)
    End Function

End Class
