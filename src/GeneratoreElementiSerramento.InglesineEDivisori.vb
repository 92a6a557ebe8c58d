Imports Newtonsoft.Json
Imports System.Drawing

Partial Public Class GeneratoreElementiSerramento

#Region "struttura dell'inglesina"

    Private Sub generaElementiPerInglesina(inglesina As Inglesina)
        Try


            inglesina.listaElementiPerIlDisegno.Clear()
            Dim listaComandiDsuddivisione As New List(Of comandoSuddivisioneInVerticale)
            Dim listaComandiDsuddivisione_singolaAnta As New List(Of comandoSuddivisioneInOrizzontale)

            'ma ho bisogno dei pesi delle due luci Coimpreso il Montante
            Dim _altezzaDisponibile As Decimal
            Dim _larghezzaDisponibile As Decimal

            Dim ObjSerramento As Inglesina = inglesina

            If Utility.IsNothing(inglesina._linkedInglesina) Then
                ObjSerramento = inglesina
            Else
                ObjSerramento = inglesina._linkedInglesina
            End If


            ' Height comes from the linked inglesina when one is set, so linked grids share row
            ' heights. Width always comes from this inglesina's own inner border.
            _altezzaDisponibile = ObjSerramento.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax.Value - ObjSerramento.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value
            _larghezzaDisponibile = inglesina.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax.Value - inglesina.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin.Value

            Dim _numRighe_Inglesina As Decimal = inglesina.numRighe
            Dim _numColonne_Inglesina As Decimal = inglesina.numColonne
            Dim _sezioneSuddivisione As Decimal = inglesina.sezione
            Dim _larghezzaNettaNettaVerticale As Decimal
            Dim _altezzaNettaNettaOrizzontale As Decimal
            Dim _pesoColonnaCorrente As Decimal


            ' A 1x1 grid leaves listaElementiPerIlDisegno empty, because it was cleared above. It
            ' also never reaches iniziaRidefinizioneListelli.
            If _numRighe_Inglesina <= 1 AndAlso _numColonne_Inglesina <= 1 Then
                Exit Sub
            End If

            ' Example: 1000 wide, 3 columns, section 20 gives 1000 - 2*20 = 960 of net width. With
            ' column weights summing to 3, each weight unit is 320. Rows work the same way on the
            ' height.
            Dim _larghezzaNettaTotaleVerticale As Decimal = _larghezzaDisponibile - (_numColonne_Inglesina - 1) * _sezioneSuddivisione
            _altezzaNettaNettaOrizzontale = (_altezzaDisponibile - (_numRighe_Inglesina - 1) * _sezioneSuddivisione) / inglesina.sommaPesiRipartizioneRighe
            _larghezzaNettaNettaVerticale = _larghezzaNettaTotaleVerticale / inglesina.sommaPesiRipartizioneColonne

            Dim ComandoDsuddivisione As comandoSuddivisioneInVerticale
            Dim ComandoDsuddivisione_singolaAnta As comandoSuddivisioneInOrizzontale

            'Qui mi cremo le suddivisioni
            listaComandiDsuddivisione.Clear()

            'comincio dalle colonne (suddivisione in verticale)
            Dim _flagPrimaVolta As Boolean = True
            ' Every column but the last gets a fixed width followed by a bar of width sezione. The
            ' last column gets Nothing and takes what is left. The number of bars here follows
            ' pesiRipartizioneColonne.Count, while the net width above used numColonne, so the two
            ' are expected to match.
            For I = 0 To inglesina.pesiRipartizioneColonne.Count - 2
                _pesoColonnaCorrente = inglesina.pesiRipartizioneColonne.Item(I)

                ComandoDsuddivisione = New comandoSuddivisioneInVerticale
                ComandoDsuddivisione.distanza_BordoSX_BordoDX = _larghezzaNettaNettaVerticale * _pesoColonnaCorrente
                listaComandiDsuddivisione.Add(ComandoDsuddivisione)

                If _flagPrimaVolta Then
                    ComandoDsuddivisione.isPrimoElementoSX = True
                    _flagPrimaVolta = False
                End If

                'Aggiungo il montante corrispondente
                ComandoDsuddivisione = New comandoSuddivisioneInVerticale
                ComandoDsuddivisione.distanza_BordoSX_BordoDX = _sezioneSuddivisione
                listaComandiDsuddivisione.Add(ComandoDsuddivisione)
            Next

            'qui aggiungo l'ultima colonna
            ComandoDsuddivisione = New comandoSuddivisioneInVerticale
            ComandoDsuddivisione.distanza_BordoSX_BordoDX = Nothing


            ' With a single weight the loop never ran, so this command is both the first on the
            ' left and the last on the right.
            If _flagPrimaVolta Then
                ComandoDsuddivisione.isPrimoElementoSX = True
                _flagPrimaVolta = False
            End If
            ComandoDsuddivisione.isUltimoElementoDX = True

            listaComandiDsuddivisione.Add(ComandoDsuddivisione)

            'adesso suddivido il poligono con la lista di suddivisione in Verticale
            Dim bIgnoraConflitti As Boolean = inglesina.getSerramento.bOpzioneIgnoraConflittiSuddivisioneDivisori
            Dim lista_BordiSuddivisi As List(Of Bordo) = suddividiPoligonoInVerticale_e_ImpostaBordi(inglesina.getBordoInterno, listaComandiDsuddivisione, bIgnoraConflitti)
            ' Listelli are collected between iniziaRidefinizioneListelli and
            ' terminaDefinizioneListelli. If anything throws, the catch skips
            ' terminaDefinizioneListelli.
            inglesina.iniziaRidefinizioneListelli()
            Dim listaBordi_montanti As New List(Of Bordo)
            Dim ListelloAggiunto As Listello
            Dim chiaveAnta As String


            For i = 0 To lista_BordiSuddivisi.Count - 1
                ' Commands were built as pane, bar, pane, so even indices of the result are panes
                ' and odd ones are vertical bars. The command order above must be kept for this to
                ' hold.
                If i Mod 2 = 0 Then
                    'è una luce
                    listaBordi_montanti.Add(lista_BordiSuddivisi.Item(i))
                Else
                    'è un montante verticale
                    chiaveAnta = "M" & i.ToString
                    ' The key uses the index in the split list, giving M1, M3, ... unique within
                    ' this inglesina.
                    ListelloAggiunto = inglesina.addListello(chiaveAnta)

                    'qui devo identificare il tetto di testa i tipo V
                    Dim BordoListello As Bordo
                    BordoListello = lista_BordiSuddivisi.Item(i)
                    ' Head segments are marked on the bar's border before it is handed to the
                    ' Listello.
                    BordoListello.setTrattiDiTesta_x_ElementoVerticale()

                    ListelloAggiunto.setBordoEsternoEdInterno(BordoListello)

                    Dim elemento As New Elemento
                    elemento.SetColoreSfondo_FromStr(inglesina.getColore)

                    elemento.rifSerramentoItem = ListelloAggiunto
                    ListelloAggiunto.listaElementiPerIlDisegno.Add(elemento)

                    Dim drawCommand As New Elemento.commandDrawPolygon(elemento)
                    For J = 0 To lista_BordiSuddivisi.Item(i).getNumeroDiVertici - 1
                        Dim VerticeDelPoligono As Bordo.Vertice = lista_BordiSuddivisi.Item(i).getVertice(J)
                        drawCommand.points.Add(VerticeDelPoligono.punto)
                    Next
                    elemento.addDrawCommand(drawCommand)
                End If
            Next
            'qui posso gestire la suddivisione in orizzontale delle luci tra i montanti
            Dim _listaPesiRipartizioneRighe As List(Of Decimal) = inglesina.pesiRipartizioneRighe


            'qui mi cremo le suddivisioni
            listaComandiDsuddivisione_singolaAnta.Clear()

            'comincio dalle righe (suddivisione in orizzontale)
            _flagPrimaVolta = True
            ' Rows are built from the bottom up, walking the weights from the last one down to
            ' index 1. Index 0, the top row, gets Nothing and the leftover height.
            For I = _listaPesiRipartizioneRighe.Count - 1 To 1 Step -1
                _pesoColonnaCorrente = _listaPesiRipartizioneRighe.Item(I)

                ComandoDsuddivisione_singolaAnta = New comandoSuddivisioneInOrizzontale
                ComandoDsuddivisione_singolaAnta.distanza_BordoINF_BordoSUP = _altezzaNettaNettaOrizzontale * _pesoColonnaCorrente
                listaComandiDsuddivisione_singolaAnta.Add(ComandoDsuddivisione_singolaAnta)

                If _flagPrimaVolta Then
                    ComandoDsuddivisione_singolaAnta.isPrimoElementoINF = True
                    _flagPrimaVolta = False
                End If

                'Aggiungo il traverso corrispondente
                ComandoDsuddivisione_singolaAnta = New comandoSuddivisioneInOrizzontale
                ComandoDsuddivisione_singolaAnta.distanza_BordoINF_BordoSUP = _sezioneSuddivisione
                listaComandiDsuddivisione_singolaAnta.Add(ComandoDsuddivisione_singolaAnta)
            Next

            'qui aggiungo l'ultima riga
            ComandoDsuddivisione_singolaAnta = New comandoSuddivisioneInOrizzontale
            ComandoDsuddivisione_singolaAnta.distanza_BordoINF_BordoSUP = Nothing

            If _flagPrimaVolta Then
                ComandoDsuddivisione_singolaAnta.isPrimoElementoINF = True
                _flagPrimaVolta = False
            End If
            ComandoDsuddivisione_singolaAnta.isUltimoElementoSUP = True

            listaComandiDsuddivisione_singolaAnta.Add(ComandoDsuddivisione_singolaAnta)

            Dim contatore As Integer = 0
            ' The same row commands are applied to every pane between vertical bars, so all
            ' columns get the same row heights.
            For Each B In listaBordi_montanti
                contatore += 1
                Dim _lista_BordiSuddivisi As List(Of Bordo) = suddividiPoligonoInOrizzontale_e_ImpostaBordi(B, listaComandiDsuddivisione_singolaAnta, bIgnoraConflitti)

                For i = 0 To _lista_BordiSuddivisi.Count - 1
                    If i Mod 2 <> 0 Then
                        'è un traverso orizzontale
                        chiaveAnta = "T" & i.ToString & "C" & contatore.ToString
                        ' contatore starts at 1 and counts panes, so keys such as T1C1 and T1C2
                        ' stay unique across columns.
                        ListelloAggiunto = inglesina.addListello(chiaveAnta)

                        'qui devo identificare il tetto di testa i tipo V
                        Dim BordoListello As Bordo
                        BordoListello = _lista_BordiSuddivisi.Item(i)
                        BordoListello.setTrattiDiTesta_x_ElementoOrizzontale()

                        ListelloAggiunto.setBordoEsternoEdInterno(BordoListello)

                        Dim elemento As New Elemento
                        elemento.rifSerramentoItem = ListelloAggiunto
                        elemento.SetColoreSfondo_FromStr(inglesina.getColore)

                        ListelloAggiunto.listaElementiPerIlDisegno.Add(elemento)

                        Dim drawCommand As New Elemento.commandDrawPolygon(elemento)
                        For J = 0 To _lista_BordiSuddivisi.Item(i).getNumeroDiVertici - 1
                            Dim VerticeDelPoligono As Bordo.Vertice = _lista_BordiSuddivisi.Item(i).getVertice(J)
                            drawCommand.points.Add(VerticeDelPoligono.punto)
                        Next
                        elemento.addDrawCommand(drawCommand)
                    End If
                Next
            Next
            '---------------------------------------------------
            'se arrivo qui è tutto ok e posso mettere tutti gli elementi dei Listello nella collection degli Elementi definitivi per il disegno
            '---------------------------------------------------
            inglesina.terminaDefinizioneListelli()
        Catch ex As Exception
            ' Only the message of the original exception is carried into the new one.
            Throw New Exception("Errore durante la generazione degli elementi per l'inglesina:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds alternating commands (left light, divisor, light, divisor, ..., rightmost light) and
    ''' splits the inner border with them. luce.listaDivisori must hold at least one divisor,
    ''' because divisore is used after the loop for the rightmost light.
    ''' </summary>
    Private Sub GestisciSuddivisioneConMontanti(luce As Luce)
        'qui lavoro con Divisori di tipo Montante
        Dim logList_suddivisioni_inVerticale As New List(Of comandoSuddivisioneInVerticale)
        Dim divisore As Divisore = Nothing
        Dim distanzaRiferimentoDelDivisore As Nullable(Of Decimal) = Nothing
        Dim isPrimoElemento As Boolean = True
        For Each divisore In luce.listaDivisori
            divisore.RefreshDMProperties()
            Dim ComandoInserimentoLuceSX As New comandoSuddivisioneInVerticale
            ComandoInserimentoLuceSX.rifItemSerramento = divisore.getLuceSx
            If isPrimoElemento Then
                ComandoInserimentoLuceSX.isPrimoElementoSX = True
                isPrimoElemento = False
            End If

            ' A divisor referenced to the left fixes the width of the light on its left. One
            ' referenced to the right leaves its distance pending in
            ' distanzaRiferimentoDelDivisore, and that value then fixes the light on its right,
            ' which is the next command. Lights with neither are sized by their weight.
            If divisore.getRiferimento = SerramentoTYPE.TipoRiferimento.Sinistra Then
                'se il riferimento è a Sinistra
                ComandoInserimentoLuceSX.distanza_BordoSX_BordoDX = divisore.getDistanza_Riferimento_BordoCorrispondente
                distanzaRiferimentoDelDivisore = Nothing
            Else
                'se il riferimento non è a Sinistra posso avere una distanza fissa o una quota che posso ottimizzare piu avanti
                If Not Utility.IsNothing(distanzaRiferimentoDelDivisore) Then
                    ComandoInserimentoLuceSX.distanza_BordoSX_BordoDX = distanzaRiferimentoDelDivisore
                Else
                    'se non c'è una distanzaRiferimento questa luce la suddivido con il suo peso
                    ComandoInserimentoLuceSX.distanza_BordoSX_BordoDX = Nothing
                    ComandoInserimentoLuceSX.pesoPerSuddivisione = divisore.getLuceSx.getPesoPerSuddivisione
                End If
                If divisore.getRiferimento = SerramentoTYPE.TipoRiferimento.Destra Then
                    'se è tornato a Destra è il suo peso standard per la suddivisione
                    distanzaRiferimentoDelDivisore = divisore.getDistanza_Riferimento_BordoCorrispondente
                Else
                    'se è ripartito da Sinistra il suo peso standard per la suddivisione
                    distanzaRiferimentoDelDivisore = Nothing
                End If
            End If
            logList_suddivisioni_inVerticale.Add(ComandoInserimentoLuceSX)


            Dim ComandoInserimentoOggettoDivisore As New comandoSuddivisioneInVerticale
            ComandoInserimentoOggettoDivisore.rifItemSerramento = divisore
            ComandoInserimentoOggettoDivisore.distanza_BordoSX_BordoDX = divisore.getSezione
            'aggiungo le eventuali quote fisse inserite dall'Utente (vincoli per l'ottimizzatore)
            If divisore.hasQuotaAssoluta Then
                ' Absolute quotas reach the splitter as fixed edge positions for the divisor.
                ComandoInserimentoOggettoDivisore.quotaBordoDX = CType(divisore.getQuotaDelBordoDX_SeAssoluta, Decimal?)
                ComandoInserimentoOggettoDivisore.quotaBordoSX = CType(divisore.getQuotaDelBordoSX_SeAssoluta, Decimal?)
            End If

            logList_suddivisioni_inVerticale.Add(ComandoInserimentoOggettoDivisore)
        Next
        ' The rightmost light takes the pending distance of a right-referenced last divisor,
        ' otherwise its weight.
        Dim ComandoInserimentoLuceDX As New comandoSuddivisioneInVerticale
        If Not Utility.IsNothing(distanzaRiferimentoDelDivisore) Then
            ComandoInserimentoLuceDX.distanza_BordoSX_BordoDX = distanzaRiferimentoDelDivisore
        Else
            ComandoInserimentoLuceDX.distanza_BordoSX_BordoDX = Nothing
            ComandoInserimentoLuceDX.pesoPerSuddivisione = divisore.getLuceDx.getPesoPerSuddivisione
        End If
        ComandoInserimentoLuceDX.rifItemSerramento = divisore.getLuceDx
        ComandoInserimentoLuceDX.isUltimoElementoDX = True
        logList_suddivisioni_inVerticale.Add(ComandoInserimentoLuceDX)
        'qui ho fatto tutte le suddivisioni per sezione e per misure speciali
        suddividiPoligonoInVerticale_e_ImpostaBordi(luce.getBordoInterno, logList_suddivisioni_inVerticale, luce.getSerramento.bOpzioneIgnoraConflittiSuddivisioneDivisori)
        'ora qui devo mettere tutti gli elementi per i disegni dei montanti con i divisori con le combazioni di ottimizzazione
        For Each divisori In luce.listaDivisori
            ' The side of each neighbouring light that faces the divisor (DX of the left light, SX
            ' of the right light) is linked to this divisor.
            Dim luceSinistra As Luce = divisori.getLuceSx
            If Not Utility.IsNothing(luceSinistra) Then
                Dim idBordo_SX_andarCercare As Integer = luceSinistra.getBordoInterno.getIndiceDelLato_by_Posizione("DX")
                luceSinistra.getBordoInterno.getVertice(idBordo_SX_andarCercare).TrattoDiBordo.setRiferimentiDelBordo(divisori, "")
            End If
            Dim luceDestra As Luce = divisori.getLuceDx
            If Not Utility.IsNothing(luceDestra) Then
                Dim idBordo_DX_andarCercare As Integer = luceDestra.getBordoInterno.getIndiceDelLato_by_Posizione("SX")
                luceDestra.getBordoInterno.getVertice(idBordo_DX_andarCercare).TrattoDiBordo.setRiferimentiDelBordo(divisori, "")
            End If


            'qui mi trovo un Divisore e devo metterci con precisione i bordi
            'e devo generare un elemento per i disegni se devo mettere degli elementi suddivisione per il divisore subito
            divisori.listaElementiPerIlDisegno.Clear()
            ' The first element is drawn from the inner border before any extension. The second
            ' one below is drawn from the border returned by
            ' getBordoEstesoPerIncastro_SeNecessario.
            Dim elementoPerIlDisegno As Elemento = generaElementoDefinitoDaiBordi(divisori.getBordoInterno, False)
            divisori.listaElementiPerIlDisegno.Add(elementoPerIlDisegno)
            elementoPerIlDisegno.rifSerramentoItem = divisori
            elementoPerIlDisegno.SetColoreSfondo_FromStr(divisori.getColore)

            ' The nominal border is stored for intersections and gets its SUP and INF head
            ' segments before setBordoEsternoEdInterno replaces the divisor's borders, so keep
            ' this order.
            Dim bordoPerElementoNominale As Bordo = divisori.getBordoEsterno
            divisori.setBordoNominalePerIntersezioni(bordoPerElementoNominale)
            impostraTrattiDiTestaPerDivisoreVerticale(bordoPerElementoNominale)

            divisori.setBordoEsternoEdInterno(getBordoEstesoPerIncastro_SeNecessario(divisori, bordoPerElementoNominale))

            elementoPerIlDisegno = generaElementoDefinitoDaiBordi(divisori.getBordoInterno, True)
            divisori.listaElementiPerIlDisegno.Add(elementoPerIlDisegno)
            elementoPerIlDisegno.rifSerramentoItem = divisori
            elementoPerIlDisegno.SetColoreSfondo_FromStr(divisori.getColore)
        Next
    End Sub

    Private Sub impostraTrattiDiTestaPerDivisoreVerticale(bordoNominale As Bordo)
        'qui devo assegnare il trattoDiTesta agli elementi SUP e INF del bordo
        Dim idBordo As Integer = bordoNominale.getIndiceDelLato_by_Posizione("SUP")
        bordoNominale.getVertice(idBordo).TrattoDiBordo.isTrattoDiTesta = True

        idBordo = bordoNominale.getIndiceDelLato_by_Posizione("INF")
        bordoNominale.getVertice(idBordo).TrattoDiBordo.isTrattoDiTesta = True
    End Sub
    Private Sub impostaTrattiDiTestaPerDivisoreOrizzontale(bordoNominale As Bordo)
        'qui devo assegnare il trattoDiTesta agli elementi SX e DX del bordo
        Dim idBordo As Integer = bordoNominale.getIndiceDelLato_by_Posizione("SX")
        bordoNominale.getVertice(idBordo).TrattoDiBordo.isTrattoDiTesta = True

        idBordo = bordoNominale.getIndiceDelLato_by_Posizione("DX")
        bordoNominale.getVertice(idBordo).TrattoDiBordo.isTrattoDiTesta = True
    End Sub

#End Region

#Region "Divisori A ante"

    ''' <summary>
    ''' The sub-opening border is recomputed on every call. Mullions and panel are added only when
    ''' the sub-opening is created here.
    ''' </summary>
    Private Sub GeneraSubLuceFissaSuTelaio_InCorrispondenzaDellAnta(Anta As Anta)
        'qui il blocco principale per andare a generare un subLuce che vada a ricoprire l'Anta
        'la procedura deve creare un nuovo subLuce se non presente che ricopra l'luce.Qui devo trovare tra la SubLuci di Telaio, quella che è il contorno dell'Anta
        Dim LuceDiRiferimento_GruppoAnte As Luce = Anta.getParentGruppoAnte.getLuceParent
        Dim SubLuce As Luce = LuceDiRiferimento_GruppoAnte.getSubLuceSpecialeInCorrispondenzaDellAnta(Anta)
        Dim IsNewSubLuce As Boolean = False
        If Utility.IsNothing(SubLuce) Then
            IsNewSubLuce = True
            SubLuce = CreaNuovaSubLuceSpecialeInCorrispondenzaDellAnta(LuceDiRiferimento_GruppoAnte, Anta)
        End If
        ImpostaBordoDellaSubLuceSpeciale(SubLuce, LuceDiRiferimento_GruppoAnte, Anta)
        If IsNewSubLuce Then
            'se è new (la creo per la prima volta) devo stabilire se deve avere il divisore
            Dim HasMontanteSX As Boolean = False
            Dim HasMontanteDX As Boolean = False
            ' The sash index is 1-based. With three sashes, sash 1 gets only a right mullion, sash
            ' 2 both, and sash 3 only a left one.
            If Anta.getAntaIndex > 1 Then
                HasMontanteSX = True
            End If
            If Anta.getAntaIndex < Anta.getParentGruppoAnte.getNumeroAnte Then
                HasMontanteDX = True
            End If
            'invece se è una nuova subLuce devo mettergli la struttura al ocntenitore
            ImpostaStrutturaPerSubLuceSpeciale(SubLuce, HasMontanteSX, HasMontanteDX)
        End If
        Anta.RifSubLuceDelTelaioInCorrispondenzaDellAnta = SubLuce

    End Sub

    Private Function CreaNuovaSubLuceSpecialeInCorrispondenzaDellAnta(LuceDiRiferimento_GruppoAnte As Luce, Anta As Anta) As Luce
        Dim SubLuce As New Luce(LuceDiRiferimento_GruppoAnte, Nothing)
        SubLuce.RifAntaCorrispondenteIndex = Anta.getAntaIndex
        LuceDiRiferimento_GruppoAnte.listaSubLuci.Add(SubLuce)
        Return SubLuce
    End Function



    ''' <summary>
    ''' Splits the group's light into up to three parts: a strip left of the sash, the sash span,
    ''' and a strip right of it. Example: light X 0..1000 and sash X 300..650 give 300, remainder,
    ''' 350, and the sash span is part 1.
    ''' </summary>
    Private Sub ImpostaBordoDellaSubLuceSpeciale(SubLuce As Luce, LuceDiRiferimento_GruppoAnte As Luce, Anta As Anta)
        'procedo con crearmi i comandi per le misure
        Dim ObjLuce As Luce = LuceDiRiferimento_GruppoAnte
        Dim logList_suddivisioni_inVerticale As New List(Of comandoSuddivisioneInVerticale)

        Dim ExtRectLuce As Estremi = ObjLuce.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato
        Dim ExtRectAnta As Estremi = Anta.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato

        Dim ComandoInserimentoLuceSX As New comandoSuddivisioneInVerticale
        Dim StartIndice As Integer
        ' When the sash starts at the light's left edge, or either value is Nothing, no left strip
        ' is added and the sash span is part 0.
        If ExtRectLuce.XMin < ExtRectAnta.XMin Then
            ComandoInserimentoLuceSX.distanza_BordoSX_BordoDX = ExtRectAnta.XMin - ExtRectLuce.XMin
            ComandoInserimentoLuceSX.isPrimoElementoSX = True
            logList_suddivisioni_inVerticale.Add(ComandoInserimentoLuceSX)
            StartIndice = 1
        Else
            StartIndice = 0
        End If
        ComandoInserimentoLuceSX = New comandoSuddivisioneInVerticale
        ComandoInserimentoLuceSX.distanza_BordoSX_BordoDX = Nothing
        If StartIndice = 0 Then
            ComandoInserimentoLuceSX.isPrimoElementoSX = True
        End If
        logList_suddivisioni_inVerticale.Add(ComandoInserimentoLuceSX)
        ' The right strip is skipped only when the light ends left of the sash's right edge. A
        ' comparison with Nothing still adds it.
        If Not (ExtRectLuce.XMax < ExtRectAnta.XMax).GetValueOrDefault Then
            ComandoInserimentoLuceSX = New comandoSuddivisioneInVerticale
            ComandoInserimentoLuceSX.distanza_BordoSX_BordoDX = ExtRectLuce.XMax - ExtRectAnta.XMax
            logList_suddivisioni_inVerticale.Add(ComandoInserimentoLuceSX)
        End If
        ' This marks whichever command was added last, which is the sash span itself when there is
        ' no right strip.
        ComandoInserimentoLuceSX.isUltimoElementoDX = True
        Dim flag_ignoraDivisoriVincolanti As Boolean = False
        'serve per ricavarimi il bordo corrispondente dell'Anta padre senza i divisori
        Dim BordoSuddivisoPerSubLuce As Bordo = suddividiPoligonoInVerticale_e_ImpostaBordi(ObjLuce.getBordoInterno, logList_suddivisioni_inVerticale, flag_ignoraDivisoriVincolanti)(StartIndice)
        SubLuce.setBordoEsternoEdInterno(BordoSuddivisoPerSubLuce)
    End Sub

    ''' <summary>
    ''' Qui metto MontanteSX e SubLuce + montante
    ''' in funzione della gestione delle ante, nelle LuceSpecili devo mettere gli Eventuali montanti
    ''' </summary>
    Private Sub ImpostaStrutturaPerSubLuceSpeciale(SubLuce As Luce, HasMontanteSX As Boolean, HasMontanteDX As Boolean)
        'qui inserisco il montante nella luce (se non c'è già)
        'questa parte svolge la funzione di costruirmi un pannello da associare alla subLuce see non c'è già
        If SubLuce.listaDivisori.Count <= 0 Then
            'se non è gia presente un montante devo aggiungerlo
            'MontanteSX
            Dim newMontSx As Divisore
            ' Reached only when the sub-opening has no divisors yet, so an existing structure is
            ' never rebuilt.
            Dim newLuceFissa As Luce
            Dim newPannello As Pannello
            ' Lights go into listaSubLuci left to right (optional left light, panel light,
            ' optional right light) with a mullion between each pair.
            If HasMontanteSX Then
                Dim newLuceSx As New Luce(SubLuce, Nothing)
                SubLuce.listaSubLuci.Add(newLuceSx)
                newMontSx = New Divisore(SubLuce)
                newMontSx.setTipoDivisore(Divisore.tipoDivisoreENUM.Montante)
                ' Both mullions are anchored at distance 0 from their own reference side.
                newMontSx.tipoQuota = SerramentoTYPE.TipoQuota.Sinistra.getCodice
                newMontSx.riferimento = SerramentoTYPE.TipoRiferimento.Sinistra.getCodice
                newMontSx.TipoDivisoreSpeciale = "MSC"  'MSC = Montanti in subLuce Collegato
                newMontSx.setDistanza_Riferimento_Quota(0)
                SubLuce.listaDivisori.Add(newMontSx)
            End If


            'questa volta prendo sempre la parte della subLuce a sinistra del montante
            'qui posso sempre mettere su subLuce un Pannello 
            newLuceFissa = New Luce(SubLuce, Nothing)
            SubLuce.listaSubLuci.Add(newLuceFissa)

            newPannello = New Pannello(newLuceFissa)
            newLuceFissa.setPannello(newPannello)
            If HasMontanteDX Then
                Dim newMontDx As New Divisore(SubLuce)
                newMontDx.setTipoDivisore(Divisore.tipoDivisoreENUM.Montante)
                newMontDx.tipoQuota = SerramentoTYPE.TipoQuota.Destra.getCodice
                newMontDx.riferimento = SerramentoTYPE.TipoRiferimento.Destra.getCodice
                newMontDx.setDistanza_Riferimento_Quota(0)
                newMontDx.TipoDivisoreSpeciale = "MSC"
                SubLuce.listaDivisori.Add(newMontDx)

                newLuceFissa = New Luce(SubLuce, Nothing)
                SubLuce.listaSubLuci.Add(newLuceFissa)
            End If
        End If
    End Sub
#End Region

#Region "Traversi Disegno "

    ''' <summary>
    ''' Same pattern as the mullions but bottom to top: lower light, transom, ..., top light. It
    ''' needs at least one divisor, and _serPrincipale must be set before the call.
    ''' </summary>
    Private Sub GestisciSuddivisioneConTraversi(luce As Luce)
        'qui lavoro con Divisori di tipo Traverso
        Dim logList_suddivisioni_inOrizzontale As New List(Of comandoSuddivisioneInOrizzontale)
        Dim divisore As Divisore = Nothing
        Dim distanzaRiferimentoDelDivisore As Nullable(Of Decimal) = Nothing
        Dim isPrimoElemento As Boolean = True
        For Each divisore In luce.listaDivisori
            divisore.RefreshDMProperties()
            ' Despite the variable name, this is the light below the transom, since commands start
            ' at the lower edge.
            Dim LuceSuperiore As Luce = divisore.getLuceInferiore
            Dim ComandoInserimentoLuceSUP As New comandoSuddivisioneInOrizzontale
            ComandoInserimentoLuceSUP.rifItemSerramento = LuceSuperiore
            If isPrimoElemento Then
                ComandoInserimentoLuceSUP.isPrimoElementoINF = True
                isPrimoElemento = False
            End If

            ' An Inferiore reference fixes the height of the light below. A Superiore reference
            ' leaves its distance pending for the light above, which is the next command.
            If divisore.getRiferimento = SerramentoTYPE.TipoRiferimento.Inferiore Then
                'se il riferimento è sotto
                ComandoInserimentoLuceSUP.distanza_BordoINF_BordoSUP = divisore.getDistanza_Riferimento_BordoCorrispondente
                distanzaRiferimentoDelDivisore = Nothing
            Else
                'se il riferimento non è sotto posso avere una distanza fissa o una quota che posso ottimizzare piu avanti
                If Not Utility.IsNothing(distanzaRiferimentoDelDivisore) Then
                    ComandoInserimentoLuceSUP.distanza_BordoINF_BordoSUP = distanzaRiferimentoDelDivisore
                Else
                    'se non c'è una distanzaRiferimento questa luce la suddivido con il suo peso
                    ComandoInserimentoLuceSUP.distanza_BordoINF_BordoSUP = Nothing
                    ComandoInserimentoLuceSUP.pesoPerSuddivisione = divisore.getLuceInferiore.getPesoPerSuddivisione
                End If
                'qui procedo con il resto dello standard di suddivisione
                If divisore.getRiferimento = SerramentoTYPE.TipoRiferimento.Superiore Then
                    'se è riferito sopra è il suo peso standard per la suddivisione
                    distanzaRiferimentoDelDivisore = divisore.getDistanza_Riferimento_BordoCorrispondente
                Else
                    distanzaRiferimentoDelDivisore = Nothing
                End If
            End If
            logList_suddivisioni_inOrizzontale.Add(ComandoInserimentoLuceSUP)


            Dim ComandoInserimentoOggettoDivisore As New comandoSuddivisioneInOrizzontale
            ComandoInserimentoOggettoDivisore.rifItemSerramento = divisore
            ComandoInserimentoOggettoDivisore.distanza_BordoINF_BordoSUP = divisore.getSezione
            'qui devo interpretare e gestire le eventuali misure inserite dall'Utente per il collegamento Telaio verso gruppoAnte
            If Me._serPrincipale.isInCorsoElaborazioneConMisureOttimizzate Then
                If divisore.getQuotaINF_Ottimizzata IsNot Nothing Then
                    ComandoInserimentoOggettoDivisore.quotaBordoINF = divisore.getQuotaINF_Ottimizzata.Value
                    GoTo elaboraComando
                End If
            End If

            'aggiungo l'eventuale quote fisse inserita dall'Utente (vincoli per l'ottimizzatore)
            If divisore.hasQuotaAssoluta Then
                ComandoInserimentoOggettoDivisore.quotaBordoSUP = CType(divisore.getQuotaDelBordoSuperiore_SeAssoluta, Decimal?)
                ComandoInserimentoOggettoDivisore.quotaBordoINF = CType(divisore.getQuotaDelBordoInferiore_SeAssoluta, Decimal?)
            End If

elaboraComando:
            logList_suddivisioni_inOrizzontale.Add(ComandoInserimentoOggettoDivisore)


        Next
        'Qui devo aggiungere anche il comando suddiviso per l'ultima Luce di riferimento del Divisore
        Dim LuceINF As Luce = divisore.getLuceSuperiore
        ' Despite the name, LuceINF is the light above the last transom, which closes the list at
        ' the top.
        Dim ComandoInserimentoLuceINF As New comandoSuddivisioneInOrizzontale
        If Not Utility.IsNothing(distanzaRiferimentoDelDivisore) Then
            ComandoInserimentoLuceINF.distanza_BordoINF_BordoSUP = distanzaRiferimentoDelDivisore
        Else
            ComandoInserimentoLuceINF.distanza_BordoINF_BordoSUP = Nothing
            ComandoInserimentoLuceINF.pesoPerSuddivisione = LuceINF.getPesoPerSuddivisione
        End If
        ComandoInserimentoLuceINF.rifItemSerramento = LuceINF
        ComandoInserimentoLuceINF.isUltimoElementoSUP = True
        logList_suddivisioni_inOrizzontale.Add(ComandoInserimentoLuceINF)
        'qui ho fatto tutte le suddivisioni per sezione e per misure speciali
        suddividiPoligonoInOrizzontale_e_ImpostaBordi(luce.getBordoInterno, logList_suddivisioni_inOrizzontale, luce.getSerramento.bOpzioneIgnoraConflittiSuddivisioneDivisori)
        'ora qui devo mettere tutti gli elementi per i disegni dei traversi con i divisori con le combazioni di ottimizzazione
        For Each divisori In luce.listaDivisori
            'qui mi trovo un Divisore e devo metterci con precisione i bordi
            'e devo generare un elemento per i disegni se devo mettere degli elementi suddivisione per il divisore subito
            divisori.listaElementiPerIlDisegno.Clear()
            ' Each transom gets two parts. BV is drawn from the border before extension, with a
            ' black fore colour. BR is drawn after it.
            Dim elementoPerIlDisegno As Elemento = generaElementoDefinitoDaiBordi(divisori.getBordoInterno, False)
            elementoPerIlDisegno.ObjPart = "BV"
            divisori.listaElementiPerIlDisegno.Add(elementoPerIlDisegno)
            elementoPerIlDisegno.rifSerramentoItem = divisori
            elementoPerIlDisegno.SetColoreSfondo_FromStr(divisori.getColore)
            elementoPerIlDisegno.ForeColor = Color.Black.ToArgb


            ' Same order rule as for mullions: store the nominal border and mark SX and DX heads
            ' before the borders are replaced.
            Dim bordoPerElementoNominale As Bordo = divisori.getBordoEsterno
            divisori.setBordoNominalePerIntersezioni(bordoPerElementoNominale)
            impostaTrattiDiTestaPerDivisoreOrizzontale(bordoPerElementoNominale)

            divisori.setBordoEsternoEdInterno(getBordoEstesoPerIncastro_SeNecessario(divisori, bordoPerElementoNominale))


            elementoPerIlDisegno = generaElementoDefinitoDaiBordi(divisori.getBordoInterno, True)
            elementoPerIlDisegno.ObjPart = "BR"
            divisori.listaElementiPerIlDisegno.Add(elementoPerIlDisegno)
            elementoPerIlDisegno.rifSerramentoItem = divisori
            elementoPerIlDisegno.SetColoreSfondo_FromStr(divisori.getColore)
        Next

    End Sub
#End Region

#Region "Zoccoli e Affiancati"

    ''' <summary>
    ''' Outer side elements are always handled first. Whether base panels come before or after the
    ''' inner side elements depends on isZoccoloPrevalenteSuAffiancati. contatore runs on across the
    ''' base panels and is passed to the inner side-element handler. A Nothing luce does nothing.
    ''' </summary>
    Private Sub GestisciElementi_per_Zoccoli_e_Affiancati(luce As Luce)
        If Not Utility.IsNothing(luce) Then
            Dim isZoccoloprevalente As Boolean
            GestisciAffiancatiEsterni(luce)
            isZoccoloprevalente = luce.isZoccoloPrevalenteSuAffiancati
            Dim contatore As Integer = 0
            If isZoccoloprevalente Then
                For Each zocc In luce.listaZoccoli
                    zocc.isZoccolo = True
                    contatore += 1
                    AggiungiZoccolo(zocc, luce, contatore)
                Next
            End If

            ' Lights on the frame's outer border get the ring side elements, and all others get
            ' the additional ones.
            If luce.isLuceBordoEsternoDelTelaio Then
                'Qui devo sempre prudere ai laterali a corona
                GestisciAffiancatiInterni_a_Corona(luce, contatore)
            Else
                GestisciAffiancatiInterniAggiuntivi(luce, contatore)
            End If

            If Not isZoccoloprevalente Then
                For Each zocc In luce.listaZoccoli
                    zocc.isZoccolo = True
                    contatore += 1
                    AggiungiZoccolo(zocc, luce, contatore)
                Next
            End If
        End If
    End Sub

#End Region

End Class
