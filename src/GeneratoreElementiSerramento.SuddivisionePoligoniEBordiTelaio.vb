' Splits an outline (Bordo) into sub-outlines, one per division command, hands each result to the
' command's item when there is one, and builds a frame outline from the shape and measurement type
' of a StrutturaSerramento. Vertical splitting walks the polygon's edges once per command with a
' small state machine. It finds the upper cut, then the lower cut, then closes the piece, and
' passes the cut vertices on to the next section. Horizontal splitting first resolves and checks
' the commands' heights in suddivisioneOrizzontale_ElaboraQuote, which changes the commands in
' place, and then cuts the polygon bottom-up the same way. The getPuntoIntermedio helpers supply
' the cut points on straight and arc edges.
Imports Newtonsoft.Json

Partial Public Class GeneratoreElementiSerramento

    ''' <summary>
    ''' Cuts the polygon into sections from left to right, one per command, where each command's
    ''' distanza_BordoSX_BordoDX is a width measured from the section's upper-left X; a command with
    ''' no distance, or flagged as the last on the right, takes whatever remains. The cut search
    ''' expects vertex 0 at the bottom-left and the vertices running up the left side, across the
    ''' top and down the right. Example: a 0..1000 rectangle with widths 400 then none gives
    ''' sections 0..400 and 400..1000.
    ''' </summary>
    Public Shared Function suddividiPoligonoInVerticale_e_ImpostaBordi_(bordoPoligono As Bordo, listaSuddivisione As List(Of GeneratoreElementiSerramento.comandoSuddivisioneInVerticale)) As List(Of Bordo)

        ' A single command gets a copy of the whole polygon; no cut is computed and no distance is
        ' checked.
        If listaSuddivisione.Count = 1 Then
            suddividiPoligonoInVerticale_e_ImpostaBordi_ = New List(Of Bordo)
            suddividiPoligonoInVerticale_e_ImpostaBordi_.Add(bordoPoligono.getClone)
            With listaSuddivisione.Item(0)
                If Not IsNothing(.rifItemSerramento) Then .rifItemSerramento.setBordoEsternoEdInterno(suddividiPoligonoInVerticale_e_ImpostaBordi_.Item(0))
            End With
        Else
            ' Sections are added in command order, so the returned list matches listaSuddivisione
            ' index by index.
            Dim listaBordi As New List(Of Bordo)
            ' verticeInfDX holds the current section's top cut and becomes the upper-left corner
            ' of the next section; verticeInfSX carries the bottom-left corner from one section to
            ' the next.
            Dim verticeSupSX, verticeInfSX, verticeSupDX, verticeInfDX As Bordo.Vertice
            verticeInfSX = Nothing : verticeSupSX = Nothing
            ' X of the last right cut; each new cut must not lie left of it, so cuts are
            ' non-decreasing starting from 0.
            Dim XLimiteUltimoTaglio As Decimal = 0
            'Ciclo per la suddivisione dei poligoni
            For i As Integer = 0 To listaSuddivisione.Count - 1
                Dim nuovoBordo As New Bordo(bordoPoligono.getSerPrincipale)
                With listaSuddivisione(i)
                    If Not IsNothing(.rifItemSerramento) Then .rifItemSerramento.setBordoEsternoEdInterno(nuovoBordo)
                End With


                listaBordi.Add(nuovoBordo)

                'creo i nuovi vertici
                Dim CampionatoreDelPuntoSuccessivo As GeneratoreElementiSerramento.stepGestioneSuddivisioneVerticale
                ' The first section starts from the polygon's own vertex 0 and searches straight
                ' for its top cut, since the polygon's left side already bounds it.
                If i = 0 Then
                    verticeInfSX = bordoPoligono.getVertice(0).getClone
                    nuovoBordo.addVertice(verticeInfSX)
                    CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaInterruzioneAlta
                Else
                    ' Later sections start at the lower cut left by the previous section, then go
                    ' up the cut to the previous top cut, so this section's left edge is the
                    ' previous section's right edge.
                    nuovoBordo.addVertice(verticeInfSX)
                    ' Needs verticeInfDX from the previous section's upper cut. That is only set
                    ' when the previous section had a cut distance.
                    verticeInfSX = verticeInfDX.getClone
                    nuovoBordo.addVertice(verticeInfSX)
                    ' Cleared so the next section only sees a top cut found by this section.
                    verticeInfDX = Nothing
                    ' Edge ends left of this section's upper-left corner belong to earlier
                    ' sections and are skipped until the walk reaches this X.
                    CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaPrimoPuntoValidoPostoInAlto
                End If

                ' Left limit used when closing: once the walk returns to an X below it, the
                ' section is complete.
                Dim rifVerticeSX_Pot As Decimal = verticeInfSX.punto.X
                Dim rifVerticeDX_Pot As Nullable(Of Decimal) = Nothing
                Dim verticePrecedente As Bordo.Vertice = Nothing
                'creo il punto successivo più vicino come intersezione col lato destro

                'verifico che sia indicata una distanza per la suddivisione del lato estro destro
                If listaSuddivisione(i).distanza_BordoSX_BordoDX.HasValue AndAlso Not listaSuddivisione(i).isUltimoElementoDX Then
                    'se il valore è minore di zero allora avrò un errore
                    If listaSuddivisione(i).distanza_BordoSX_BordoDX.Value < 0 Then
                        Throw New Exception("Errore durante la suddivisione in verticale: la distanza non può essere minore di zero!")
                    Else
                        ' Example: upper-left corner at X 400 with distance 300 gives a cut at X
                        ' 700.
                        rifVerticeDX_Pot = verticeInfSX.punto.X + listaSuddivisione(i).distanza_BordoSX_BordoDX.Value
                        'verifico che la distanza sia maggiore dell'elemento precedente, altrimenti verrà segnalato un errore di sequenza
                        If rifVerticeDX_Pot < XLimiteUltimoTaglio Then
                            Throw New Exception("Errore durante la suddivisione in verticale: verificare la sequenza di suddivisione!")
                        Else
                            XLimiteUltimoTaglio = rifVerticeDX_Pot
                        End If
                    End If
                Else
                    'se la distanza non è definita, verrà assorbita l'eventuale rimananza con l'elemento successivo
                    rifVerticeDX_Pot = Nothing
                    ' Without a distance the section has no right cut, so after skipping leftward
                    ' edge ends it goes straight to closing and keeps every remaining vertex up to
                    ' the left limit.
                    CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaPrimoPuntoValidoPostoInAlto
                End If

                Dim verticeSuccessivo As Bordo.Vertice = Nothing
                For j As Integer = 0 To bordoPoligono.getNumeroDiVertici - 1
                    ' verticeSuccessivo is the start of edge j and verticeSuccessivo_Pot is its
                    ' end.
                    Dim verticeSuccessivo_Pot As Bordo.Vertice = bordoPoligono.getVerticeSuccessivo(j)
                    verticeSuccessivo = bordoPoligono.getVertice(j)

                    ' This check runs before the others on the same edge, so a state it sets is
                    ' applied to that same edge at once.
                    If CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaPrimoPuntoValidoPostoInAlto Then
                        If verticeSuccessivo_Pot.punto.X >= verticeInfSX.punto.X Then
                            If rifVerticeDX_Pot.HasValue Then
                                CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaInterruzioneAlta
                            Else
                                CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaPuntoDiChiusuraDellaNuovaSuddivisione
                            End If
                        Else
                            Continue For
                        End If
                    End If

                    If CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaInterruzioneAlta Then 'verifico che il punto sia successivo all'ultimo segmento di interruzione che passa per il bordo inferiore
                        ' The first edge whose end reaches the cut X crosses the section's top;
                        ' the edge ends before it are kept as they are.
                        If verticeSuccessivo_Pot.punto.X >= rifVerticeDX_Pot Then
                            verticeSupDX = nuovoBordo.getNewVertice
                            ' An edge end lying on the cut line becomes the corner itself and also
                            ' starts the next section's top, with no interpolation.
                            If isEqual(verticeSuccessivo_Pot.punto.X, rifVerticeDX_Pot) Then
                                verticeSupDX.punto = verticeSuccessivo_Pot.punto
                                verticeInfDX = verticeSuccessivo_Pot.getClone
                            ElseIf TypeOf (verticeSuccessivo.TrattoDiBordo) Is Bordo.TrattoDiBordo_Arco Then
                                Dim puntocentro As New myPoint
                                Dim bordoArco As Bordo.TrattoDiBordo_Arco = CType(verticeSuccessivo.TrattoDiBordo, Bordo.TrattoDiBordo_Arco)
                                puntocentro.X = bordoArco.puntoCentroReale.X
                                puntocentro.Y = bordoArco.puntoCentroReale.Y
                                'lato arco
                                verticeSupDX.punto = getPuntoIntermedio_per_Arco(verticeSuccessivo.punto, puntocentro, rifVerticeDX_Pot)
                                ' The tract leaving the top corner is the vertical cut going down,
                                ' hence straight.
                                verticeSupDX.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                                verticeInfDX = verticeSuccessivo.getClone
                                Dim nuovoTrattoArco As New Bordo.TrattoDiBordo_Arco
                                Dim BordoArcoOriginale As New Bordo.TrattoDiBordo_Arco
                                BordoArcoOriginale = CType(verticeSuccessivo.TrattoDiBordo, Bordo.TrattoDiBordo_Arco)
                                nuovoTrattoArco.puntoInizioReale = verticeSupDX.punto
                                nuovoTrattoArco.puntoCentroReale = BordoArcoOriginale.puntoCentroReale
                                nuovoTrattoArco.direzioneDiPercorrenza = BordoArcoOriginale.direzioneDiPercorrenza
                                verticeInfDX.TrattoDiBordo = nuovoTrattoArco
                                verticeInfDX.punto = New myPoint(verticeSupDX.punto)
                            Else
                                ' On a straight edge the corner is interpolated on the segment,
                                ' and the next section's top starts from a copy of it.
                                verticeSupDX.punto = getPuntoIntermedio_by_X(verticeSuccessivo.punto, verticeSuccessivo_Pot.punto, rifVerticeDX_Pot)
                                verticeSupDX.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                                verticeInfDX = verticeSupDX.getClone
                            End If
                            ' A corner taken directly from an edge end may still have no tract; it
                            ' gets a straight one before its border reference is set.
                            If IsNothing(verticeSupDX.TrattoDiBordo) Then verticeSupDX.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
                            ' The cut tract takes the border reference of the tract at the edge
                            ' end.
                            verticeSupDX.TrattoDiBordo.setRiferimentiDelBordo(verticeSuccessivo_Pot.TrattoDiBordo.getRiferimentoDelBordo)
                            nuovoBordo.addVertice(verticeSupDX)
                            ' From here the walk moves down the right side, looking for the edge
                            ' that comes back to the cut X.
                            CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaInterruzioneBassa
                        Else
                            Dim ultimoVertice As Bordo.Vertice = nuovoBordo.GetUltimoVertice
                            ' Skips a vertex that coincides with the one just added, so shared
                            ' corners are not doubled.
                            If IsNothing(ultimoVertice) OrElse Not ultimoVertice.IsCoincidente(verticeSuccessivo_Pot) Then nuovoBordo.addVertice(verticeSuccessivo_Pot.getClone)
                        End If
                    ElseIf CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaInterruzioneBassa Then
                        ' The first edge whose end is at or left of the cut X crosses the bottom;
                        ' edge ends between the two cuts lie right of the cut and belong to later
                        ' sections, so they are not added.
                        If verticeSuccessivo_Pot.punto.X <= rifVerticeDX_Pot Then
                            Dim verticeTaglioBasso As Bordo.Vertice = nuovoBordo.getNewVertice
                            ' The bottom cut keeps a copy of the crossed edge's tract; only an
                            ' interpolated point is given the border reference explicitly.
                            verticeTaglioBasso.TrattoDiBordo = verticeSuccessivo.TrattoDiBordo.getClone(verticeTaglioBasso)
                            If verticeSuccessivo_Pot.punto.X = rifVerticeDX_Pot Then
                                verticeTaglioBasso.punto = verticeSuccessivo_Pot.punto
                            Else
                                verticeTaglioBasso.punto = getPuntoIntermedio_by_X(verticeSuccessivo.punto, verticeSuccessivo_Pot.punto, rifVerticeDX_Pot)
                                verticeTaglioBasso.TrattoDiBordo.setRiferimentiDelBordo(verticeSuccessivo.TrattoDiBordo.getRiferimentoDelBordo)
                            End If
                            nuovoBordo.addVertice(verticeTaglioBasso)
                            ' A copy of the bottom cut becomes the starting vertex of the next
                            ' section.
                            verticeInfSX = verticeTaglioBasso.getClone()
                            CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaPuntoDiChiusuraDellaNuovaSuddivisione
                        End If
                    ElseIf CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneVerticale.CercaPuntoDiChiusuraDellaNuovaSuddivisione Then
                        ' An edge end left of this section's upper-left X means the walk is back
                        ' among earlier sections, so the piece is closed there.
                        If verticeSuccessivo_Pot.punto.X < rifVerticeSX_Pot Then
                            Exit For
                        Else
                            ' Remaining edge ends are appended unless one equals this section's
                            ' first vertex, which would repeat the start.
                            If Not verticeSuccessivo_Pot.Equals(nuovoBordo.getVertice(0)) Then nuovoBordo.addVertice(verticeSuccessivo_Pot)
                        End If
                    End If
                Next

                ' A section that never reached the closing step found no cut on the polygon, for
                ' example a cut X beyond the right edge; the error names the cut axis when there
                ' is one.
                If CampionatoreDelPuntoSuccessivo <> stepGestioneSuddivisioneVerticale.CercaPuntoDiChiusuraDellaNuovaSuddivisione Then
                    If rifVerticeDX_Pot.HasValue Then
                        Throw New Exception("Impossibile suddividere il bordo secondo le misure richieste: è necessario verificare il taglio sull'asse " & rifVerticeDX_Pot.Value.ToString & "!")
                    Else
                        Throw New Exception("Impossibile suddividere il bordo secondo le misure richieste!")
                    End If
                End If

            Next
            suddividiPoligonoInVerticale_e_ImpostaBordi_ = listaBordi
        End If
    End Function

    ''' <summary>Contrae il bordo sull'alto, in pratica riduce il poligono in altezza.</summary>
    Public Function contraiPoligonoInAlto(bordoPoligono As Bordo, contrazione As Decimal) As List(Of Bordo)
        ' Works only on four-vertex outlines and returns two copies: the lower piece first, then
        ' the upper band of height contrazione.
        contraiPoligonoInAlto = New List(Of Bordo)
        If bordoPoligono.getNumeroDiVertici <> 4 Then
            Throw New Exception("Errore in 'contraiPoligonoInAlto': funzione non implementata per poligoni con numero di lati diversi da 4!")
        Else
            Dim bordoSuperiore As Bordo = bordoPoligono.getClone
            Dim bordoInferiore As Bordo = bordoPoligono.getClone
            contraiPoligonoInAlto.Add(bordoInferiore)
            contraiPoligonoInAlto.Add(bordoSuperiore)
            ' With vertices 0 and 3 at the bottom and 1 and 2 at the top, the upper copy's bottom
            ' corners move to each top corner's Y minus contrazione; example: top at 1000 and
            ' contrazione 200 put them at 800.
            bordoSuperiore.getVertice(0).punto.Y = bordoSuperiore.getVertice(1).punto.Y - contrazione
            bordoSuperiore.getVertice(3).punto.Y = bordoSuperiore.getVertice(2).punto.Y - contrazione
            ' The lower copy's top corners move to those same heights, so in that example both
            ' pieces meet at Y 800.
            bordoInferiore.getVertice(1).punto.Y = bordoSuperiore.getVertice(0).punto.Y
            bordoInferiore.getVertice(2).punto.Y = bordoSuperiore.getVertice(3).punto.Y
        End If
    End Function

    Public Shared Function suddividiPoligonoInOrizzontale_e_ImpostaBordi(bordoPoligono As Bordo, listaSuddivisione As List(Of GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale), bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean) As List(Of Bordo)
        ' Heights are resolved and checked first, changing the commands in place, and the split
        ' then uses their distances. Both branches call the same split routine, so arched and
        ' straight borders are cut the same way here.
        suddivisioneOrizzontale_ElaboraQuote(listaSuddivisione, bordoPoligono, bOpzioneIgnoraConflittiSuddivisioneDivisori)
        If bordoPoligono.hasBordoArcuato() Then
            Return suddividiPoligonoInOrizzontale_e_ImpostaBordi_(bordoPoligono, listaSuddivisione)
        Else
            Return suddividiPoligonoInOrizzontale_e_ImpostaBordi_(bordoPoligono, listaSuddivisione)
        End If
    End Function

    ''' <summary>
    ''' Turns partly defined horizontal commands into a full lower height, upper height and
    ''' thickness, working bottom-up in three stages. First comes optional clamping to the border
    ''' limits, then repeated passes that fill in undefined commands from their neighbours, then a
    ''' final overlap check. With bOpzioneIgnoraConflittiSuddivisioneDivisori set, conflicts are
    ''' corrected instead of raising errors.
    ''' </summary>
    Private Shared Sub suddivisioneOrizzontale_ElaboraQuote(ByRef listaSuddivisione As List(Of GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale), bordoPoligono As Bordo, bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean)
        Dim contaCicli As Integer = 0
        Dim ciclaDibaTra As Boolean = False
        Dim completataTraversaINF As Boolean = False
        'Impongo che eventuali valori maggiori sia ridotto al limite dell'arco, per evitare uscite dal bordo.
        If bOpzioneIgnoraConflittiSuddivisioneDivisori Then
            ' The lower limit is the border's lowest Y including arcs, converted to Int32, which
            ' rounds it to a whole number.
            Dim quotaLimiteINF As Integer = System.Convert.ToInt32(bordoPoligono.getEstremi_ConAnalisiDeiBordi.YMin.Value)
            'in caso di poligono con arco verifico prima di tutto se l'arco va verificato anche al limite del lato sinistro e destro
            Dim quotaLimiteSUP As Decimal
            ' For an arched border the upper limit is the lower of the two side heights given by
            ' the extremes, not the top of the arc.
            If bordoPoligono.hasBordoArcuato Then
                Dim estremLatiDX As Estremi = bordoPoligono.getEstremi_ConAnalisiDeiBordi
                quotaLimiteSUP = estremLatiDX.GetHLatoSX
                If estremLatiDX.GetHLatoDX < quotaLimiteSUP Then quotaLimiteSUP = estremLatiDX.GetHLatoDX
            Else
                quotaLimiteSUP = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.YMax
            End If
            For Each comandoSuddivisione As comandoSuddivisioneInOrizzontale In listaSuddivisione
                If comandoSuddivisione.quotaBordoSUP.HasValue Then
                    'verifico che il riferimento positivo non superi il limite
                    If comandoSuddivisione.quotaBordoSUP.Value > quotaLimiteSUP Then
                        ' A command above the limit is pulled down to it, and if its thickness is
                        ' known the lower edge follows. Example: upper 1200, limit 1000 and
                        ' thickness 60 give upper 1000 and lower 940.
                        comandoSuddivisione.quotaBordoSUP = quotaLimiteSUP
                        If comandoSuddivisione.distanza_BordoINF_BordoSUP.HasValue Then
                            comandoSuddivisione.quotaBordoINF = comandoSuddivisione.quotaBordoSUP - comandoSuddivisione.distanza_BordoINF_BordoSUP
                        End If
                    End If
                End If
                'verifico anche la quota negativa per le traverse calcolate al contrario
                If comandoSuddivisione.quotaBordoINF.HasValue Then
                    ' The same clamp applies at the bottom for commands given from their lower
                    ' edge; the upper edge then moves up by the thickness.
                    If comandoSuddivisione.quotaBordoINF.Value < quotaLimiteINF Then
                        comandoSuddivisione.quotaBordoINF = quotaLimiteINF
                        If comandoSuddivisione.distanza_BordoINF_BordoSUP.HasValue Then
                            comandoSuddivisione.quotaBordoSUP = comandoSuddivisione.quotaBordoINF + comandoSuddivisione.distanza_BordoINF_BordoSUP
                        End If
                    End If
                End If
            Next
        End If

' Start of each pass. A pass can define more commands because
' RielaboraMisureConRiferimentiOrizzontali uses the previous and next commands as references.
iniziaCiclo:
        completataTraversaINF = False
        ciclaDibaTra = False
        ' Holds consecutive undefined commands waiting for a bounded gap; quotaPrecedente is the
        ' upper edge of the last defined command below them, starting at the border's lowest
        ' vertex Y.
        Dim listaTraverseDaCompletareInAlto As New List(Of GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale)
        Dim quotaPrecedente As Decimal = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
        Dim comando As GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
        For i As Integer = 0 To listaSuddivisione.Count - 1
            comando = listaSuddivisione.Item(i)
            Dim comandoPrecedente As GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            Dim comandoSuccessivo As GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale
            If i = 0 Then
                comandoPrecedente = Nothing
            Else
                comandoPrecedente = listaSuddivisione.Item(i - 1)
            End If
            If i = listaSuddivisione.Count - 1 Then
                comandoSuccessivo = Nothing
            Else
                comandoSuccessivo = listaSuddivisione.Item(i + 1)
            End If
            ' A defined command closes the gap above any pending commands, which
            ' eseguiRipartizioneInOrizzontale_SeFattibile shares out between quotaPrecedente and
            ' this command's lower edge.
            If comando.isCompletamenteDefinito() Then
                If bOpzioneIgnoraConflittiSuddivisioneDivisori Then
                    ' Already defined commands are rebuilt against their neighbours only when
                    ' conflicts are being ignored.
                    comando.RielaboraMisureConRiferimentiOrizzontali(comandoPrecedente, comandoSuccessivo, bordoPoligono, bOpzioneIgnoraConflittiSuddivisioneDivisori)
                End If
                'termino qualsiasi traversa richiesta
                If listaTraverseDaCompletareInAlto.Count > 0 Then
                    eseguiRipartizioneInOrizzontale_SeFattibile(quotaPrecedente, comando.quotaBordoINF, listaTraverseDaCompletareInAlto)
                    listaTraverseDaCompletareInAlto.Clear()
                End If
                quotaPrecedente = comando.quotaBordoSUP
            Else
                ' An undefined command is rebuilt from its neighbours. If that succeeds the pass
                ' counts as progress; otherwise the command waits in the pending list and another
                ' pass is requested.
                comando.RielaboraMisureConRiferimentiOrizzontali(comandoPrecedente, comandoSuccessivo, bordoPoligono, bOpzioneIgnoraConflittiSuddivisioneDivisori)
                If comando.isCompletamenteDefinito() Then
                    completataTraversaINF = True
                    ' Pending commands below it are dropped from this pass and are handled again
                    ' in the next pass.
                    listaTraverseDaCompletareInAlto.Clear()
                    quotaPrecedente = comando.quotaBordoSUP
                Else
                    ciclaDibaTra = True
                    listaTraverseDaCompletareInAlto.Add(comando)
                End If
            End If
        Next
        'termino le eventuali le traverse
        If listaTraverseDaCompletareInAlto.Count > 1 Then eseguiRipartizioneInOrizzontale_SeFattibile(quotaPrecedente, bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.YMax, listaTraverseDaCompletareInAlto)
        ' Passes repeat while any command stayed undefined. A pass that defined one resets the
        ' counter; otherwise the counter grows, and the error is raised once it has gone past the
        ' command count, so with 3 commands the fifth consecutive pass without progress throws.
        If ciclaDibaTra Then
            If completataTraversaINF Then
                contaCicli = 0
            Else
                If contaCicli > listaSuddivisione.Count Then
                    Throw New Exception("Errore durante l'elaborazione dei traversi: impossibile calcolare le quote di suddivisione!")
                Else
                    contaCicli += 1
                End If
            End If
            GoTo iniziaCiclo
        End If

        'Verifico che l'estremo del bordo poligono non superi i limiti.
        Dim quotaLimiteBordo As Decimal = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
        ' Final bottom-up check: each command must start at or above the previous command's upper
        ' edge (the border's lowest vertex Y for the first) and must have a non-negative
        ' thickness.
        For Each comandoSuddivisioneItem As comandoSuddivisioneInOrizzontale In listaSuddivisione
            If comandoSuddivisioneItem.distanza_BordoINF_BordoSUP.Value < 0 OrElse comandoSuddivisioneItem.quotaBordoINF.Value < quotaLimiteBordo Then
                If bOpzioneIgnoraConflittiSuddivisioneDivisori Then
                    ' The conflict is resolved by raising the lower edge to the limit and
                    ' shrinking the thickness, never below 0. Example: previous upper 800 and a
                    ' command at 780..840 give 800..840 with thickness 40.
                    comandoSuddivisioneItem.quotaBordoINF = quotaLimiteBordo
                    comandoSuddivisioneItem.distanza_BordoINF_BordoSUP = comandoSuddivisioneItem.quotaBordoSUP - comandoSuddivisioneItem.quotaBordoINF
                    If comandoSuddivisioneItem.distanza_BordoINF_BordoSUP < 0 Then comandoSuddivisioneItem.distanza_BordoINF_BordoSUP = 0
                Else
                    'lancio errore verificando possibili sovrapposizione di misure
                    Throw New Exception("Errore durante l'elaborazione dei traversi: gli elementi si sovrappongono!")
                End If
            End If
            ' The upper edge must equal lower edge plus thickness as judged by isEqual; otherwise
            ' it is recomputed from them or an error is raised.
            If Not isEqual(comandoSuddivisioneItem.quotaBordoSUP, (comandoSuddivisioneItem.quotaBordoINF + comandoSuddivisioneItem.distanza_BordoINF_BordoSUP)) Then
                If bOpzioneIgnoraConflittiSuddivisioneDivisori Then
                    comandoSuddivisioneItem.quotaBordoSUP = (comandoSuddivisioneItem.quotaBordoINF + comandoSuddivisioneItem.distanza_BordoINF_BordoSUP)
                Else
                    'lancio errore verificando possibili sovrapposizione di misure
                    Throw New Exception("Errore durante l'elaborazione dei traversi: gli elementi si sovrappongono!")
                End If
            End If
            ' The next command is checked against this command's upper edge, so the list must run
            ' bottom to top.
            quotaLimiteBordo = comandoSuddivisioneItem.quotaBordoSUP
        Next
    End Sub

    ''' <summary>Suddivido il bordo in orizzontale, senza tenere conto di eventuali bordi arcuati.</summary>
    Public Shared Function suddividiPoligonoInOrizzontale_e_ImpostaBordi_(bordoPoligono As Bordo, listaSuddivisione As List(Of GeneratoreElementiSerramento.comandoSuddivisioneInOrizzontale)) As List(Of Bordo)
        ' Cuts the polygon into stacked sections from the bottom, one per command, each as tall as
        ' its distanza_BordoINF_BordoSUP; a command with no distance, or flagged as the top one,
        ' takes the rest. Vertex 0 is taken as the bottom-left start, as in the vertical split.
        Dim listaBordi As New List(Of Bordo)

        ' A single command receives a copy of the whole polygon.
        If listaSuddivisione.Count = 1 Then
            listaBordi.Add(bordoPoligono.getClone)
            If Not IsNothing(listaSuddivisione(0).rifItemSerramento) Then listaSuddivisione(0).rifItemSerramento.setBordoEsternoEdInterno(listaBordi(0))
            suddividiPoligonoInOrizzontale_e_ImpostaBordi_ = listaBordi
            Exit Function
        End If

        Dim verticeSupSX As Bordo.Vertice = Nothing
        Dim verticeInfSX As Bordo.Vertice = Nothing
        ' Right cut vertex of the previous section; it closes the current section's right side
        ' once the walk drops below the section's bottom.
        Dim verticeDaInserireInSeguito As Bordo.Vertice = Nothing 'verificare sotto 'contenitoreVerticePerIlPuntoDelTaglio' lo uso solo come riferimento
        'Ciclo per la suddivisione dei poligoni
        For i As Integer = 0 To listaSuddivisione.Count - 1
            Dim nuovoBordo As New Bordo(bordoPoligono.getSerPrincipale)
            listaBordi.Add(nuovoBordo)

            With listaSuddivisione(i)
                If Not IsNothing(.rifItemSerramento) Then .rifItemSerramento.setBordoEsternoEdInterno(nuovoBordo)
            End With

            'creo i nuovi vertici
            Dim CampionatoreDelPuntoSuccessivo As GeneratoreElementiSerramento.stepGestioneSuddivisioneOrizzontale
            ' Each section starts at its bottom-left vertex: vertex 0 for the first, the previous
            ' section's left cut afterwards.
            If i = 0 Then
                verticeInfSX = bordoPoligono.getVertice(0).getClone
                nuovoBordo.addVertice(verticeInfSX)
            Else
                nuovoBordo.addVertice(verticeInfSX)
            End If

            ' Example: bottom at Y 600 with distance 400 puts the cut at Y 1000.
            Dim rifVerticeInferiore As Nullable(Of Decimal) = verticeInfSX.punto.Y
            Dim rifVerticeSuperiore As Nullable(Of Decimal)
            If listaSuddivisione(i).distanza_BordoINF_BordoSUP.HasValue AndAlso Not listaSuddivisione(i).isUltimoElementoSUP Then
                rifVerticeSuperiore = verticeInfSX.punto.Y + listaSuddivisione(i).distanza_BordoINF_BordoSUP.Value
            Else
                'se la distanza non è definita, verrà assorbita l'eventuale rimananza con l'elemento successivo
                rifVerticeSuperiore = Nothing
            End If

            If rifVerticeSuperiore.HasValue Then
                CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.CercaInterruzioneSX
            Else
                ' With no upper cut the section goes straight to closing and keeps every edge end
                ' at or above its bottom.
                CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.ChiudiPezzo
            End If

            'ciclo per la creazione dei nuovi vertici
            Dim contenitoreVerticeVerticaleDaInserireInSeguito As Bordo.Vertice = Nothing 'verificare sotto 'contenitoreVerticePerIlPuntoDelTaglio' lo uso solo come riferimento
            Dim verticeSuccessivo As Bordo.Vertice
            Dim verticeDaControllare As Bordo.Vertice
            Dim contenitoreVerticePerIlPuntoDelTaglio As Bordo.Vertice = Nothing
            ' verticeDaControllare is the start of edge ii and verticeSuccessivo is its end.
            For ii As Integer = 0 To bordoPoligono.getNumeroDiVertici - 1
                verticeSuccessivo = bordoPoligono.getVerticeSuccessivo(ii)
                verticeDaControllare = bordoPoligono.getVertice(ii)
                If CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.CercaInterruzioneSX Then  'verifico che il punto sia successivo all'ultimo segmento di interruzione che passa per il bordo inferiore
                    ' The first edge whose end reaches the cut Y crosses the left side; earlier
                    ' edge ends lie below the cut and are added as they are.
                    If isEqual(verticeSuccessivo.punto.Y, rifVerticeSuperiore) OrElse verticeSuccessivo.punto.Y > rifVerticeSuperiore Then
                        contenitoreVerticePerIlPuntoDelTaglio = nuovoBordo.getNewVertice
                        contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo = verticeDaControllare.TrattoDiBordo.getClone(contenitoreVerticePerIlPuntoDelTaglio)
                        ' When the edge end lies exactly on the cut, that vertex is the left
                        ' corner. If its outgoing tract is an arc and this is not the last
                        ' command, the corner gets a straight tract for the horizontal cut, and
                        ' the next section starts from a copy that keeps the arc.
                        If isEqual(verticeSuccessivo.punto.Y, rifVerticeSuperiore) Then
                            If TypeOf (verticeSuccessivo.TrattoDiBordo) Is Bordo.TrattoDiBordo_Arco Then
                                If i = listaSuddivisione.Count - 1 Then
                                    contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo = verticeSuccessivo.TrattoDiBordo.getClone(contenitoreVerticePerIlPuntoDelTaglio)
                                    verticeInfSX = contenitoreVerticePerIlPuntoDelTaglio
                                Else
                                    contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto(contenitoreVerticePerIlPuntoDelTaglio)
                                    contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo.setRiferimentiDelBordo(verticeDaControllare.TrattoDiBordo.getRiferimentoDelBordo)
                                    verticeInfSX = verticeSuccessivo.getClone
                                End If
                            Else
                                contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo = verticeDaControllare.TrattoDiBordo.getClone(contenitoreVerticePerIlPuntoDelTaglio)
                                verticeInfSX = contenitoreVerticePerIlPuntoDelTaglio
                            End If
                            contenitoreVerticePerIlPuntoDelTaglio.punto = verticeSuccessivo.punto
                        Else
                            ' Otherwise the corner is interpolated on the edge, and this same
                            ' vertex object also becomes the start of the next section.
                            contenitoreVerticePerIlPuntoDelTaglio.punto = getPuntoIntermedio_by_Y(verticeDaControllare.punto, verticeSuccessivo.punto, rifVerticeSuperiore)
                            verticeInfSX = contenitoreVerticePerIlPuntoDelTaglio
                        End If
                        nuovoBordo.addVertice(contenitoreVerticePerIlPuntoDelTaglio)
                        CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.CercaInterruzioneDX
                    Else
                        nuovoBordo.addVertice(verticeSuccessivo)
                    End If
                Else
                    If CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.CercaInterruzioneDX Then
                        ' Edge ends still above the cut lie on the top part, which belongs to
                        ' later sections, and are skipped.
                        If Not isEqual(verticeSuccessivo.punto.Y, rifVerticeSuperiore) AndAlso verticeSuccessivo.punto.Y >= rifVerticeSuperiore Then Continue For
                        contenitoreVerticePerIlPuntoDelTaglio = nuovoBordo.getNewVertice
                        ' The right corner takes the edge end's tract when that end lies on the
                        ' cut; otherwise it takes the crossed edge's tract and an interpolated
                        ' point. It is kept to close the next section's right side.
                        If isEqual(verticeSuccessivo.punto.Y, rifVerticeSuperiore) Then
                            contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo = verticeSuccessivo.TrattoDiBordo.getClone(contenitoreVerticePerIlPuntoDelTaglio)
                            contenitoreVerticePerIlPuntoDelTaglio.punto = verticeSuccessivo.punto
                        Else
                            contenitoreVerticePerIlPuntoDelTaglio.TrattoDiBordo = verticeDaControllare.TrattoDiBordo.getClone(contenitoreVerticePerIlPuntoDelTaglio)
                            contenitoreVerticePerIlPuntoDelTaglio.punto = getPuntoIntermedio_by_Y(verticeDaControllare.punto, verticeSuccessivo.punto, rifVerticeSuperiore)
                        End If
                        nuovoBordo.addVertice(contenitoreVerticePerIlPuntoDelTaglio)
                        contenitoreVerticeVerticaleDaInserireInSeguito = contenitoreVerticePerIlPuntoDelTaglio
                        ' After the right corner, the same edge is tested at once by the closing
                        ' step below.
                        CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.ChiudiPezzo
                    End If
                    If CampionatoreDelPuntoSuccessivo = stepGestioneSuddivisioneOrizzontale.ChiudiPezzo Then
                        ' Edge ends at or above the section's bottom are kept, except ones at the
                        ' same position as the first vertex or the last one added.
                        If isEqual(verticeSuccessivo.punto.Y, rifVerticeInferiore) OrElse verticeSuccessivo.punto.Y > rifVerticeInferiore Then
                            'evito di inserire punti doppi
                            If isEqual(verticeSuccessivo.punto.Y, nuovoBordo.getVertice(0).punto.Y) AndAlso isEqual(verticeSuccessivo.punto.X, nuovoBordo.getVertice(0).punto.X) Then
                                'evito di inserire il punto in quanto è il punto iniziale
                            ElseIf isEqual(verticeSuccessivo.punto.Y, nuovoBordo.getVertice(nuovoBordo.getNumeroDiVertici - 1).punto.Y) AndAlso isEqual(verticeSuccessivo.punto.X, nuovoBordo.getVertice(nuovoBordo.getNumeroDiVertici - 1).punto.X) Then
                                ' evito anche l'ultimo punto
                            Else
                                nuovoBordo.addVertice(verticeSuccessivo)
                            End If
                        Else
                            ' An edge end below the bottom means the walk has passed the section,
                            ' so the previous section's right cut closes it; without that cut the
                            ' split cannot be done.
                            If IsNothing(verticeDaInserireInSeguito) Then
                                Throw New Exception("Impossibile eseguire la suddivisione richiesta!")
                            End If
                            ' The right cut is not added again if the last vertex already is it or
                            ' sits at the same position.
                            If nuovoBordo.getVertice(nuovoBordo.getNumeroDiVertici - 1).Equals(verticeDaInserireInSeguito) OrElse (isEqual(verticeDaInserireInSeguito.punto.Y, nuovoBordo.getVertice(nuovoBordo.getNumeroDiVertici - 1).punto.Y) AndAlso isEqual(verticeDaInserireInSeguito.punto.X, nuovoBordo.getVertice(nuovoBordo.getNumeroDiVertici - 1).punto.X)) Then
                                'non inserisco sulla stessa linea un secondo nodo
                            Else
                                nuovoBordo.addVertice(verticeDaInserireInSeguito)
                            End If
                            Exit For
                        End If
                    End If
                End If
                'proseguo con i punti successivi
            Next
            'Mi preparo per il poligono successivo
            verticeDaInserireInSeguito = contenitoreVerticeVerticaleDaInserireInSeguito
        Next

        suddividiPoligonoInOrizzontale_e_ImpostaBordi_ = listaBordi
    End Function

    ''' <summary>Restituisce il punto sul tratto di arco in cui passa la x indicata.</summary>
    Public Shared Function getPuntoIntermedio_per_Arco(puntoPrecedente As myPoint, centro As myPoint,
                                                        coordinataX As Decimal) As myPoint
        ' Returns the point at X = coordinataX on the circle through puntoPrecedente around
        ' centro, taking the upper of the two intersections. Example: centre (500,0),
        ' puntoPrecedente (0,0) and X 800 give radius 500, offset 300 and Y 400.
        getPuntoIntermedio_per_Arco = New myPoint
        Dim T, T2 As Decimal
        ' Math.Pow and Math.Sqrt work in Double, so values are converted from Decimal and back,
        ' and the result can differ slightly from exact Decimal arithmetic.
        Dim distAppo3 As Decimal = Math.Pow((puntoPrecedente.X - centro.X), 2) + Math.Pow((puntoPrecedente.Y - centro.Y), 2)
        Dim raggioQuadro As Decimal = (Math.Sqrt(distAppo3))
        Dim valoreAppoggioPerYZero As Decimal = Math.Abs(centro.X - coordinataX)
        ' When X lies farther from the centre than the radius, T is negative, Math.Sqrt returns
        ' NaN, and converting NaN to Decimal throws an OverflowException.
        T = (raggioQuadro * raggioQuadro - valoreAppoggioPerYZero * valoreAppoggioPerYZero)
        T2 = Math.Sqrt(T)
        getPuntoIntermedio_per_Arco.X = coordinataX
        'sulla x passano due punti, il più basso è la Y negativo
        getPuntoIntermedio_per_Arco.Y = centro.Y + T2
    End Function

    ''' <summary>Restituisce il punto sul tratto di retta</summary>
    Public Shared Function getPuntoIntermedio_by_X(puntoPrecedente As myPoint, puntoSuccessivo As myPoint,
                                                        coordinataX As Decimal) As myPoint
        ' Linear interpolation along the segment. Example: (0,0) to (1000,500) at X 400 gives Y
        ' 200. Equal X values at both ends, as on a vertical segment, make the Decimal division
        ' throw DivideByZeroException.
        getPuntoIntermedio_by_X = New myPoint()
        getPuntoIntermedio_by_X.X = coordinataX
        getPuntoIntermedio_by_X.Y = puntoPrecedente.Y + (((puntoSuccessivo.Y - puntoPrecedente.Y) * (coordinataX - puntoPrecedente.X)) / (puntoSuccessivo.X - puntoPrecedente.X))
    End Function
    Public Shared Function getPuntoIntermedio_by_Y(puntoPrecedente As myPoint, puntoSuccessivo As myPoint,
                                                        coordinataY As Decimal) As myPoint
        ' The same interpolation by Y. Example: (1000,1000) to (1000,0) at Y 600 gives X 1000;
        ' equal Y values, as on a horizontal segment, throw DivideByZeroException.
        getPuntoIntermedio_by_Y = New myPoint()
        getPuntoIntermedio_by_Y.Y = coordinataY
        getPuntoIntermedio_by_Y.X = puntoPrecedente.X + (((puntoSuccessivo.X - puntoPrecedente.X) * (coordinataY - puntoPrecedente.Y)) / (puntoSuccessivo.Y - puntoPrecedente.Y))
    End Function

    ''' <summary>
    ''' Builds the frame outline. The shape picks the builder, and rectangles, trapezoids and any
    ''' shape not listed all use the trapezoid builder. The measurement type then decides whether
    ''' the outline is returned as built or resized through a Cornice of per-side sections.
    ''' </summary>
    Public Function generaBordoTelaioDaProprietaSerramento(ser As StrutturaSerramento) As Bordo
        Dim bordoEsternotelaio As Bordo
        Select Case ser.forma
            Case SerramentoTYPE.FormaSerramento.Rettangolare
                bordoEsternotelaio = getBordoTelaio_x_Trapezio(ser)
            Case SerramentoTYPE.FormaSerramento.Trapezio
                bordoEsternotelaio = getBordoTelaio_x_Trapezio(ser)
            Case SerramentoTYPE.FormaSerramento.ArcoRegolare
                bordoEsternotelaio = getBordo_x_SerramentoFormaArco(ser, tipoArcoENUM.Regolare)
            Case SerramentoTYPE.FormaSerramento.ArcoRibassato
                bordoEsternotelaio = getBordo_x_SerramentoFormaArco(ser, tipoArcoENUM.Ribassato)
            Case SerramentoTYPE.FormaSerramento.LatoSuperioreSagomato
                bordoEsternotelaio = Me.getBordo_x_SerramentoFormaLatoSuperioreSagomato(ser)
            Case Else
                bordoEsternotelaio = getBordoTelaio_x_Trapezio(ser)
        End Select

        ' Measures taken on the outside of the frame or of the sashes are returned unchanged; a
        ' battuta measure and every other type are resized by the helpers below.
        If ser.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.EsternoTelaio Then
            Return bordoEsternotelaio
        ElseIf ser.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.BattutaTelaio Then
            Return Me.generaBordoTelaioDaMisuraInternoBattutaDelTelaio(bordoEsternotelaio, ser.getTelaio)
        ElseIf ser.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.EsternoAnte Then
            Return bordoEsternotelaio
        Else
            'nel caso ci siano sagome rientranti, verifico se coincidono col bordo degli ante e se sono internamente definiti
            Return Me.generaBordoTelaioDaMisuraInternoTelaio(bordoEsternotelaio, ser.getTelaio)
        End If
    End Function

    ''' <summary>si crea il bordo da astrarre un po a tutti i lati, ad eccezione dell'elemento che è stato inserito</summary>
    Public Function generaBordoTelaioDaMisuraInternoTelaio(bordoInternoNominale As Bordo, Telaio As Telaio) As Bordo
        ' Side i gets the section of the Telaio's Affiancato at the same index, or 0 when there is
        ' none, and the Cornice then resizes the outline from those sections; side indices follow
        ' the outline's vertex order.
        Dim astrazione As New Cornice(Telaio)
        For i As Integer = 0 To bordoInternoNominale.getNumeroDiVertici - 1
            Dim elemento As Affiancato = Telaio.getAffiancato(i)
            Dim sezione As Decimal = 0
            If Not IsNothing(elemento) Then sezione = elemento.getSezione()
            astrazione.setSezioneDelLato_PerElementoEsterno(i, sezione)
        Next
        Return astrazione.getBordoRidimensionato_By_Sezioni(bordoInternoNominale)
    End Function

    ''' <summary>si crea il bordo da astrarre un po a tutti i lati, ad eccezione dell'elemento che è stato inserito</summary>
    Public Function generaBordoTelaioDaMisuraInternoBattutaDelTelaio(bordoInternoBattutaNominale As Bordo, Telaio As Telaio) As Bordo
        developer.CodiceDaMigliorare()
        ' Every side gets the same section, the value of getBattutaEsternoTelaio, before the
        ' Cornice resizes the outline.
        Dim astrazione As New Cornice(Telaio)

        For i As Integer = 0 To bordoInternoBattutaNominale.getNumeroDiVertici - 1
            Dim sezione As Decimal = 0
            sezione = Telaio.getBattutaEsternoTelaio()
            astrazione.setSezioneDelLato_PerElementoEsterno(i, sezione)
        Next
        Return astrazione.getBordoRidimensionato_By_Sezioni(bordoInternoBattutaNominale)
    End Function

End Class
