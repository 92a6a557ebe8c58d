' Computes the corner points where a frame's outer and inner edges meet at a joint, adds dimension
' lines, a bottom message and machining markers to drawing lists, and resolves the bounds of
' subdivision strips. The joint functions read the outer and inner edge vertices at one index and
' return the outer point, the inner point and two extension points. Each drawing routine creates
' an Elemento, adds it to listaElementiPerIlDisegno and attaches draw commands to it. Subdivision
' commands fill missing bounds from their neighbours' values, so results depend on which
' neighbours are already resolved. GestoreCoordinateSER maps real coordinates to bitmap
' coordinates through an offset, a scale and a Y flip.
Imports System.Xml.Serialization
Imports PelroVan.Serramento
Imports PelroVan.SerItem.AreaRiservataProgettazione
Imports PelroVan.SerItem
Imports PelroVan.Configuratore
Imports PelroVan.ContainerSezione.SezioneCompleta
Imports PelroVan.TrattoDiBordo
Imports PelroVan.Bordo
Imports PelroVan.Elemento
Imports PelroVan.Elemento.CommandDrawTesto
Imports System.Drawing

Partial Public Class GeneratoreElementiSerramento

    Private Enum stepGestioneSuddivisioneOrizzontale
        CercaInterruzioneSX
        CercaInterruzioneDX
        ChiudiPezzo
    End Enum

    Private Enum stepGestioneSuddivisioneVerticale
        CercaPrimoPuntoValidoPostoInAlto
        CercaInterruzioneAlta
        CercaInterruzioneBassa
        CercaPuntoDiChiusuraDellaNuovaSuddivisione
    End Enum

    ''' <summary>
    ''' The two arrays are parallel: the entry at a given index gives the width and the right-side
    ''' overlap of the same sash.
    ''' </summary>
    Private Class ResultRipartizioneAnte
        ''' <summary>
        ''' vettore contenente le larghezze di ogni singola anta, risultante dopo il calcolo di ripartizione
        ''' </summary>
        Friend vettoreLarghezze() As Decimal

        ''' <summary>
        ''' Vettore contenente il valore del sormonto di ogni singola anta verso il lato destro
        ''' </summary>
        Friend vettoreSormontoSulLatoDX() As Decimal

    End Class

    ''' <summary>
    ''' Plain holder for two points, with no behaviour and no checks.
    ''' </summary>
    Public Class CoppiaPunti
        Public p1 As myPoint
        Public p2 As myPoint

    End Class

    ''' <summary>
    ''' Builds the joint where the previous vertex's segment is an arc, and takes the profile
    ''' thickness horizontally to the left of the vertex. That segment is cast to
    ''' TrattoDiBordo_Arco, so any other segment type throws. The inner point lies on the inner
    ''' circle, whose radius is reduced by spessore, at X = vertex.X − spessore. The outgoing
    ''' extension point lies on the outer circle at that same X, and no entering extension point is
    ''' produced.
    ''' </summary>
    Private Function getPuntiIntersezioneArcoRetta_OLD(
                                        ByVal vertice As Bordo.Vertice,
                                        ByVal verticePrecedente As Bordo.Vertice,
                                        ByVal verticeSuccessivo As Bordo.Vertice,
                                        ByVal spessore As Decimal) As PuntiIntersezioneElementi

        Dim ris As New PuntiIntersezioneElementi
        Dim puntoCentro As myPoint = CType(verticePrecedente.TrattoDiBordo, TrattoDiBordo_Arco).puntoCentroReale
        Dim Rint As Decimal
        Dim Rext As Decimal
        ' The outer radius is the distance from the vertex to the arc centre, since the vertex
        ' lies on the outer arc.
        Rext = Math.Sqrt((vertice.punto.X - puntoCentro.X) ^ 2 + (vertice.punto.Y - puntoCentro.Y) ^ 2)
        Rint = Rext - spessore
        ris.puntoEsterno = vertice.punto

        Dim dx As Decimal
        Dim teta As Decimal
        Dim Yree As Decimal
        dx = puntoCentro.X - (vertice.punto.X - spessore)
        ' Acos followed by Sin yields +sqrt(Rint² − dx²), so the point is always on the upper half
        ' of the circle. |dx| must not exceed Rint, or Acos returns NaN and the conversion to
        ' Decimal throws. Example: centre (0,0), vertex (60,80) and spessore 10 give Rext 100,
        ' Rint 90, dx −50 and Yree ≈ 74.8, so the inner point is (50, 74.8).
        teta = Math.Acos(dx / Rint)
        Yree = Rint * Math.Sin(teta)

        ris.puntoInterno.X = vertice.punto.X - spessore
        ris.puntoInterno.Y = puntoCentro.Y + Yree

        '------------------calcolo il punto di intersezione col prolungamento del tratto uscente 
        ris.puntoEsternoProlungamentoElementoUscente.X = ris.puntoInterno.X

        ' Same construction on the outer circle: with the example above, sqrt(100² − 50²) ≈ 86.6
        ' gives the outgoing extension point (50, 86.6).
        teta = Math.Acos(dx / Rext)
        Yree = Rext * Math.Sin(teta)
        ris.puntoEsternoProlungamentoElementoUscente.Y = puntoCentro.Y + Yree

        ris.puntoEsternoProlungamentoElementoEntrante = Nothing

        Return ris
    End Function


    ''' <summary>
    ''' determina il punto di intersezione tra due segmenti, considerando che ciascun segmento può essere arcuato
    ''' </summary>
    Private Function getPuntiIntersezioneRettaArco(ByVal cornice As Cornice, ByVal giunzioneIndex As Integer) As PuntiIntersezioneElementi


        ' Takes the outer and inner vertices at the joint index as they are and sets both
        ' extension points to the inner point, so no extension is computed for this kind of joint.
        Dim ris As New PuntiIntersezioneElementi()

        ris.puntoEsterno = cornice.bordoEsterno.getVertice(giunzioneIndex).punto
        ris.puntoInterno = cornice.bordoInterno.getVertice(giunzioneIndex).punto

        ris.puntoEsternoProlungamentoElementoEntrante = ris.puntoInterno

        ris.puntoEsternoProlungamentoElementoUscente = ris.puntoInterno

        Return ris

    End Function


    Private Function getPuntiIntersezioneArcoRetta(ByVal cornice As Cornice, ByVal giunzioneIndex As Integer) As PuntiIntersezioneElementi

        ' Same result as getPuntiIntersezioneRettaArco: the outer and inner vertices at the index,
        ' with both extension points equal to the inner point.
        Dim ris As New PuntiIntersezioneElementi()

        ris.puntoEsterno = cornice.bordoEsterno.getVertice(giunzioneIndex).punto
        ris.puntoInterno = cornice.bordoInterno.getVertice(giunzioneIndex).punto

        ris.puntoEsternoProlungamentoElementoEntrante = ris.puntoInterno

        ris.puntoEsternoProlungamentoElementoUscente = ris.puntoInterno

        Return ris
    End Function

    ''' <summary>
    ''' Straight-to-straight joint. Besides the outer and inner vertices, each extension point lies
    ''' on one edge's outer line, at the distance where that line crosses the other member's inner
    ''' line; the distance depends on the other member's section width and the angle between the
    ''' edges.
    ''' </summary>
    Private Function getPuntiIntersezioneRettaRetta(ByVal cornice As Cornice, ByVal giunzioneIndex As Integer) As PuntiIntersezioneElementi

        Dim puntoInterno As myPoint

        Dim puntoDiIntersezioneOriginale As myPoint = cornice.bordoEsterno.getVertice(giunzioneIndex).punto
        Dim puntoPrecedente As myPoint = cornice.bordoEsterno.getVerticePrecedente(giunzioneIndex).punto
        Dim puntoSuccessivo As myPoint = cornice.bordoEsterno.getVerticeSuccessivo(giunzioneIndex).punto

        puntoInterno = cornice.bordoInterno.getVertice(giunzioneIndex).punto

        Dim ris As New PuntiIntersezioneElementi()

        ' Direction angles from the joint towards the next vertex, the previous vertex and the
        ' inner vertex, used as radians by Cos and Sin below.
        Dim thetaUscente As Decimal = utility.getAngoloRettaPassantePerDuePunti_CoordReali(puntoDiIntersezioneOriginale, puntoSuccessivo)
        Dim thetaEntrante As Decimal = utility.getAngoloRettaPassantePerDuePunti_CoordReali(puntoDiIntersezioneOriginale, puntoPrecedente)
        Dim thetaInterno As Decimal = utility.getAngoloRettaPassantePerDuePunti_CoordReali(puntoDiIntersezioneOriginale, puntoInterno)

        If thetaUscente >= thetaEntrante Then
            'su questi pezzi non fare nulla, perchè è già tutto OK
        Else
            thetaInterno += Math.PI
            'pezzo con angoli negativi per cui si deve fare il cambio di calcolo

        End If

        Dim distanza As Decimal = Math.Sqrt((puntoDiIntersezioneOriginale.X - puntoInterno.X) ^ 2 + (puntoDiIntersezioneOriginale.Y - puntoInterno.Y) ^ 2)
        Dim dXInterna, dYInterna As Decimal
        ' The result keeps the outer joint point and a new point holding the inner vertex's
        ' coordinates.
        ris.puntoEsterno = puntoDiIntersezioneOriginale
        ris.puntoInterno = New myPoint()
        ris.puntoInterno.X = puntoInterno.X
        ris.puntoInterno.Y = puntoInterno.Y

        '------------------calcolo il punto di intersezione col prolungamento del tratto entrante
        distanza = Math.Abs(cornice.getSezioneDelLato(cornice.getIndicePrecedente(giunzioneIndex)) / Math.Sin(Math.PI - thetaUscente + thetaEntrante))
        ' The distance just computed is the previous side's section divided by |sin(π − θu + θe)|,
        ' which equals |sin| of the angle between the edges. Stepping that far along the outgoing
        ' direction reaches the entering member's inner line. Example: θu = 0, θe = π/2 and
        ' section 60 give |60 / sin(3π/2)| = 60, so from (0,0) the point is (60,0).
        dXInterna = distanza * Math.Cos(thetaUscente)
        dYInterna = distanza * Math.Sin(thetaUscente)


        ris.puntoEsternoProlungamentoElementoEntrante = New myPoint()
        ris.puntoEsternoProlungamentoElementoEntrante.X = puntoDiIntersezioneOriginale.X + dXInterna
        ris.puntoEsternoProlungamentoElementoEntrante.Y = puntoDiIntersezioneOriginale.Y + dYInterna

        '------------------calcolo il punto di intersezione col prolungamento del tratto uscente
        distanza = Math.Abs(cornice.getSezioneDelLato(giunzioneIndex) / Math.Sin(thetaUscente - Math.PI - thetaEntrante))
        ' Mirror case: this side's section over |sin(θu − π − θe)|, which has the same magnitude
        ' as above, stepped along the entering direction. With the same angles and a section of 80
        ' the point is (0,80).
        dXInterna = distanza * Math.Cos(thetaEntrante)
        dYInterna = distanza * Math.Sin(thetaEntrante)


        ris.puntoEsternoProlungamentoElementoUscente = New myPoint()
        ris.puntoEsternoProlungamentoElementoUscente.X = puntoDiIntersezioneOriginale.X + dXInterna
        ris.puntoEsternoProlungamentoElementoUscente.Y = puntoDiIntersezioneOriginale.Y + dYInterna


        Return ris

    End Function


    ''' <summary>
    ''' Draws two dimension lines, the left-hand height (getH_SX) and the width (getL), into a
    ''' single "QU" element. The box being measured and the box the lines are offset from depend on
    ''' tipoMisura; for any other value both stay Nothing and nothing is drawn.
    ''' </summary>
    Private Sub generaQuote(ByVal serPrincipale As StrutturaSerramento)

        Dim estremiLuceEsterna As Estremi = Nothing
        Dim estremiLuceInterna As Estremi = Nothing

        If serPrincipale.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.InternoTelaio Then
            developer.CodiceDaCompletare()
            '------------------mancano i controlli e la verifica che esista il telaio
            estremiLuceEsterna = serPrincipale.getTelaio.getLuce1.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
            estremiLuceInterna = serPrincipale.getTelaio.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
        ElseIf serPrincipale.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.EsternoTelaio Then
            estremiLuceEsterna = serPrincipale.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
            estremiLuceInterna = estremiLuceEsterna
        ElseIf serPrincipale.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.EsternoAnte Then
            estremiLuceEsterna = serPrincipale.getTelaio.getGruppopAntePrincipale.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
            estremiLuceInterna = estremiLuceEsterna
        End If


        If utility.IsNothing(estremiLuceEsterna) = False AndAlso utility.IsNothing(estremiLuceInterna) = False Then
            Dim DxEsterno As Decimal = estremiLuceEsterna.XMax.Value - estremiLuceEsterna.XMin.Value
            Dim DyEsterno As Decimal = estremiLuceEsterna.YMax.Value - estremiLuceEsterna.YMin.Value
            ' Lines are placed a tenth of the larger extent outside the placement box. A 1200 ×
            ' 1500 box gives an offset of 150, so with XMin 0 the height line sits at x = −150 and
            ' the width line at YMin − 150.
            Dim maxEsternoDimension As Decimal = Math.Max(DxEsterno, DyEsterno)

            Dim xPuntoQuoteluceEsterna As Decimal = estremiLuceInterna.XMin.Value - maxEsternoDimension / 10
            Dim YPuntoQuoteLuceEsterna As Decimal = estremiLuceInterna.YMin.Value - maxEsternoDimension / 10


            Dim quotaH_SX As Decimal
            Dim quotaH_SX_STR As String = Nothing
            Dim quotaL As Decimal
            Dim quotaL_STR As String = Nothing

            ' CInt rounds to the nearest integer with ties to even, so 1200.5 becomes 1200, and
            ' both the line length and the default label use that rounded value.
            quotaH_SX = CInt(serPrincipale.getH_SX)
            quotaL = CInt(serPrincipale.getL)


            Dim els As New Elemento()
            els.PenWidth = 2
            els.ElementType = "QU"
            serPrincipale.listaElementiPerIlDisegno.Add(els)

            Dim comandoDisegno As New Elemento.commandDrawQuota(els)
            comandoDisegno.points.Add(New myPoint(xPuntoQuoteluceEsterna, estremiLuceEsterna.YMin.Value))
            ' The line length comes from the structure's height, not from the box, so the line
            ' starts at the box's bottom and spans getH_SX.
            comandoDisegno.points.Add(New myPoint(xPuntoQuoteluceEsterna, estremiLuceEsterna.YMin.Value + quotaH_SX))
            ' When PR_UM is INCH the labels come from the preformatted strings. Otherwise, or when
            ' those strings are empty, the labels fall back below to the rounded numbers converted
            ' to text.
            If _serPrincipale.getDataManager().getSerValoreSTR("PR_UM") = "INCH" Then
                quotaH_SX_STR = serPrincipale.getH_SX_STR
                quotaL_STR = serPrincipale.getL_STR
            End If

            If String.IsNullOrEmpty(quotaH_SX_STR) Then quotaH_SX_STR = quotaH_SX

            comandoDisegno.testo = quotaH_SX_STR

            els.addDrawCommand(comandoDisegno)


            comandoDisegno = New Elemento.commandDrawQuota(els)
            comandoDisegno.points.Add(New myPoint(estremiLuceEsterna.XMin.Value, YPuntoQuoteLuceEsterna))
            comandoDisegno.points.Add(New myPoint(estremiLuceEsterna.XMin.Value + quotaL, YPuntoQuoteLuceEsterna))

            If String.IsNullOrEmpty(quotaL_STR) Then quotaL_STR = quotaL

            comandoDisegno.testo = quotaL_STR

            els.addDrawCommand(comandoDisegno)

        End If
    End Sub

    ''' <summary>
    ''' Adds one dark-blue element at drawing level 999 holding the message as bottom-positioned
    ''' text anchored at (0,0).
    ''' </summary>
    Private Sub generaMessaggioInBasso(ByVal serPrincipale As StrutturaSerramento, ByVal messaggio As String)

        Dim estremiLuceEsterna As Estremi = Nothing
        Dim yPuntoQuote As Integer
        Dim xPuntoQuote As Integer

        ' The extremes are read without checks, so all four values must be set or the .Value reads
        ' throw.
        estremiLuceEsterna = serPrincipale.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato


        Dim DxEsterno As Decimal = estremiLuceEsterna.XMax.Value - estremiLuceEsterna.XMin.Value
        Dim DyEsterno As Decimal = estremiLuceEsterna.YMax.Value - estremiLuceEsterna.YMin.Value
        Dim maxEsternoDimension As Decimal = Math.Max(DxEsterno, DyEsterno)
        yPuntoQuote = estremiLuceEsterna.YMin.Value
        xPuntoQuote = estremiLuceEsterna.XMax.Value

        Dim y As Decimal = -DyEsterno / 50

        Dim els As New Elemento()
        els.livelloPerDisegno = 999
        els.ForeColor = Color.DarkBlue.ToArgb

        serPrincipale.listaElementiPerIlDisegno.Add(els)
        Dim comandoDisegnoTesto As New Elemento.commandDrawTesto(els)
        comandoDisegnoTesto.position = PositionEnum.BOTTOM
        comandoDisegnoTesto.testo = messaggio
        comandoDisegnoTesto.points.Add(New myPoint(0, 0))
        els.addDrawCommand(comandoDisegnoTesto)

    End Sub

    Public Enum OpzioneGiunzioneDaCalcolare
        GiunzioneReale
        GiunzioneVisibile ' la giunzione visibile può coincidere con quella reale o usare quella parzialmente invisibile (in modosmart)
        GiunzioneDiagonale
    End Enum

    Private Enum optCornicePerVisualizzazioneElementi
        visualizzaElementiDellaCorniceReale
        visualizzaElementiDellaCorniceNominale
    End Enum

    Private Enum tipoArcoENUM
        Regolare
        Ribassato
    End Enum

    ''' <summary>
    ''' For every sub-item reached by full exploration, cover included, each machining gets its own
    ''' "LA" element at level 100 with a blue border, added to that sub-item's own drawing list.
    ''' </summary>
    Public Shared Sub generaElementiGrafici_x_Lavorazioni(ByVal ser As StrutturaSerramento)

        For Each itemSer As SerItem In ser.getListaSubItems_IncludendoLaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            For Each lavoro As Lavorazione In itemSer.listaLavorazioni
                Dim els As New Elemento
                els.ElementType = "LA"
                els.livelloPerDisegno = 100
                els.SetColoreBordo_FromStr("RGB: 0, 0, 255")
                itemSer.listaElementiPerIlDisegno.Add(els)
                Dim punto As myPoint = lavoro.puntoVisualizzaLavorazione

                Dim comandoDisegno As Elemento.CommandDraw = New Elemento.commandDrawLine(els)
                ' A cross of two 40-unit lines centred on the display point: (500,300) yields
                ' (480,300)–(520,300) and (500,280)–(500,320).
                comandoDisegno.points.Add(New myPoint(punto.X - 20, punto.Y))
                comandoDisegno.points.Add(New myPoint(punto.X + 20, punto.Y))
                els.addDrawCommand(comandoDisegno)

                comandoDisegno = New Elemento.commandDrawLine(els)
                comandoDisegno.points.Add(New myPoint(punto.X, punto.Y - 20))
                comandoDisegno.points.Add(New myPoint(punto.X, punto.Y + 20))
                els.addDrawCommand(comandoDisegno)

                '--------------------------------------
                ' parte aggiunta per le lavorazioni LAP
                '--------------------------------------
                If utility.IsNothing(lavoro.puntoVisualizzaLavorazioneInizio) = False AndAlso
                    utility.IsNothing(lavoro.puntoVisualizzaLavorazioneFine) = False Then
                    ' When both start and end points exist, the cross is kept, a segment joins
                    ' start and end, and a circle built with size 10 is centred at each end.
                    comandoDisegno = New Elemento.commandDrawLine(els)
                    comandoDisegno.points.Add(New myPoint(lavoro.puntoVisualizzaLavorazioneInizio.X, lavoro.puntoVisualizzaLavorazioneInizio.Y))
                    comandoDisegno.points.Add(New myPoint(lavoro.puntoVisualizzaLavorazioneFine.X, lavoro.puntoVisualizzaLavorazioneFine.Y))
                    els.addDrawCommand(comandoDisegno)
                    ' giro i punti di inizio e fine:
                    Dim cerchio As Elemento.commandDrawArco
                    cerchio = New Elemento.commandDrawArco(els)
                    cerchio.setBordoCerchio_by_Centro(lavoro.puntoVisualizzaLavorazioneInizio.GetClone(), 10D)
                    els.addDrawCommand(cerchio)
                    cerchio = New Elemento.commandDrawArco(els)
                    cerchio.setBordoCerchio_by_Centro(lavoro.puntoVisualizzaLavorazioneFine.GetClone(), 10D)
                    els.addDrawCommand(cerchio)

                Else
                    ' Without a start/end pair, a single circle is centred on the display point
                    ' itself.
                    Dim cerchio As Elemento.commandDrawArco = New Elemento.commandDrawArco(els)
                    cerchio.setBordoCerchio_by_Centro(lavoro.puntoVisualizzaLavorazione.GetClone(), 10D)
                    els.addDrawCommand(cerchio)
                End If

                '--------------------------------------
                ' fine parte aggiuntiva LAP
                '--------------------------------------

            Next

        Next

    End Sub

    ''' <summary>
    ''' One horizontal strip of a subdivision, holding lower and upper coordinates plus their
    ''' distance. Any of these may be missing until RielaboraMisureConRiferimentiOrizzontali derives
    ''' it from the polygon bounds, the neighbouring strips or the other two values.
    ''' </summary>
    Public Class comandoSuddivisioneInOrizzontale

        Public rifItemSerramento As SerItem

        Public distanza_BordoINF_BordoSUP As Decimal?
        Public quotaBordoINF As Decimal?
        Public quotaBordoSUP As Decimal?
        Friend isPrimoElementoINF As Boolean
        Friend isUltimoElementoSUP As Boolean
        Friend pesoPerSuddivisione As Decimal?

        ''' <summary>
        ''' True only when the lower bound, the distance and the upper bound all have values;
        ''' pesoPerSuddivisione is not checked.
        ''' </summary>
        Friend Function isCompletamenteDefinito() As Boolean
            If quotaBordoINF.HasValue = False Then
                Return False

            End If

            If distanza_BordoINF_BordoSUP.HasValue = False Then
                Return False

            End If

            If quotaBordoSUP.HasValue = False Then
                Return False

            End If

            Return True

        End Function

        ''' <summary>
        ''' Fills missing values in a fixed order: lower bound, then upper bound, then the optional
        ''' conflict correction, then the distance. Because the lower bound comes first, the upper
        ''' fallback can use a lower bound found in this call, while the lower fallback only uses an
        ''' upper bound that was already set. Example: a strip that is not first, with lower
        ''' neighbour top 400, distance 300 and no upper neighbour value, gets lower 400 and upper
        ''' 700.
        ''' </summary>
        Friend Sub RielaboraMisureConRiferimentiOrizzontali(csoInferiore As comandoSuddivisioneInOrizzontale, csoSuperiore As comandoSuddivisioneInOrizzontale, bordoPoligono As Bordo, bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean)

            '----------------------------------------------------------------
            'BLOCCO PER CALCOLARE LE QUOTE INF E SUP
            '----------------------------------------------------------------

            If quotaBordoINF.HasValue = False Then
                'caso elemento con quota INFERIORE non definita:
                If isPrimoElementoINF Then
                    ' The first strip takes the polygon's minimum Y, ignoring arcs.
                    quotaBordoINF = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.YMin

                Else

                    'recupero I'informazione se possibile:
                    If (utility.IsNothing(csoInferiore) = False) AndAlso csoInferiore.quotaBordoSUP.HasValue Then
                        ' Otherwise the strip starts where the lower neighbour ends. Only when
                        ' that value is missing is the bound derived from its own upper bound
                        ' minus the distance.
                        quotaBordoINF = csoInferiore.quotaBordoSUP

                    ElseIf (quotaBordoSUP.HasValue) Then
                        If (distanza_BordoINF_BordoSUP.HasValue) Then
                            quotaBordoINF = quotaBordoSUP.Value - distanza_BordoINF_BordoSUP.Value
                        End If
                    End If

                End If

            End If

            '3) quota bordo SUP:
            If quotaBordoSUP.HasValue = False Then
                'caso elemento con quota SUPERIORE non definita:
                If Me.isUltimoElementoSUP Then
                    ' The last strip ends at the polygon's maximum Y. Otherwise the upper
                    ' neighbour's lower bound is used, and failing that, lower bound plus
                    ' distance.
                    quotaBordoSUP = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.YMax

                Else

                    'recupero I'informazione se possibile:
                    If (utility.IsNothing(csoSuperiore) = False) AndAlso csoSuperiore.quotaBordoINF.HasValue Then
                        quotaBordoSUP = csoSuperiore.quotaBordoINF

                    ElseIf (quotaBordoINF.HasValue) Then
                        If (distanza_BordoINF_BordoSUP.HasValue) Then
                            quotaBordoSUP = quotaBordoINF.Value + distanza_BordoINF_BordoSUP.Value
                        End If
                    End If

                End If
            End If


            'inizio intervento 20170418
            '****************************************************
            'verifica che dopo il "clamping" della quota sup non si crei un valore inferiore e quindi lo faccio emergere mettendo la sup come la inf

            If bOpzioneIgnoraConflittiSuddivisioneDivisori Then


                ' If the strip starts below the lower neighbour's top, it is pushed up to that
                ' top, and the upper bound follows when the distance is known: lower 380,
                ' neighbour top 400 and distance 300 become 400 and 700.
                If quotaBordoINF.HasValue AndAlso
                    utility.IsNothing(csoInferiore) = False AndAlso
                   csoInferiore.quotaBordoSUP.HasValue AndAlso
                        quotaBordoINF.Value < csoInferiore.quotaBordoSUP.Value Then
                    'ATTENZIONE FORTE CONFLITTO CON LA MISURA CHE STO IMPOSTANDO:
                    'la tolleranza tra segmenti diversi dovrebbe tendere a ZERO, considerando comunque il possibile gap di materiale sulla testa.
                    '----------------------------------------
                    'METTO I DUE NUMERI AL MINIMO PER GARANTIRE LA QUOTA INF
                    quotaBordoINF = csoInferiore.quotaBordoSUP
                    If distanza_BordoINF_BordoSUP.HasValue Then

                        quotaBordoSUP = quotaBordoINF + distanza_BordoINF_BordoSUP.Value

                    End If

                End If

                ' If the strip ends above the upper neighbour's bottom, the top is clamped to it.
                ' A new lower bound is then tried as top minus distance, rounded by
                ' Convert.ToInt32 with ties to even. It is accepted only when it lies above the
                ' lower neighbour's top, or when no such top exists. Example: top 700, neighbour
                ' bottom 650 and distance 300 give top 650 and candidate 350; with a lower
                ' neighbour top of 400 the lower bound stays 400 and the stored distance stays
                ' 300.
                If quotaBordoSUP.HasValue AndAlso
                        utility.IsNothing(csoSuperiore) = False AndAlso
                        csoSuperiore.quotaBordoINF.HasValue AndAlso
                        quotaBordoSUP.Value > csoSuperiore.quotaBordoINF.Value Then

                    'ATTENZIONE: PROVO UN NUOVO APPROCCIO IN MODO DA RIALLINEARE CON IL CALCOLO DELLA INTERRUZIONE.
                    quotaBordoSUP = csoSuperiore.quotaBordoINF

                    If distanza_BordoINF_BordoSUP.HasValue Then

                        Dim quotaSupPotenziale As Decimal = quotaBordoSUP - distanza_BordoINF_BordoSUP.Value
                        Dim quotaSupPotenzialeAlInteroInf As Integer = Convert.ToInt32(quotaSupPotenziale)

                        If utility.IsNothing(csoInferiore) = False AndAlso
                            csoInferiore.quotaBordoSUP.HasValue Then
                            'confronto
                            If quotaSupPotenzialeAlInteroInf > csoInferiore.quotaBordoSUP.Value Then
                                'lo posso accettare
                                quotaBordoINF = quotaSupPotenzialeAlInteroInf

                            End If
                        Else
                            quotaBordoINF = quotaSupPotenzialeAlInteroInf
                        End If
                    End If
                End If

                '------------------------------------------------
                'caso generico non previsto che causa errore
                '------------------------------------------------
                If quotaBordoINF.HasValue AndAlso
                        quotaBordoSUP.HasValue AndAlso
                        quotaBordoINF.Value > quotaBordoSUP.Value AndAlso
                 distanza_BordoINF_BordoSUP.HasValue = False Then

                    ' Without a distance, an inverted pair is collapsed to zero height by raising
                    ' the top to the lower bound.
                    quotaBordoSUP = quotaBordoINF

                End If

            End If
            'fine intervento 20170418
            '****************************************************



            '4) calcolo e forzatura della distanza:
            If distanza_BordoINF_BordoSUP.HasValue = False Then
                ' Runs only when no distance was given or set above; an existing distance is never
                ' recomputed from the bounds.
                If quotaBordoINF.HasValue AndAlso quotaBordoSUP.HasValue Then
                    distanza_BordoINF_BordoSUP = quotaBordoSUP.Value - quotaBordoINF.Value
                End If
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Same model for a vertical strip, with left and right coordinates on X.
    ''' </summary>
    Public Class comandoSuddivisioneInVerticale

        Public rifItemSerramento As SerItem

        Public distanza_BordoSX_BordoDX As Decimal?
        Public quotaBordoSX As Decimal?
        Public quotaBordoDX As Decimal?
        Friend isPrimoElementoSX As Boolean
        Friend isUltimoElementoDX As Boolean
        Friend pesoPerSuddivisione As Decimal?

        ''' <summary>
        ''' True only when the left bound, the distance and the right bound all have values.
        ''' </summary>
        Friend Function isCompletamenteDefinito() As Boolean
            If quotaBordoSX.HasValue = False Then
                Return False

            End If

            If distanza_BordoSX_BordoDX.HasValue = False Then
                Return False

            End If

            If quotaBordoDX.HasValue = False Then
                Return False

            End If

            Return True

        End Function

        ''' <summary>
        ''' Same order as the horizontal version: left bound, then right bound, then the optional
        ''' corrections, then the distance. First and last strips take the polygon's X extremes; the
        ''' others take the neighbour's adjacent bound, and failing that their own other bound ±
        ''' distance.
        ''' </summary>
        Friend Sub RielaboraMisureConRiferimentiVerticali(csoSx As comandoSuddivisioneInVerticale, csoDX As comandoSuddivisioneInVerticale, bordoPoligono As Bordo, bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean)

            '----------------------------------------------------------------
            'BLOCCO PER CALCOLARE LE QUOTE SX E DX
            'in modo da avere tutti le x valorizzate, partendo da sx
            '----------------------------------------------------------------

            If quotaBordoSX.HasValue = False Then
                'caso elemento con quota SINISTRA non definita:
                If isPrimoElementoSX Then
                    quotaBordoSX = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.XMin

                Else

                    'recupero I'informazione se possibile:
                    If (utility.IsNothing(csoSx) = False) AndAlso csoSx.quotaBordoDX.HasValue Then
                        quotaBordoSX = csoSx.quotaBordoDX

                    ElseIf (quotaBordoDX.HasValue) Then
                        If (distanza_BordoSX_BordoDX.HasValue) Then
                            quotaBordoSX = quotaBordoDX.Value - distanza_BordoSX_BordoDX.Value
                        End If
                    End If

                End If

            End If

            '3) quota bordo DX:
            If quotaBordoDX.HasValue = False Then
                'caso elemento con quota DESTRA non definita:
                If Me.isUltimoElementoDX Then
                    quotaBordoDX = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.XMax

                Else

                    'recupero I'informazione se possibile:
                    If (utility.IsNothing(csoDX) = False) AndAlso csoDX.quotaBordoSX.HasValue Then
                        quotaBordoDX = csoDX.quotaBordoSX

                    ElseIf (quotaBordoSX.HasValue) Then
                        If (distanza_BordoSX_BordoDX.HasValue) Then
                            quotaBordoDX = quotaBordoSX.Value + distanza_BordoSX_BordoDX.Value
                        End If
                    End If

                End If
            End If


            '****************************************************
            'verifica che dopo il "clamping" della quota sup non si crei un valore inferiore e quindi lo faccio emergere mettendo la sup come la inf

            If bOpzioneIgnoraConflittiSuddivisioneDivisori Then


                ' The test runs the other way than in the horizontal version: a left bound beyond
                ' the left neighbour's right bound is pulled back to it, and the right bound
                ' follows when the distance is known. Left 420, neighbour right 400 and distance
                ' 300 give 400 and 700.
                If quotaBordoSX.HasValue AndAlso
                    utility.IsNothing(csoSx) = False AndAlso
                   csoSx.quotaBordoDX.HasValue AndAlso
                        quotaBordoSX.Value > csoSx.quotaBordoDX.Value Then
                    'ATTENZIONE FORTE CONFLITTO CON LA MISURA CHE STO IMPOSTANDO:
                    'la tolleranza tra segmenti diversi dovrebbe tendere a ZERO, considerando comunque il possibile gap di materiale sulla testa.
                    '----------------------------------------
                    'METTO I DUE NUMERI AL MINIMO PER GARANTIRE LA QUOTA SX
                    quotaBordoSX = csoSx.quotaBordoDX
                    If distanza_BordoSX_BordoDX.HasValue Then
                        quotaBordoDX = quotaBordoSX + distanza_BordoSX_BordoDX.Value

                    End If

                End If

                ' An inverted pair becomes zero width with distance 0 when no distance is known;
                ' otherwise the right bound is recomputed as left plus distance.
                If quotaBordoSX.HasValue AndAlso
                    quotaBordoDX.HasValue AndAlso
                        quotaBordoSX > quotaBordoDX Then

                    If distanza_BordoSX_BordoDX.HasValue = False Then
                        quotaBordoDX = quotaBordoSX
                        distanza_BordoSX_BordoDX = 0D
                    Else
                        quotaBordoDX = quotaBordoSX + distanza_BordoSX_BordoDX
                    End If
                End If

                ' Clamping to the right neighbour mirrors the horizontal case. The right bound is
                ' set to the neighbour's left bound, and the candidate left bound is right minus
                ' distance, rounded to Int32. The candidate is accepted only when it is greater
                ' than the left neighbour's right bound, or when that bound is missing.
                If quotaBordoDX.HasValue AndAlso
                        utility.IsNothing(csoDX) = False AndAlso
                        csoDX.quotaBordoSX.HasValue AndAlso
                        quotaBordoDX.Value > csoDX.quotaBordoSX.Value Then

                    'ATTENZIONE: PROVO UN NUOVO APPROCCIO IN MODO DA RIALLINEARE CON IL CALCOLO DELLA INTERRUZIONE.
                    quotaBordoDX = csoDX.quotaBordoSX

                    If distanza_BordoSX_BordoDX.HasValue Then

                        Dim quotaDxPotenziale As Decimal = quotaBordoDX - distanza_BordoSX_BordoDX.Value
                        Dim quotaDxPotenzialeAlInteroSup As Integer = Convert.ToInt32(quotaDxPotenziale)

                        If utility.IsNothing(csoSx) = False AndAlso
                            csoSx.quotaBordoDX.HasValue Then
                            'confronto
                            If quotaDxPotenzialeAlInteroSup > csoSx.quotaBordoDX.Value Then
                                'lo posso accettare
                                quotaBordoSX = quotaDxPotenzialeAlInteroSup

                            End If
                        Else
                            quotaBordoSX = quotaDxPotenzialeAlInteroSup
                        End If
                    End If
                End If

            End If 'If bOpzioneIgnoraConflittiSuddivisioneDivisori Then

            '4) calcolo e forzatura della distanza:
            If distanza_BordoSX_BordoDX.HasValue = False Then
                ' Derived only if still missing, so a zero set above for an inverted pair is kept.
                If quotaBordoSX.HasValue AndAlso quotaBordoDX.HasValue Then
                    distanza_BordoSX_BordoDX = quotaBordoDX.Value - quotaBordoSX.Value
                End If
            End If

        End Sub

    End Class

End Class

''' <summary>
''' Converts real drawing coordinates to bitmap coordinates: add the real offset P0reale, divide by
''' fattoreScala, flip Y, then add the bitmap origin P0bitmap. setRiferimenti sets the scale and
''' bitmap origin and resetPunto0 sets the real offset, so both matter before converting;
''' fattoreScala must not be zero.
''' </summary>
Public Class GestoreCoordinateSER

    Public P0reale As New myPoint()
    Public P0bitmap As Point

    Public fattoreScala As Double
    Public OptDisattivaConversioni As Boolean = False

    Public Width As Integer
    Public High As Integer
    Public MargineSx As Integer
    Public MargineDx As Integer
    Public MargineInf As Integer
    Public MargineSup As Integer


    ''' <summary>
    ''' Copies every field, building new point objects from the coordinates.
    ''' </summary>
    Public Function getClone() As GestoreCoordinateSER
        Dim ris As New GestoreCoordinateSER

        ris.P0reale = New myPoint(P0reale.X, P0reale.Y)
        ris.P0bitmap = New Point(P0bitmap.X, P0bitmap.Y)

        ris.fattoreScala = Me.fattoreScala
        ris.OptDisattivaConversioni = Me.OptDisattivaConversioni

        ris.Width = Me.Width
        ris.High = Me.High
        ris.MargineSx = Me.MargineSx
        ris.MargineDx = Me.MargineDx
        ris.MargineInf = Me.MargineInf
        ris.MargineSup = Me.MargineSup
        Return ris
    End Function

    Friend Sub setRiferimenti(ByVal pFattoreScala As Double, ByVal PuntoZeroBitmap As Point)
        fattoreScala = pFattoreScala
        P0bitmap = New Point(PuntoZeroBitmap.X, PuntoZeroBitmap.Y)
    End Sub

    ''' <summary>
    ''' Compares only the scale and the two origins. Size, margins and OptDisattivaConversioni are
    ''' ignored, so managers that differ only in those count as equivalent.
    ''' </summary>
    Public Function isEquivalente(gc As GestoreCoordinateSER) As Boolean

        If Me.fattoreScala <> gc.fattoreScala Then Return False
        If Me.P0reale.X <> gc.P0reale.X Then Return False
        If Me.P0reale.Y <> gc.P0reale.Y Then Return False
        If Me.P0bitmap.X <> gc.P0bitmap.X Then Return False
        If Me.P0bitmap.Y <> gc.P0bitmap.Y Then Return False

        Return True

    End Function

    Friend Sub resetPunto0(x As Decimal, y As Decimal)
        P0reale.X = x
        P0reale.Y = y
    End Sub

    Friend Function getImageDrawingPoint(realPoint As myPoint) As Point
        Return Me.getImagePoint(realPoint).GetDrawingPoint
    End Function

    Friend Function getImagePointF(realPoint As myPoint) As PointF
        Return Me.getImagePoint(realPoint).GetDrawingPointF
    End Function

    ''' <summary>
    ''' Example: P0reale (0,0), scale 2 and P0bitmap (50,400) map real (100,200) to (100,300). Y is
    ''' negated because bitmap Y grows downward while real Y grows upward.
    ''' </summary>
    Friend Function getImagePoint(realPoint As myPoint) As myPoint

        ' With conversions disabled, the same input point object is returned rather than a new
        ' one.
        If Me.OptDisattivaConversioni Then Return realPoint

        Dim ris As New myPoint

        'X
        ris.X = CType(realPoint.X + Me.P0reale.X, Double) / Me.fattoreScala + Me.P0bitmap.X

        'Y
        ris.Y = CType(-(realPoint.Y + Me.P0reale.Y), Double) / Me.fattoreScala + Me.P0bitmap.Y

        Return ris

    End Function

    ''' <summary>
    ''' Lengths are only scaled, with no offset or flip: 300 at scale 2 gives 150.
    ''' </summary>
    Friend Function getLength(L As Decimal) As Decimal
        If Me.OptDisattivaConversioni Then Return L
        Return CType(L, Double) / Me.fattoreScala

    End Function

End Class
