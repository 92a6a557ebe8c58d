Imports PelroVan.Elemento

Partial Public Class GeneratoreElementiSerramento


    Private _serPrincipale As StrutturaSerramento
    Private _listaErrori As New List(Of String)

    Sub New()
    End Sub

    'sett 27, 2023 - ricodificata la procedura di gestione delle ottimizzazioni
    Public Sub generaElementi(ByVal serPrincipale As StrutturaSerramento)

        _serPrincipale = serPrincipale

        ' Errors are per call, so a previous run's messages never leak into this report.
        _listaErrori.Clear()


        'aggiorna le proprità di tutti gli oggetti del serramento
        _serPrincipale.RefreshDMProperties()
        Try
            Dim LarghezzaDelBordoEsterno As Decimal = _serPrincipale.getL
            Dim AltezzaLatoSX As Decimal = _serPrincipale.getH_SX
            Dim AltezzaLatoDx As Decimal = _serPrincipale.getH_DX
            ' Invalid measures return silently. No exception is raised and the element lists are
            ' left exactly as the previous run built them.
            If LarghezzaDelBordoEsterno <= 0 OrElse
                AltezzaLatoSX < 0 OrElse
                AltezzaLatoDx < 0 OrElse
                (AltezzaLatoSX = 0 And AltezzaLatoDx = 0) Then

                Exit Sub

            End If

        Catch ex As Exception

            Throw ex

        End Try

        Try

            generaElementiPerSerramento_GestendoEventualiOttimizzazioni()

            generaElementiGrafici_x_Lavorazioni(serPrincipale)
            generaQuote(serPrincipale)
            If Not String.IsNullOrEmpty(serPrincipale.MessaggioDaVisualizzareSullImmagine) Then
                generaMessaggioInBasso(serPrincipale, serPrincipale.MessaggioDaVisualizzareSullImmagine)
            End If

        Catch ex As Exception
            ' Only an exception that escapes a step lands here. Any steps after it are skipped.
            ' Per-light errors are collected inside GeneraElementiDellaLuce instead.
            _listaErrori.Add(ex.Message)
        End Try

        ' All errors are counted, but only the first message is shown. For example, three failed
        ' lights produce "Numero di errori: 3" followed by the first message.
        If _listaErrori.Count > 0 Then
            Throw New Exception("Errore durante la generazione degli elementi." &
                            vbCrLf & "Numero di errori: " & _listaErrori.Count.ToString() &
                            vbCrLf & "Errore (1):" & _listaErrori.Item(0))
        End If


    End Sub


    ''' <summary>
    ''' Generazione degli elementi per il serramento gestendo gli eventuali elementi ottimizzati, qualora richiesto
    ''' </summary>
    Private Sub generaElementiPerSerramento_GestendoEventualiOttimizzazioni()

        ' The first pass always uses nominal measures. The optimized pass, if any, rebuilds
        ' everything from scratch.
        _serPrincipale.setMetodoDiElaborazione(StrutturaSerramento.MetodoDiElaborazioneENUM.ElaboraConMisureNominali)
        generaElementiPerSerramento_()

        ' If any light failed during the nominal pass, its partial elements are kept and no
        ' optimization is attempted.
        If _listaErrori.Count > 0 Then
            'è occorso qualche errore durante la generazione, skippo la gestione ottimizzazione
            Exit Sub
        End If

        Dim ottiMisure As OttimizzatoreMisure_Base
        ' The optimizer is chosen by an exact, case-sensitive match on the parameter string.
        If GestSerParametri.getTipoOttimizzatore(_serPrincipale.getDataManager()) = "ZENTERIO" Then
            ottiMisure = New OttimizzatoreMisure_PrimaVersione_x_Zenterio()
        Else
            ottiMisure = New OttimizzatoreMisure()
        End If


        If _serPrincipale.isRichiestaOttimizzazione Then

            ' If optimization is requested but no post-optimization is needed, the nominal-pass
            ' elements stand as they are.
            If _serPrincipale.isNecessariaPostOttimizzazione Then

                _serPrincipale.setMetodoDiElaborazione(StrutturaSerramento.MetodoDiElaborazioneENUM.ElaboraConMisureOttimizzate)
                Dim ris As OttimizzatoreMisure_Base.OttimizzazioneResult = ottiMisure.OttimizzaMisureDelSerramento(_serPrincipale)
                Select Case ris
                    ' No applicable optimization keeps the nominal-pass elements, even though the
                    ' method has already been switched to optimized measures.
                    Case OttimizzatoreMisure_Base.OttimizzazioneResult.OttimizzazioneNonNecessaria
                    Case OttimizzatoreMisure_Base.OttimizzazioneResult.OttimizzazioneEseguita
                        'effettua di nuovo il calcolo del serramento passando le misure ottimizzate
                        generaElementiPerSerramento_()
                        ' The second pass adds its errors to the same list, so they are reported
                        ' by generaElementi.
                        Exit Sub
                    Case Else
                        ' Any other result ends up as the first reported error through the catch
                        ' in generaElementi.
                        Throw New Exception("Si è verificato un errore durante l'ottimizzazione delle misure!")
                End Select

            End If

        Else

            'reimposta le misure cosi come erano state immesse in fase di disegno, senza ottimizzazioni speciali
            ottiMisure.ImpostaOttimizzazioneDiBase_SenzaOttimizzazioniSpeciali(_serPrincipale)

        End If

    End Sub

    ''' <summary>
    ''' This can run twice per generation, so it must start by clearing every derived element.
    ''' </summary>
    Private Sub generaElementiPerSerramento_()

        _serPrincipale.RefreshDMProperties()
        _serPrincipale.getTelaio.RefreshDMProperties()
        'elimina tutti i subitem derivati dal serramento
        _serPrincipale.clearListOfElements(True)
        If _serPrincipale.getTelaio.tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioStandard Then

            'impostazione del bordo esterno del telaio
            CodiceDaCompletare()
            _serPrincipale.setBordoEsternoEdInterno(generaBordoTelaioDaProprietaSerramento(_serPrincipale))
            ' The frame border depends on the window's inner border, so the window border must be
            ' set first.
            _serPrincipale.getTelaio.setBordoEsternoEdInterno(_serPrincipale.getBordoInterno())

            'definizione del bordo esterno o interno del telaio
            impostaStrutturaPerTelaioStandard(_serPrincipale.getTelaio())

            'generazione degli elementi grafici della luce
            GeneraElementiDellaLuce(_serPrincipale.getTelaio().getLuceBordoEsterno_x_PerTelaiPersonalizzati())


        ElseIf _serPrincipale.getTelaio.tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioPersonalizzato Then

            'impostazione del bordo esterno del telaio
            _serPrincipale.setBordoEsternoEdInterno(generaBordoTelaioDaProprietaSerramento(_serPrincipale))

            _serPrincipale.getTelaio.setBordoEsternoEdInterno(_serPrincipale.getBordoInterno())

            'generazione degli elementi grafici della luce
            GeneraElementiDellaLuce(_serPrincipale.getTelaio().getLuceBordoEsterno_x_PerTelaiPersonalizzati())

        ElseIf _serPrincipale.getTelaio.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
            'simile al telaio personalizzato ma in questo caso non si deve tenere conto dei montanti o dei traversi del telaio
            'ripinitino i montanti laterali allo stato iniziale

            'impostazione del bordo esterno del telaio
            _serPrincipale.setBordoEsternoEdInterno(generaBordoTelaioDaProprietaSerramento(_serPrincipale))
            ' With no frame, the side posts are emptied so that they take no room and the light
            ' matches the window's inner border.
            _serPrincipale.getTelaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati.listaAffiancati.Clear()
            _serPrincipale.getLuce1.listaAffiancati.Clear()

            'il telaio e la luce tendono a coincidere
            _serPrincipale.getTelaio.getLuce1.setBordoEsternoEdInterno(_serPrincipale.getBordoInterno())
            GeneraElementiDellaLuce(_serPrincipale.getTelaio.getLuce1)

        Else
            ' This exception escapes to generaElementi, where it becomes the reported error.
            Throw New ApplicationException("Errore durante l'impostazione del telaio: tipo telaio non riconosciuto!")
        End If

        _serPrincipale.getTelaio.AggiornaStruttura_e_Dati()

        'aggiorna le proprità di tutti gli oggetti del serramento
        _serPrincipale.RefreshDMProperties()

        Telaio.NOTE_LuceStratoEsterno()
        ' The outer layer comes after the frame structure is updated, because LFM clones the
        ' frame's SX and DX side posts.
        GeneraStratoEsterno_SePrevisto(_serPrincipale.getTelaio())

        'esamina se esiste un eventuale telaietto di cover
        Dim telaiettoCover As Telaio = _serPrincipale.getTelaio.getTelaiettoPerCover
        If Not IsNothing(telaiettoCover) Then
            GeneraTelaiettoCover(_serPrincipale.getTelaio, telaiettoCover)
        End If

        ' The valance is added last and is drawn on top of the window's own element list.
        GeneraMantovana_SePrevista()

    End Sub

    Private Sub GeneraStratoEsterno_SePrevisto(Telaio As Telaio)

        Telaio.NOTE_LuceStratoEsterno()
        Dim tipoLuceStratoEsterno As String = Telaio.getTipoLuceStratoEsterno()

        ' An empty type removes any outer layer left over from earlier runs.
        If String.IsNullOrEmpty(tipoLuceStratoEsterno) Then
            Telaio.setLuceStratoEsterno(Nothing)
            Exit Sub
        End If

        Select Case tipoLuceStratoEsterno

            ' Codes are matched exactly. Any other non-empty value throws.
            Case "LBE"
                GeneraStratoEsternoTelaio_LuceBordoEsterno(Telaio)
            Case "LFM"
                GeneraStratoEsternoTelaio_LuceFraMontanti(Telaio)

            Case Else
                Throw New Exception("Errore in 'GeneraStratoEsterno': tipo non riconosciuto: " & tipoLuceStratoEsterno)

        End Select

    End Sub

    Private Sub GeneraStratoEsternoTelaio_LuceBordoEsterno(Telaio As Telaio)
        'in questo caso la luce esterna è coincidente col bordo esterno del telaio
        'caso pù semplce visto che, generalmente, la luce esterna sarà la luce principale del telaio

        Dim luceStratoEsterno As Luce = Telaio.getLuceStratoEsterno()

        ' An existing outer layer is reused. A new one is created only when none is present.
        If IsNothing(luceStratoEsterno) Then
            luceStratoEsterno = New Luce(Telaio, Nothing)
            Telaio.setLuceStratoEsterno(luceStratoEsterno)
        End If

        luceStratoEsterno.setBordoEsternoEdInterno(Telaio.getBordoEsterno.getClone())

        GeneraElementiDellaLuce(luceStratoEsterno)

    End Sub

    Private Sub GeneraStratoEsternoTelaio_LuceFraMontanti(Telaio As Telaio)

        Dim luceStratoEsterno As Luce = Telaio.getLuceStratoEsterno()

        If IsNothing(luceStratoEsterno) Then
            luceStratoEsterno = New Luce(Telaio, Nothing)
            Telaio.setLuceStratoEsterno(luceStratoEsterno)
        End If

        'comprende la gestione dei montanti laterali 

        'creazione della luce principale - solo come struttura
        Dim luceOk As New Luce(Telaio, Nothing)

        'impostazione del bordo interno
        luceOk.setBordoEsternoEdInterno(Telaio.getBordoEsterno.getClone)

        'bordo sinistro
        Dim affiancato As Affiancato = Telaio.getAffiancato_by_Pos("SX")
        ' The frame must have both SX and DX side posts, otherwise getClone is called on Nothing.
        luceOk.listaAffiancati.Add(affiancato.getClone(Telaio))

        'bordo destro
        affiancato = Telaio.getAffiancato_by_Pos("DX")
        luceOk.listaAffiancati.Add(affiancato.getClone(Telaio))

        'imposta gli eventuali affiancati a corona
        Dim DistDivisore As Integer = 999
        GestisciAffiancatiInterni_a_Corona(luceOk, DistDivisore)

        ' The outer layer takes the temporary light's inner border, so it spans between the side
        ' posts and any corona posts.
        luceStratoEsterno.setBordoEsternoEdInterno(luceOk.getBordoInterno.getClone())
        GeneraElementiDellaLuce(luceStratoEsterno)

    End Sub

    Private Sub GeneraTelaiettoCover(TelaioDaCoprireConCover As Telaio, TelaiettoCover As Telaio)

        TelaiettoCover.RefreshDMProperties()

        'definizione del bordo esterno o interno del telaio
        impostaStrutturaPerTelaioStandard(TelaiettoCover)

        'UN TELAIETTCOVER DA'' IMPOSTATO SUI BORDINI DELLA COVER

        Dim bordoInternoTelaio As Bordo
        ' Without a DDX structure, the covered frame's main light supplies the inner border.
        ' Otherwise the manager derives it from the DDX.
        If IsNothing(_serPrincipale.getGestore.getDDX_StrutturaSerramento) Then
            bordoInternoTelaio = TelaioDaCoprireConCover.getLuce1.getBordoInterno
        Else
            bordoInternoTelaio = _serPrincipale.getGestore.getBordoInternoTelaio_da_DDX(TelaioDaCoprireConCover)
        End If

        ' Without an inner border the cover is silently not built.
        If Not IsNothing(bordoInternoTelaio) Then

            'costruzione della cornice del bordo interno del telaio
            Dim cor As New Cornice(Nothing)
            ' Positions are read by vertex index, so this list must have at least as many entries
            ' as the border has vertices.
            Dim listaPos() As String = bordoInternoTelaio.getPosizioneDeiLati()

            For x As Integer = 0 To bordoInternoTelaio.getNumeroDiVertici() - 1
                'attribuzioni al lato interno del telaice del valore del lato spessore del bordino sul telaio da coprire
                'impostazione dello spessore della sezione nella cornice
                'di fatto maggiorando le misure interne di quanto è lo spessore della bordura di protezione
                Dim sezione As Decimal = -TelaiettoCover.getBordinoDellaCover_by_PosizioneDelLato(listaPos(x))

                cor.setSezioneDelLato_PerElementoEsterno(x, sezione)

            Next

            TelaiettoCover.setBordoInterno(cor.getBordoRidimensionato_By_Sezioni(bordoInternoTelaio))

            ' For a cover the outer border is derived from the inner one, which is the reverse of
            ' the standard frame.
            Dim BordoEsterno As Bordo = Me.generaBordoTelaioDaMisuraInternoTelaio(TelaiettoCover.getBordoInterno, TelaiettoCover)
            TelaiettoCover.setBordoEsternoEdInterno(BordoEsterno)

            ' Dividers must be aligned before the cover's light elements are generated.
            ImpostaStrutturaInternaDellaCover(TelaioDaCoprireConCover, TelaiettoCover)

            'generazione degli elementi grafici della luce
            GeneraElementiDellaLuce(TelaiettoCover.getLuceBordoEsterno_x_PerTelaiPersonalizzati())

        End If

    End Sub

    Private Sub ImpostaStrutturaInternaDellaCover(TelaioDaCoprireConCover As Telaio, TelaiettoCover As Telaio)

        ' The main window frame is skipped. Only inner frames, such as a sash frame, get their
        ' cover dividers aligned.
        If TelaioDaCoprireConCover.isTelaioDelSerramento = False Then

            Try

                If TelaioDaCoprireConCover.getSerramento.getGestore.hasStrutturaDDX Then

                    Dim listaDDXElementoSerramento As List(Of DDX_StrutturaSerramento.DDXElementoSerramento) = Nothing
                    Dim padre As SerItem = TelaioDaCoprireConCover.getParent

                    padre.GetType()

                    ' In the DDX branch only frames whose parent is a sash are aligned. Any other
                    ' parent leaves the cover dividers untouched.
                    If TypeOf padre Is Anta Then

                        'Modifica 14 sett, 2023: impostazione anche delle quote dei divisori nella cover con struttura ddx

                        Dim indiceAnta As Integer = CType(padre, Anta).getAntaIndex() - 1
                        listaDDXElementoSerramento = _serPrincipale.getGestore.getDDX_StrutturaSerramento.getListaAnte()(indiceAnta).getListaDivisori

                        Dim listaDivisoriinTelaiettoCover As List(Of Divisore) = TelaiettoCover.getLuce1.listaDivisori
                        'allineamento in termini di numero dei divisori - ossia tanti quanti quelli previsti nella struttura definita dal DDX
                        If listaDivisoriinTelaiettoCover.Count <> listaDDXElementoSerramento.Count Then

                            If listaDivisoriinTelaiettoCover.Count > listaDDXElementoSerramento.Count Then
                                'riduzione
                                Do While listaDivisoriinTelaiettoCover.Count > listaDDXElementoSerramento.Count
                                    'attribuisce l'ultimo
                                    'un solo ciclo richiede l'aggiornamento del telaio
                                    TelaiettoCover.getLuce1.RemoveTraversoInUltimaPosizione()

                                Loop

                            Else
                                'incremento
                                For x As Integer = listaDivisoriinTelaiettoCover.Count + 1 To listaDDXElementoSerramento.Count
                                    'un solo ciclo richiede l'aggiornamento del telaio
                                    Dim divisoreNew As New Divisore(TelaiettoCover.getLuce1)
                                    TelaiettoCover.getLuce1.AddTraverso(divisoreNew)
                                Next
                            End If


                        End If

                        'individuazione della misura Y dell'estremo inferiore del telaio da coprire rispetto al quale 
                        'saranno gestiti i divisori della cover con struttura ddx
                        Dim YMinTelaioDC As Decimal
                        YMinTelaioDC = TelaioDaCoprireConCover.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin

                        For x As Integer = 0 To listaDivisoriinTelaiettoCover.Count - 1

                            Dim divisoreElementoStrutturaSerramento As Divisore = listaDivisoriinTelaiettoCover.Item(x)
                            Dim divisoreDDX As DDX_StrutturaSerramento.DDXElementoSerramento = listaDDXElementoSerramento.Item(x)

                            ' The offset is measured from the bottom of the covered frame's outer
                            ' border to the divider axis, which is the DDX origin plus half its
                            ' thickness. For example, origin Y 800, thickness 60 and frame YMin 0
                            ' give 830. The result is rounded to 2 decimals.
                            Dim distanzaDaBordoInferioreTelaioDC As Decimal = (divisoreDDX.getGeometria.puntoOrigine.Y + divisoreDDX.getSpessore / 2) - YMinTelaioDC

                            ' Every cover divider is forced to a traverso whose quote is on its
                            ' axis, referenced to the frame's bottom edge, whatever it was before.
                            divisoreElementoStrutturaSerramento.tipoQuota = SerramentoTYPE.TipoQuota.Asse.getCodice()
                            divisoreElementoStrutturaSerramento.riferimento = SerramentoTYPE.TipoRiferimento.TelaioBordoINF.getCodice()
                            divisoreElementoStrutturaSerramento.setTipoDivisore(Divisore.tipoDivisoreENUM.Traverso)
                            divisoreElementoStrutturaSerramento.setDistanza_Riferimento_Quota(Math.Round(distanzaDaBordoInferioreTelaioDC, 2))


                        Next

                    End If

                Else

                    'Modifica 14 sett, 2023: impostazione anche delle quote dei divisori nella cover

                    Dim listaDivisoriinTelaioDaCoprire As List(Of Divisore) = TelaioDaCoprireConCover.getLuce1.listaDivisori
                    Dim listaDivisoriinTelaiettoCover As List(Of Divisore) = TelaiettoCover.getLuce1.listaDivisori

                    'allineamento in termini di numero dei divisori - ossia tanti quanti quelli presenti nel telaio da coprire
                    If listaDivisoriinTelaiettoCover.Count <> listaDivisoriinTelaioDaCoprire.Count Then

                        If listaDivisoriinTelaiettoCover.Count > listaDivisoriinTelaioDaCoprire.Count Then
                            'riduzione
                            Do While listaDivisoriinTelaiettoCover.Count > listaDivisoriinTelaioDaCoprire.Count
                                'attribuisce l'ultimo
                                'un solo ciclo richiede l'aggiornamento del telaio
                                TelaiettoCover.getLuce1.RemoveTraversoInUltimaPosizione()

                            Loop

                        Else
                            'incremento
                            For x As Integer = listaDivisoriinTelaiettoCover.Count + 1 To listaDivisoriinTelaioDaCoprire.Count
                                'un solo ciclo richiede l'aggiornamento del telaio
                                Dim divisoreNew As New Divisore(TelaiettoCover.getLuce1)
                                TelaiettoCover.getLuce1.AddTraverso(divisoreNew)
                            Next
                        End If


                    End If

                    Dim YMinTelaioDC As Decimal
                    YMinTelaioDC = TelaioDaCoprireConCover.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin

                    For x As Integer = 0 To listaDivisoriinTelaiettoCover.Count - 1

                        Dim divisoreLuceTelaioDaCoprire As Divisore = listaDivisoriinTelaioDaCoprire.Item(x)
                        Dim divisoreLuceTelaiettoCover As Divisore = listaDivisoriinTelaiettoCover.Item(x)

                        ' The divider axis is taken as the midpoint of the covered divider's
                        ' vertical extremes, measured from the bottom of the covered frame. For
                        ' example, YMin 770, YMax 830 and frame YMin 0 give 800. Unlike the DDX
                        ' branch, this value is not rounded.
                        Dim distanzaDaBordoInferioreTelaioDC As Decimal = (divisoreLuceTelaioDaCoprire.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax +
                                                                             divisoreLuceTelaioDaCoprire.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin) / 2 - YMinTelaioDC

                        divisoreLuceTelaiettoCover.tipoQuota = SerramentoTYPE.TipoQuota.Asse.getCodice()
                        divisoreLuceTelaiettoCover.riferimento = SerramentoTYPE.TipoRiferimento.TelaioBordoINF.getCodice()
                        divisoreLuceTelaiettoCover.setTipoDivisore(Divisore.tipoDivisoreENUM.Traverso)

                        divisoreLuceTelaiettoCover.setDistanza_Riferimento_Quota(distanzaDaBordoInferioreTelaioDC)

                    Next

                End If

            Catch ex As Exception

                Throw ex

            End Try

        End If

    End Sub

    Private Sub GeneraMantovana_SePrevista()

        'mantovana - BASIC - 
        Dim tipoMantovana As String = _serPrincipale.Mantovana_Tipo
        ' An empty valance type means no valance.
        If Not String.IsNullOrEmpty(tipoMantovana) Then
            'controllo che abbia un senso specificarla
            'individuazione dei punti notevoli dell'anta principale
            Dim gruppoAnte As GruppoAnte = _serPrincipale.getTelaio.getGruppopAntePrincipale
            ' Without a main sash group no valance is drawn, even if one is requested.
            If Not IsNothing(gruppoAnte) Then
                'individuazione dei punti notevoli del gruppo anta
                Dim estremi As Estremi = gruppoAnte.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
                Dim YMax As Decimal = estremi.YMax
                Dim XMin As Decimal = estremi.XMin
                Dim XMax As Decimal = estremi.XMax

                'determinazione della larghezza media dell'anta
                Dim LarghezzaMedia As Integer = CInt((XMax - XMin) / gruppoAnte.numeroAnte)

                ' "DX" extends right by one average sash plus 30 and left by 30. "SX" is the
                ' mirror image. Any other value extends both sides. For example, 0..1500 with "DX"
                ' gives -30..2280.
                If tipoMantovana = "DX" Then
                    XMin = XMin - 30
                    XMax = XMax + LarghezzaMedia + 30
                ElseIf tipoMantovana = "SX" Then
                    XMin = XMin - LarghezzaMedia - 30
                    XMax = XMax + 30
                Else
                    XMin = XMin - LarghezzaMedia - 30
                    XMax = XMax + LarghezzaMedia + 30
                End If

                ' The strip starts 30 below the top of the sash group and is sezione high,
                ' defaulting to 70. For example, YMax 2000 gives 1970..2040.
                Dim YMin As Decimal = YMax - 30
                Dim sezione As Integer = _serPrincipale.Mantovana_Sezione
                If sezione <= 0 Then sezione = 70


                YMax = YMin + sezione

                Dim ele As New Elemento
                ele.rifSerramentoItem = _serPrincipale
                ele.livelloPerDisegno = 1000
                ele.SetColoreSfondo_FromStr(_serPrincipale.getColore)
                _serPrincipale.listaElementiPerIlDisegno.Add(ele)

                Dim draw As New Elemento.commandDrawPolygon(ele)


                ' The corners go top-left, top-right, bottom-right, bottom-left, so the polygon
                ' closes as a rectangle.
                Dim p As New myPoint(XMin, YMax)
                draw.points.Add(p)
                p = New myPoint(XMax, YMax)
                draw.points.Add(p)

                p = New myPoint(XMax, YMin)
                draw.points.Add(p)

                p = New myPoint(XMin, YMin)
                draw.points.Add(p)

                ele.addDrawCommand(draw)

            End If


        End If

    End Sub

    Private Sub generaElementiPerAnta(anta As Anta)

        If IsNothing(anta.getBordoInterno) Then
            Throw New Exception("Impossibile gestire un'anta per la quale non è stato definito il bordo: caso non ancora gestito!")
        End If


        ' The width correction depends on the sash index, while the height correction is shared by
        ' the whole group. Only the DX and SUP sides are adjusted.
        Dim correttivoAntaL As Decimal = anta.getParentGruppoAnte.getCorrettivoAnta_L(anta.getAntaIndex)
        Dim correttivoAntaH As Decimal = anta.getParentGruppoAnte.getCorrettivoAnta_H()
        If correttivoAntaL <> 0 Or correttivoAntaH <> 0 Then
            'significa che prevista la correzione delle dimensioni dell'anta in questione - per consentire in vetro antiinfortunisti (6,6 mm)

            'ricostruzione del bordo interno dell'anta
            Dim cor As New Cornice(anta)

            'applicazione del correttivo nella cornice in corrispondenza del lato in basso ed a destra
            Dim indLato As Integer

            'LATO DESTRO
            If correttivoAntaL <> 0 Then
                indLato = anta.getBordoInterno.getIndiceDelLato_by_Posizione("DX")
                cor.setSezioneDelLato_InValoreRelativo(indLato, correttivoAntaL)
            End If

            'LATO IN ALTO
            If correttivoAntaH <> 0 Then
                indLato = anta.getBordoInterno.getIndiceDelLato_by_Posizione("SUP")
                cor.setSezioneDelLato_InValoreRelativo(indLato, correttivoAntaH)
            End If

            'aggiornamento del bordo interno dell'anta
            Dim bo As Bordo = cor.getBordoRidimensionato_By_Sezioni(anta.getBordoEsterno)
            anta.setBordoEsternoEdInterno(bo)

        End If

        ' The sash frame follows the sash inner border after any correction has been applied.
        anta.telaio.setBordoEsternoEdInterno(anta.getBordoInterno)

        anta.refresh()

        anta.listaElementiPerIlDisegno.Clear()


        Dim apertura As SerramentoTYPE.TipoApertura = anta.getModoApertura()

        ' A fake sash generates nothing more. Its elements were cleared just above.
        If apertura = SerramentoTYPE.TipoApertura.AperturaAntaFINTA Then
            'Al posto dell'ANTA è stata messa una SUB LUCE FISSA che sarà modificata graficamente in modo tale da coprire la scena
            anta.RifSubLuceDelTelaioInCorrispondenzaDellAnta = Nothing

        ElseIf apertura = SerramentoTYPE.TipoApertura.AperturaLuceFissaTelaio Then

            GeneraSubLuceFissaSuTelaio_InCorrispondenzaDellAnta(anta)
        Else


            'Modifica giu 15,2023 - utilizzato nei casi in cui è stata prevista una apertura che occulti eventuali elementi grafici posti sui bordi del telaio
            anta.RifSubLuceDelTelaioInCorrispondenzaDellAnta = Nothing

            'eliminazione degli elementi di decorazione sul telaio
            'che in questo caso non servono più
            anta.telaio.EliminaEventualiOggetti_LatiDelTelaio()


            'definizione del bordo esterno o interno del telaio
            anta.telaio.RefreshDMProperties()

            If anta.telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioStandard Then
                ' The standard frame structure is rebuilt only for the first sash or for an
                ' unlinked sash. Linked sashes after the first only refresh their children.
                If anta.getAntaIndex = 1 OrElse anta.isLinked = False Then
                    impostaStrutturaPerTelaioStandard(anta.telaio)
                Else
                    'momodifica app giugno 17,2024
                    'anche se il primo caso delle condizioni sopra non siano verificate non è detto che sia annullato il progetto
                    'per consentire l'azzeramento del telaio - è stato creato questo ulteriore passaggio
                    anta.telaio.refreshFigli()

                End If

                'generazione degli elementi grafici della luce
                GeneraElementiDellaLuce(anta.telaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati())
            ElseIf anta.telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.TelaioPersonalizzato Then

                anta.getLuceAnta.setBordoEsternoEdInterno(anta.getBordoInterno)

                'aggiornamento dei figli del TELAIO
                anta.telaio.refreshFigli()

                GeneraElementiDellaLuce(anta.telaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati())
            ElseIf anta.telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                '5 ottobre 2024: non bisogna considerare gli elementi in spessore del telaio che sostanzialmente è uguale alla luce
                'non dando problemi in caso di antine a risvolto
                anta.telaio.listaElementiPerIlDisegno.Clear()
                anta.telaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati.setListaAffiancati(New List(Of Affiancato))
                GeneraElementiDellaLuce(anta.telaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati())
            Else
                Throw New ApplicationException("Errore durante l'impostazione del telaio: tipo telaio non riconosciuto!")
            End If


            'impostazione delle battute della ferramenta...
            If Not IsNothing(anta.getBordoEsterno()) Then
                ' Hardware rebates need the sash outer border. Without it, bordoCanalinaFerramenta
                ' keeps its previous value.
                impostaBattuteFerramenta(anta)
            End If

            'Aggiornamento dei figli del telaio
            anta.telaio.refreshFigli()

            'spostato a fine generazione: lo strato esterno comprende la generazione dei montanti laterali del telaio


            Telaio.NOTE_LuceStratoEsterno()
            ' The outer layer runs after the frame children are refreshed, because it includes the
            ' frame's side posts.
            GeneraStratoEsterno_SePrevisto(anta.telaio)

            'esamina se esiste un eventuale telaietto di cover
            Dim telaiettoCover As Telaio = anta.telaio.getTelaiettoPerCover
            If Not IsNothing(telaiettoCover) Then
                GeneraTelaiettoCover(anta.telaio, telaiettoCover)
            End If

            ' The opening is handled last, once frame, layer and cover exist.
            gesticeAperturaAnta(anta)

        End If

    End Sub


    ''' <summary>
    ''' Impostazione delle battute per l'antA In oggetto per fissare elementi ferramenta (o gocciolatoi o parti in plexyglass a tunnell)
    ''' previsti sul telaio cosi da evitare l'oscuramento degli stessi
    ''' </summary>
    ''' <param name="anta"></param>
    Private Sub impostaBattuteFerramenta(anta As Anta)

        'prevista la generazione di una cornice che rappresenta la battuta in funzione del serramento di gruppo
        'l'obiettivo è quello di restituire un bordo interno piu' piccolo rispetto al bordo interno dell'anta
        If anta.getBordoEsterno.getNumeroDiVertici() = 4 Then

            Dim cor As New Cornice(anta.telaio)
            cor.bordoEsterno = anta.getBordoEsterno
            Dim sezione As Decimal

            ' A single sash, or the first one, uses the lateral value on the left. Otherwise the
            ' left node decides between the battente and ricevente centre values.
            If anta.getAntaIndex = 1 Or anta.getParentGruppoAnte.getNumeroAnte = 1 Then
                'gruppo anta composizione con 1 sola anta e/o anta principale
                sezione = anta.getParentGruppoAnte.getBattutaFerramenta_LAT()
            Else
                If IsNothing(anta.getModoApertura) = False AndAlso anta.getModoApertura.isNodoSX_BattenteAChiusura Then
                    sezione = anta.getParentGruppoAnte.getBattutaFerramenta_CENT_BAT()
                Else
                    sezione = anta.getParentGruppoAnte.getBattutaFerramenta_CENT_RIC()
                End If
            End If


            cor.setSezioneDelLato_PerElementoInterno(0, sezione)

            sezione = anta.getParentGruppoAnte.getBattutaFerramenta_SUP()
            cor.setSezioneDelLato_PerElementoInterno(1, sezione)

            ' A single sash, or the last one, uses the lateral value on the right. Otherwise the
            ' right node decides between the two centre values.
            If anta.getAntaIndex = anta.getParentGruppoAnte.getNumeroAnte Or anta.getParentGruppoAnte.getNumeroAnte = 1 Then
                'gruppo anta composizione con 1 sola anta e/o ultima anta
                sezione = anta.getParentGruppoAnte.getBattutaFerramenta_LAT()
            Else
                If IsNothing(anta.getModoApertura) = False AndAlso anta.getModoApertura.isNodoDX_BattenteAChiusura Then
                    sezione = anta.getParentGruppoAnte.getBattutaFerramenta_CENT_BAT()
                Else
                    sezione = anta.getParentGruppoAnte.getBattutaFerramenta_CENT_RIC()
                End If
            End If


            cor.setSezioneDelLato_PerElementoInterno(2, sezione)

            sezione = anta.getParentGruppoAnte.getBattutaFerramenta_INF()
            cor.setSezioneDelLato_PerElementoInterno(3, sezione)

            cor.generaBordoInterno_da_BordoEserno_e_Sezioni()

            anta.bordoCanalinaFerramenta = cor.bordoInterno


        End If


    End Sub

    Private Sub GeneraElementiDellaLuce(luce As Luce)

        luce.listaElementiPerIlDisegno.Clear()

        'aggiorna le proprità di tutti gli oggetti del serramento
        luce.RefreshDMProperties()


        'aggiorna le proprieta' dimensionali della luce in questione
        luce.aggiornaDatiDimensionali()

        ' Lights with two or fewer vertices and no arc get no elements beyond the clear above.
        If luce.getBordoInterno.getNumeroDiVertici > 2 OrElse luce.getBordoInterno.hasBordoArcuato Then

            Dim estremi As Estremi = luce.getBordoInterno.getEstremi_ConAnalisiDeiBordi

            ' Zero width or zero height means a degenerate light, and nothing is generated for it.
            If isEqual(estremi.XMax.Value, estremi.XMin.Value) Then
                Exit Sub
            End If

            If isEqual(estremi.YMax.Value, estremi.YMin.Value) Then
                Exit Sub
            End If

            Try
                ' Failures are recorded and processing continues, so one bad light does not stop
                ' its siblings or the filling below.
                GestisciElementi_per_Zoccoli_e_Affiancati(luce)
            Catch ex As Exception
                CodiceDaCompletare()
                _listaErrori.Add("Errore nella gestione degli affiancati per la luce:" & luce.ID & vbCrLf &
                    ex.Message)
            End Try


            Try

                Select Case luce.getTipoRiempimento

                    Case Luce.TipoRiempimentoENUM.Vuota

                        GestisciRiempimentoLuce_con_Vuoto(luce)

                    Case Luce.TipoRiempimentoENUM.Pannello

                        'Modifica 12 Ottobre 2024
                        _serPrincipale.getSerramento.getGestore.getDataManager().refreshObjectsProperties(luce.getPannello)

                        setBordo_x_Pannello(luce.getBordoInterno(), luce.getPannello())

                        'Modifica 12 Ottobre 2024
                        _serPrincipale.getSerramento.getGestore.getDataManager().refreshObjectsProperties(luce.getPannello)

                        luce.getPannello.VerificaStatoPostOttimizzazione()

                        GestisciRiempimentoLuce_con_Pannello(luce.getPannello)

                        'generazione dell'inglesina (dal gruppo anta - ante, oppure dal pannello-luce)
                        If Not IsNothing(luce.getPannello.inglesina) Then

                            ' Without a row layout the muntin keeps no drawing elements and no
                            ' bars.
                            If Not String.IsNullOrEmpty(luce.getPannello.INGLESINA_RIPARTIZIONE_RIGHE) Then


                                'anta ingresina (in legno/vetro) - sarebbe opportuno inserire un codice d'articolo - da comporre
                                luce.getPannello.inglesina.setBordoEsternoEdInterno(luce.getBordoInterno.getClone())
                                generaElementiPerInglesina(luce.getPannello.inglesina)
                            Else
                                luce.getPannello.inglesina.listaElementiPerIlDisegno.Clear()
                                luce.getPannello.inglesina.eliminaListelli()
                            End If

                        End If

                        If luce.hasOpzioneDisegnaFermaVetro Then
                            'nota: può essere attributo come opzione dell'anta, del pannello o della luce 
                            generaBordoPerFilettiFermaPannello(luce)
                        End If

                    ' Here only the sash group is placed. Each sash is generated later,
                    ' individually.
                    Case Luce.TipoRiempimentoENUM.Ante

                        'prassi. Un'ANta è un rettangolo, una Anta appartiene ad una luce
                        'riempita da 1 o più ante
                        'una luce riempita da uno o piu' ante è una luce particolare

                        '1) "svuoto" la luce di tutti i proprti elementi, lasciando solo il bordo interno  - 
                        GestisciRiempimentoLuce_con_Vuoto(luce)

                        '2) aggiungo l'insieme delle ante
                        GestisciRiempimentoLuce_con_GruppoAnte(luce)

                        'NOTA:
                        '3) le ante, successivamente, si devono generare singolarmente in procedura generaElementi_x_SerramentoPrincipale

                    Case Luce.TipoRiempimentoENUM.LuceConSubLuci

                End Select

                'elaborazione delle eventuali sotto luci
                If luce.listaSubLuci.Count > 0 Then

                    'verifica l'eventuale presenza di divisori
                    If IsNothing(luce.gruppoAnte) Then
                        GestisciElementiDivisori(luce)
                    End If

                    'scorre l'insieme delle sotto luci per generare tutti gli elementi
                    ElaboraSubLuci(luce)

                End If


            Catch ex As Exception
                CodiceDaCompletare()
                _listaErrori.Add("Errore nella generazione del riempimento per la luce:" & luce.ID & vbCrLf &
                    ex.Message)
            End Try


        End If


    End Sub


    Private Sub ElaboraSubLuci(lucePrincipale As Luce)
        If Not IsNothing(lucePrincipale.listaSubLuci) Then
            For Each luceFiglio As Luce In lucePrincipale.listaSubLuci
                ' This recursion follows the nesting of sub-lights, and each level catches its own
                ' errors.
                GeneraElementiDellaLuce(luceFiglio)
            Next
        End If
    End Sub

    Private Sub GestisciElementiDivisori(luce As Luce)

        If IsNothing(luce) OrElse luce.listaDivisori.Count = 0 Then
            ' Without dividers, a single sub-light takes the whole inner border of the parent.
            If luce.listaSubLuci.Count = 1 Then
                luce.listaSubLuci.Item(0).setBordoEsternoEdInterno(luce.getBordoInterno())
            End If
            Exit Sub
        End If


        ' The type of the first divider decides the layout for all of them.
        Select Case luce.listaDivisori.Item(0).getTipoDivisore()

            Case Divisore.tipoDivisoreENUM.Montante

                GestisciSuddivisioneConMontanti(luce)

            Case Divisore.tipoDivisoreENUM.Traverso

                GestisciSuddivisioneConTraversi(luce)

        End Select

    End Sub

End Class
