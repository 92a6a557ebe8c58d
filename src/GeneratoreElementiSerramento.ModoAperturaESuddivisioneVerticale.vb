' Draws the symbol for an Anta's TipoApertura, computes a reference point for its handle, and
' resolves where vertical dividers sit across a polygon before it is split. The opening drawing
' reads the Anta's visual border and finds four corner points and four edge midpoints. It then
' adds red line and text commands to one drawing element, which is attached to the Anta only for
' the TipoApertura values handled here. Divider resolution can clamp commands to the border, then
' repeats a left-to-right pass that completes commands from their neighbours and shares leftover
' width by weight, and finally checks that the commands do not overlap. A matching
' weighted-sharing routine works on horizontal commands.
Imports System.Drawing
Imports PelroVan.SerramentoTYPE
Partial Public Class GeneratoreElementiSerramento
    ''' <summary>
    ''' Returns a handle reference point measured on the Anta's inner border, for the side given by
    ''' getLatoManiglia; a side not listed in the Select returns a fresh myPoint. For left and right
    ''' sides, X sits half a frame section inside the border and Y comes from the group's hManiglia
    ''' or a height rule. For top and bottom sides, X is the middle of the span between vertices 1
    ''' and 2.
    ''' </summary>
    Private Function calcolaPuntoRiferimentoPerManiglia(ByVal anta As Anta) As myPoint
        Dim result As New myPoint
        Dim quotaHManiglia As Integer?
        Dim quotaTemp As Decimal
        ' Horizontal span between inner vertices 1 and 2, used only by the top and bottom cases to
        ' centre X.
        Dim larghezzaDellaZonaDaVertificare As Decimal = Math.Abs(anta.getBordoInterno.getVertice(1).punto.X - anta.getBordoInterno.getVertice(2).punto.X)

        Select Case anta.getLatoManiglia
            Case LatoManiglia.ManigliaSinistra
                ' Half the frame section in from vertex 0's X; e.g. a vertex X of 100 and a
                ' section of 70 give X 135.
                result.X = anta.getBordoInterno.getVertice(0).punto.X + (anta.telaio.getSezione / 2)
                quotaHManiglia = anta.getParentGruppoAnte.hManiglia
                ' hManiglia is nullable; when it is Nothing the comparison yields Nothing, which
                ' If treats as False, so Nothing, zero and negative values all fall through to the
                ' computed height.
                If quotaHManiglia > 0 Then
                    ' A positive hManiglia is used as the Y coordinate directly, not added to the
                    ' border's Y.
                    result.Y = quotaHManiglia
                Else
                    ' Height from the Anta's lowest inner Y up to the group's top-left extreme,
                    ' with arched edges ignored.
                    quotaTemp = anta.getParentGruppoAnte.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX - anta.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                    ' Below 1800 the handle goes at half that height, e.g. 1400 gives vertex 0's Y
                    ' plus 700; from 1800 upward it is fixed at 1000 above vertex 0.
                    If quotaTemp < 1800 Then
                        result.Y = anta.getBordoInterno.getVertice(0).punto.Y + (quotaTemp / 2)
                    Else
                        result.Y = anta.getBordoInterno.getVertice(0).punto.Y + 1000
                    End If
                End If

            Case LatoManiglia.ManigliaDestra
                ' Mirrors the left case from vertex 3, moving X inward by half the section; the Y
                ' rule is the same and is still measured from vertex 0.
                result.X = anta.getBordoInterno.getVertice(3).punto.X - (anta.telaio.getSezione / 2)
                quotaHManiglia = anta.getParentGruppoAnte.hManiglia
                If quotaHManiglia > 0 Then
                    result.Y = quotaHManiglia
                Else
                    quotaTemp = anta.getParentGruppoAnte.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax_a_SX - anta.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                    If quotaTemp < 1800 Then
                        result.Y = anta.getBordoInterno.getVertice(0).punto.Y + (quotaTemp / 2)
                    Else
                        result.Y = anta.getBordoInterno.getVertice(0).punto.Y + 1000
                    End If
                End If

            Case LatoManiglia.ManigliaSopra
                ' Y is the middle between vertices 1 and 2, moved down by half the frame section.
                result.Y = anta.getBordoInterno.getVertice(1).punto.Y - (anta.telaio.getSezione / 2) + ((anta.getBordoInterno.getVertice(2).punto.Y - anta.getBordoInterno.getVertice(1).punto.Y) / 2)
                result.X = anta.getBordoInterno.getVertice(1).punto.X + (larghezzaDellaZonaDaVertificare / 2)

            Case LatoManiglia.ManigliaSotto
                ' Bottom case: Y is half a frame section above vertex 0, and X is centred on the
                ' same span as the top case.
                result.Y = anta.getBordoInterno.getVertice(0).punto.Y + (anta.telaio.getSezione / 2)
                result.X = anta.getBordoInterno.getVertice(1).punto.X + (larghezzaDellaZonaDaVertificare / 2)

        End Select

        Return result
    End Function
    ''' <summary>
    ''' Builds one drawing element holding the opening symbol and appends it to
    ''' anta.listaElementiPerIlDisegno, unless modApertura is not one of the handled types, in which
    ''' case nothing is added. When dictOpzioniSpec yields an option code, that code is drawn as
    ''' text inside the symbol.
    ''' </summary>
    Private Sub generaModoAperturaPerAnta(ByVal anta As Anta, ByVal modApertura As TipoApertura, dictOpzioniSpec As Dictionary(Of String, String))
        Dim bordoVisuale As Bordo

        ' The inner border of the frame's first light is preferred as the drawing area; the Anta's
        ' outer border is the fallback when there is no frame, no light or no such border.
        If Not utility.IsNothing(anta.getTelaio) AndAlso Not utility.IsNothing(anta.getTelaio.getLuce1) Then
            bordoVisuale = anta.getTelaio.getLuce1.getBordoInterno
        End If
        If utility.IsNothing(bordoVisuale) Then
            bordoVisuale = anta.getBordoEsterno()
        End If

        Dim optionCode_Apertura As String = Nothing

        If Not utility.IsNothing(dictOpzioniSpec) Then
            optionCode_Apertura = Anta.getOpzioneApertura_ID(dictOpzioniSpec)
        End If

        Dim apertura As TipoApertura = modApertura

        Dim pRB, pRT, pLB, pLT As myPoint

        pRB = New myPoint
        pRT = New myPoint
        pLB = New myPoint
        pLT = New myPoint

        ' Sentinels for the extreme searches; they assume every coordinate lies within plus or
        ' minus 99999.
        Dim minXBordo As Decimal = 99999
        Dim maxXBordo As Decimal = -99999
        Dim minYDX As Decimal = 99999
        Dim minYSX As Decimal = 99999
        Dim maxYDX As Decimal = -99999
        Dim maxYSX As Decimal = -99999


        ' Single element that owns every command drawn below, drawn in red at level 999.
        Dim ldKX As Elemento = New Elemento
        ldKX.ObjPart = "SA"
        ldKX.ElementType = "DE"
        ldKX.livelloPerDisegno = 999
        ldKX.ForeColor = Color.Red.ToArgb
        ldKX.BackColor = Nothing


        ' Four line commands are prepared up front; each case fills and registers only the ones it
        ' needs.
        Dim kLineA As Elemento.commandDrawLine = New Elemento.commandDrawLine(ldKX)
        Dim kLineB As Elemento.commandDrawLine = New Elemento.commandDrawLine(ldKX)
        Dim kLineC As Elemento.commandDrawLine = New Elemento.commandDrawLine(ldKX)
        Dim kLineD As Elemento.commandDrawLine = New Elemento.commandDrawLine(ldKX)

        ' First pass finds the leftmost and rightmost X of the border.
        For i As Integer = 0 To bordoVisuale.getNumeroDiVertici - 1
            Dim v As Bordo.Vertice = bordoVisuale.getVertice(i)
            If v.punto.X > maxXBordo Then maxXBordo = v.punto.X
            If v.punto.X < minXBordo Then minXBordo = v.punto.X

        Next

        ' Second pass finds the lowest and highest Y among the vertices on the left edge and on
        ' the right edge, matched with utility.isEqual so near-equal X values count as lying on
        ' the edge.
        For i As Integer = 0 To bordoVisuale.getNumeroDiVertici - 1
            Dim v As Bordo.Vertice = bordoVisuale.getVertice(i)
            If utility.isEqual(v.punto.X, minXBordo) And v.punto.Y > maxYSX Then
                maxYSX = v.punto.Y
            End If
            If utility.isEqual(v.punto.X, minXBordo) And v.punto.Y < minYSX Then
                minYSX = v.punto.Y
            End If

            If utility.isEqual(v.punto.X, maxXBordo) And v.punto.Y > maxYDX Then
                maxYDX = v.punto.Y
            End If
            If utility.isEqual(v.punto.X, maxXBordo) And v.punto.Y < minYDX Then
                minYDX = v.punto.Y
            End If
        Next
        ' Third pass takes the four corners from GetClone of the vertices matching those extremes.
        ' Where several vertices match, the last in border order wins, and a corner with no match
        ' stays a new myPoint.
        For i As Integer = 0 To bordoVisuale.getNumeroDiVertici - 1
            Dim v As Bordo.Vertice = bordoVisuale.getVertice(i)
            If utility.isEqual(v.punto.X, minXBordo) And utility.isEqual(v.punto.Y, minYSX) Then
                pLB = v.punto.GetClone
            End If

            If utility.isEqual(v.punto.X, minXBordo) And utility.isEqual(v.punto.Y, maxYSX) Then
                pLT = v.punto.GetClone
            End If

            If utility.isEqual(v.punto.X, maxXBordo) And utility.isEqual(v.punto.Y, maxYDX) Then
                pRT = v.punto.GetClone
            End If
            If utility.isEqual(v.punto.X, maxXBordo) And utility.isEqual(v.punto.Y, minYDX) Then
                pRB = v.punto.GetClone
            End If
        Next


        ' Edge midpoints: pMsx_B lies on the left edge, pMsx_A on the right edge, pMDx_A on the
        ' top edge and pMDx_B on the bottom edge.
        Dim pMsx_B As New myPoint
        Dim pMsx_A As New myPoint
        Dim pMDx_A As New myPoint
        Dim pMDx_B As New myPoint

        pMsx_B.X = minXBordo
        pMsx_B.Y = (pLB.Y + pLT.Y) / 2
        pMsx_A.X = maxXBordo
        pMsx_A.Y = (pRB.Y + pRT.Y) / 2

        ' latoT works out to half the rise of the top edge, since tan(atan(lato1/lato2)) gives
        ' back lato1/lato2. E.g. pLT.Y 1000 and pRT.Y 1400 give latoT 200, so pMDx_A sits at Y
        ' 1200, the midpoint of a sloped top.
        Dim lato1, lato2, latoT As Decimal
        lato1 = pRT.Y - pLT.Y
        lato2 = pRB.X - pLB.X
        Dim gamma As Decimal = Math.Atan(lato1 / lato2)
        latoT = lato2 * Math.Tan(gamma) / 2

        pMDx_A.X = (minXBordo + maxXBordo) / 2
        pMDx_A.Y = pLT.Y + latoT

        pMDx_B.X = (minXBordo + maxXBordo) / 2
        ' The bottom midpoint's Y averages the lowest Y of the left edge and of the right edge.
        pMDx_B.Y = (minYSX + minYDX) / 2


        ' The option text is added before any opening lines and spans from the left midpoint to
        ' the right midpoint.
        If Not String.IsNullOrEmpty(optionCode_Apertura) Then
            Dim k As Elemento.commandDrawTesto = New Elemento.commandDrawTesto(ldKX)
            k.testo = optionCode_Apertura
            k.position = Elemento.commandDrawTesto.PositionEnum.INSIDE
            k.points.Add(pMsx_B)
            k.points.Add(pMsx_A)
            ldKX.addDrawCommand(k)
        End If


        ' Each case joins corners and midpoints into the symbol. E.g. the right-hand types draw
        ' from pRT to the left midpoint and back to pRB, so the apex sits on the left edge.
        Select Case apertura
            Case TipoApertura.AperturaDX, TipoApertura.AperturaDX_a_Spingere, TipoApertura.AperturaIncernierataDX
                kLineA.points.Add(pRT)
                kLineA.points.Add(pMsx_B)
                kLineB.points.Add(pMsx_B)
                kLineB.points.Add(pRB)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)

            ' Left-hand types mirror this, with the apex at the right-edge midpoint.
            Case TipoApertura.AperturaSX, TipoApertura.AperturaSX_a_Spingere, TipoApertura.AperturaIncernierataSX
                kLineA.points.Add(pLT)
                kLineA.points.Add(pMsx_A)
                kLineB.points.Add(pMsx_A)
                kLineB.points.Add(pLB)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)

            ' These types draw from bottom-left up to the top midpoint and back down to
            ' bottom-right.
            Case TipoApertura.AperturaVAS, TipoApertura.AperturaVAS_DX, TipoApertura.AperturaVAS_SX
                kLineA.points.Add(pLB)
                kLineA.points.Add(pMDx_A)
                kLineB.points.Add(pMDx_A)
                kLineB.points.Add(pRB)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)

            ' Inverted shape: from top-left down to the bottom midpoint and back up to top-right.
            Case TipoApertura.AperturaVASR
                kLineA.points.Add(pLT)
                kLineA.points.Add(pMDx_B)
                kLineB.points.Add(pMDx_B)
                kLineB.points.Add(pRT)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)

            ' Combines the left-hand lines with the VAS lines, so four commands are registered.
            Case TipoApertura.AperturaDKS
                kLineA.points.Add(pLT)
                kLineA.points.Add(pMsx_A)
                kLineB.points.Add(pMsx_A)
                kLineB.points.Add(pLB)
                kLineC.points.Add(pLB)
                kLineC.points.Add(pMDx_A)
                kLineD.points.Add(pMDx_A)
                kLineD.points.Add(pRB)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)
                ldKX.addDrawCommand(kLineC)
                ldKX.addDrawCommand(kLineD)

            ' Combines the right-hand lines with the VAS lines.
            Case TipoApertura.AperturaDKD
                kLineA.points.Add(pRT)
                kLineA.points.Add(pMsx_B)
                kLineB.points.Add(pMsx_B)
                kLineB.points.Add(pRB)
                kLineC.points.Add(pLB)
                kLineC.points.Add(pMDx_A)
                kLineD.points.Add(pMDx_A)
                kLineD.points.Add(pRB)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)
                ldKX.addDrawCommand(kLineC)
                ldKX.addDrawCommand(kLineD)

            ' Sliding types draw one arrow along the horizontal mid line. lg is half the width, or
            ' the full width when half would be under 200, and the leftover is trimmed equally
            ' from both ends. E.g. width 1000 gives lg 500 and an arrow from minX+250 to maxX-250;
            ' width 300 gives lg 300 and a full-width arrow.
            Case TipoApertura.AperturaScorrevoleVersoSX, TipoApertura.AperturaScorrevoleParallelaVersoSX, TipoApertura.AperturaScorrevoleAlzanteVersoSX
                Dim lg As Decimal = (pMsx_A.X - pMsx_B.X) / 2
                If lg < 200 Then
                    lg = (pMsx_A.X - pMsx_B.X)
                End If

                ' offset is zero when lg took the full width, which leaves the midpoints
                ' unchanged.
                Dim offset As Decimal = (pMsx_A.X - pMsx_B.X) - lg
                pMsx_B.X = pMsx_B.X + (offset / 2)
                pMsx_A.X = pMsx_A.X - (offset / 2)

                kLineA.ArrowCap_Width = 60
                kLineA.ArrowCap_Side = "S"
                kLineA.points.Add(pMsx_B)
                kLineA.points.Add(pMsx_A)
                ldKX.addDrawCommand(kLineA)

                ' For codes starting with SA or SP, a third point is appended after the arrow's
                ' right end, 45 lower in Y, and for SP also 45 further right in X.
                If apertura.codice.StartsWith("SA") Then
                    Dim pTempray As New myPoint(pMsx_A.X, pMsx_A.Y - 45)
                    kLineA.points.Add(pTempray)
                ElseIf apertura.codice.StartsWith("SP") Then
                    Dim pTempray As New myPoint(pMsx_A.X + 45, pMsx_A.Y - 45)
                    kLineA.points.Add(pTempray)
                End If

            ' Right-pointing sliding types use the same centring with cap side E. They put the
            ' extra SA or SP point before the two arrow points, offset from the left end, so the
            ' polyline starts there.
            Case TipoApertura.AperturaScorrevoleVersoDX, TipoApertura.AperturaScorrevoleParallelaVersoDX, TipoApertura.AperturaScorrevoleAlzanteVersoDX
                Dim lg As Decimal = (pMsx_A.X - pMsx_B.X) / 2
                If lg < 200 Then
                    lg = (pMsx_A.X - pMsx_B.X)
                End If

                Dim offset As Decimal = (pMsx_A.X - pMsx_B.X) - lg
                pMsx_B.X = pMsx_B.X + (offset / 2)
                pMsx_A.X = pMsx_A.X - (offset / 2)

                kLineA.ArrowCap_Width = 60
                kLineA.ArrowCap_Side = "E"
                ldKX.addDrawCommand(kLineA)

                If apertura.codice.StartsWith("SA") Then
                    Dim pTempray As New myPoint(pMsx_B.X, pMsx_B.Y - 45)
                    kLineA.points.Add(pTempray)
                ElseIf apertura.codice.StartsWith("SP") Then
                    Dim pTempray As New myPoint(pMsx_B.X - 45, pMsx_B.Y - 45)
                    kLineA.points.Add(pTempray)
                End If

                kLineA.points.Add(pMsx_B)
                kLineA.points.Add(pMsx_A)

            ' Same arrow as the left sliding case, except that the SP point is offset by +55 in X
            ' and +75 in Y; the VAS shape is added as well.
            Case TipoApertura.AperturaScorrevoleVersoSX_DK, TipoApertura.AperturaScorrevoleParallelaVersoSX_DK, TipoApertura.AperturaScorrevoleAlzanteVersoSX_DK
                Dim lg As Decimal = (pMsx_A.X - pMsx_B.X) / 2
                If lg < 200 Then
                    lg = (pMsx_A.X - pMsx_B.X)
                End If

                Dim offset As Decimal = (pMsx_A.X - pMsx_B.X) - lg
                pMsx_B.X = pMsx_B.X + (offset / 2)
                pMsx_A.X = pMsx_A.X - (offset / 2)

                kLineA.ArrowCap_Width = 60
                kLineA.ArrowCap_Side = "S"
                kLineA.points.Add(pMsx_B)
                kLineA.points.Add(pMsx_A)
                ldKX.addDrawCommand(kLineA)

                If apertura.codice.StartsWith("SA") Then
                    Dim pTempray As New myPoint(pMsx_A.X, pMsx_A.Y - 45)
                    kLineA.points.Add(pTempray)
                ElseIf apertura.codice.StartsWith("SP") Then
                    Dim pTempray As New myPoint(pMsx_A.X + 55, pMsx_A.Y + 75)
                    kLineA.points.Add(pTempray)
                End If

                ' A fresh command replaces kLineC and draws the VAS shape as one three-point
                ' polyline instead of two separate lines.
                kLineC = New Elemento.commandDrawLine(ldKX)
                kLineC.points.Add(pLB)
                kLineC.points.Add(pMDx_A)
                kLineC.points.Add(pRB)
                ldKX.addDrawCommand(kLineC)

            ' Mirror of the previous case for right-pointing arrows: the command is registered
            ' first, then its extra SA or SP point and the two arrow points are added in the same
            ' order as the other right-pointing case.
            Case TipoApertura.AperturaScorrevoleVersoDX_DK, TipoApertura.AperturaScorrevoleParallelaVersoDX_DK, TipoApertura.AperturaScorrevoleAlzanteVersoDX_DK
                Dim lg As Decimal = (pMsx_A.X - pMsx_B.X) / 2
                If lg < 200 Then
                    lg = (pMsx_A.X - pMsx_B.X)
                End If

                Dim offset As Decimal = (pMsx_A.X - pMsx_B.X) - lg
                pMsx_B.X = pMsx_B.X + (offset / 2)
                pMsx_A.X = pMsx_A.X - (offset / 2)

                ldKX.addDrawCommand(kLineA)

                kLineA.ArrowCap_Width = 60
                kLineA.ArrowCap_Side = "E"
                If apertura.codice.StartsWith("SA") Then
                    Dim pTempray As New myPoint(pMsx_B.X, pMsx_B.Y - 45)
                    kLineA.points.Add(pTempray)
                ElseIf apertura.codice.StartsWith("SP") Then
                    Dim pTempray As New myPoint(pMsx_B.X - 55, pMsx_B.Y + 75)
                    kLineA.points.Add(pTempray)
                End If

                kLineA.points.Add(pMsx_B)
                kLineA.points.Add(pMsx_A)


                kLineC = New Elemento.commandDrawLine(ldKX)
                kLineC.points.Add(pLB)
                kLineC.points.Add(pMDx_A)
                kLineC.points.Add(pRB)
                ldKX.addDrawCommand(kLineC)

            ' Both pivot types draw the same closed diamond through the four edge midpoints: left,
            ' top, right, bottom and back to left.
            Case TipoApertura.AperturaBilicoVerticale
                kLineA.points.Add(pMsx_B)
                kLineA.points.Add(pMDx_A)
                kLineB.points.Add(pMDx_A)
                kLineB.points.Add(pMsx_A)
                kLineC.points.Add(pMsx_A)
                kLineC.points.Add(pMDx_B)
                kLineD.points.Add(pMDx_B)
                kLineD.points.Add(pMsx_B)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)
                ldKX.addDrawCommand(kLineC)
                ldKX.addDrawCommand(kLineD)

            Case TipoApertura.AperturaBilicoOrizzontale
                kLineA.points.Add(pMsx_B)
                kLineA.points.Add(pMDx_A)
                kLineB.points.Add(pMDx_A)
                kLineB.points.Add(pMsx_A)
                kLineC.points.Add(pMsx_A)
                kLineC.points.Add(pMDx_B)
                kLineD.points.Add(pMDx_B)
                kLineD.points.Add(pMsx_B)
                ldKX.addDrawCommand(kLineA)
                ldKX.addDrawCommand(kLineB)
                ldKX.addDrawCommand(kLineC)
                ldKX.addDrawCommand(kLineD)

            ' Unhandled types leave without attaching the element, so any option text added above
            ' is dropped too.
            Case Else
                Exit Sub
        End Select

        ' The element is attached only after a case has filled it.
        ldKX.Descrizione = "APERTURA"
        anta.listaElementiPerIlDisegno.Add(ldKX)
    End Sub

#Region "Suddivisione di un poligono"
    ''' <summary>
    ''' Resolves the quotes of listaSuddivisione in place first, then hands the same list and border
    ''' to the splitting routine. The order matters because the list passed on carries the quotes
    ''' computed by the first call.
    ''' </summary>
    Public Shared Function suddividiPoligonoInVerticale_e_ImpostaBordi(ByVal bordoPoligono As Bordo, listaSuddivisione As List(Of comandoSuddivisioneInVerticale), bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean) As List(Of Bordo)
        suddivisioneVerticale_ElaboraQuote(listaSuddivisione, bordoPoligono, bOpzioneIgnoraConflittiSuddivisioneDivisori)
        Return suddividiPoligonoInVerticale_e_ImpostaBordi_(bordoPoligono, listaSuddivisione)
    End Function
    ''' <summary>
    ''' Fills in the left quote, right quote and width of each vertical command, working left to
    ''' right across the border's X range. It throws when no progress can be made, or when the
    ''' result overlaps and bOpzioneIgnoraConflittiSuddivisioneDivisori is False. With that option
    ''' True, commands are clamped to the border and overlap errors are suppressed.
    ''' </summary>
    Private Shared Sub suddivisioneVerticale_ElaboraQuote(ByRef listaSuddivisione As List(Of comandoSuddivisioneInVerticale), bordoPoligono As Bordo, ByVal bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean)
        Dim daSuddividereInTerminiRipartizione, suddivisioneDefinita As Boolean
        Dim cmdV As comandoSuddivisioneInVerticale
        Dim cmdV_pre, cmdV_post As comandoSuddivisioneInVerticale
        daSuddividereInTerminiRipartizione = False
        suddivisioneDefinita = False
        Dim quote_ricalcolate As Integer = 0

        'Elimina i conflitti tra la quota dei divisori e il bordo
        If bOpzioneIgnoraConflittiSuddivisioneDivisori Then
            ' Border extremes are taken as whole numbers; .Value requires
            ' getEstremi_ConAnalisiDeiBordi to return both X limits.
            Dim quote_bordo_min As Integer = bordoPoligono.getEstremi_ConAnalisiDeiBordi.XMin.Value
            Dim quote_bordo_max As Integer = bordoPoligono.getEstremi_ConAnalisiDeiBordi.XMax.Value

            For Each cmdV In listaSuddivisione
                If cmdV.quotaBordoDX.HasValue Then
                    ' A right quote past the border is pulled back to it and the left quote is
                    ' shifted to keep the width. E.g. max 2000, right 2050 and width 60 give right
                    ' 2000 and left 1940.
                    If cmdV.quotaBordoDX.Value > quote_bordo_max Then
                        cmdV.quotaBordoDX = quote_bordo_max
                        If cmdV.distanza_BordoSX_BordoDX.HasValue Then
                            cmdV.quotaBordoSX = cmdV.quotaBordoDX - cmdV.distanza_BordoSX_BordoDX
                        End If

                    End If
                End If

                ' The same for a left quote before the border, which pushes the right quote along.
                If cmdV.quotaBordoSX.HasValue Then
                    If cmdV.quotaBordoSX.Value < quote_bordo_min Then
                        cmdV.quotaBordoSX = quote_bordo_min
                        If cmdV.distanza_BordoSX_BordoDX.HasValue Then
                            cmdV.quotaBordoDX = cmdV.quotaBordoSX + cmdV.distanza_BordoSX_BordoDX
                        End If
                    End If
                End If
            Next
        End If


' Each pass restarts from the border's left X with an empty list of pending commands.
Ripeti:
        daSuddividereInTerminiRipartizione = False
        suddivisioneDefinita = False

        Dim listaComandiDiSuddivisione_PerRipartizione As New List(Of comandoSuddivisioneInVerticale)
        Dim quotaIniziale_RipartizioneInVerticale As Decimal = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.XMin

        '1) - Ricava le quote definite
        For i As Integer = 0 To listaSuddivisione.Count - 1

            cmdV = listaSuddivisione(i)
            If i = 0 Then
                cmdV_pre = Nothing
            Else
                cmdV_pre = listaSuddivisione(i - 1)
            End If
            If i = listaSuddivisione.Count - 1 Then
                cmdV_post = Nothing
            Else
                cmdV_post = listaSuddivisione(i + 1)
            End If

            ' A defined command closes the run of pending commands before it. Their widths are
            ' shared between the previous right edge and this command's left quote, and its right
            ' quote becomes the start of the next run.
            If cmdV.isCompletamenteDefinito Then 'Il comando senza riferimenti interni è definito
                cmdV.RielaboraMisureConRiferimentiVerticali(cmdV_pre, cmdV_post, bordoPoligono, bOpzioneIgnoraConflittiSuddivisioneDivisori)
                If listaComandiDiSuddivisione_PerRipartizione.Count > 0 Then  'Se è definito e ci sono divisori in attesa di ripartizione li ripartisce
                    eseguiRipartizioneInVerticale_SeFattibile(quotaIniziale_RipartizioneInVerticale, cmdV.quotaBordoSX.Value, listaComandiDiSuddivisione_PerRipartizione)
                    listaComandiDiSuddivisione_PerRipartizione.Clear()
                End If
                quotaIniziale_RipartizioneInVerticale = cmdV.quotaBordoDX.Value
            Else 'Il comando senza riferimenti interni non è ancora definito
                ' An undefined command may become defined from its neighbours. If so, the pass has
                ' made progress and any pending run before it is dropped, leaving those commands
                ' for a later pass; otherwise the command joins the pending run.
                cmdV.RielaboraMisureConRiferimentiVerticali(cmdV_pre, cmdV_post, bordoPoligono, bOpzioneIgnoraConflittiSuddivisioneDivisori)
                If cmdV.isCompletamenteDefinito Then
                    suddivisioneDefinita = True
                    listaComandiDiSuddivisione_PerRipartizione.Clear()
                    quotaIniziale_RipartizioneInVerticale = cmdV.quotaBordoDX.Value
                Else
                    daSuddividereInTerminiRipartizione = True
                    listaComandiDiSuddivisione_PerRipartizione.Add(cmdV)
                End If

            End If
        Next

        ' A trailing run is shared up to the border's right X only when it holds more than one
        ' command.
        If listaComandiDiSuddivisione_PerRipartizione.Count > 1 Then
            eseguiRipartizioneInVerticale_SeFattibile(quotaIniziale_RipartizioneInVerticale, bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.XMax, listaComandiDiSuddivisione_PerRipartizione)
        End If

        ' Repeats while any command stayed undefined. Passes in which nothing became defined are
        ' counted, and once more than Count of them have been counted an exception is thrown; a
        ' pass with progress resets the count.
        If daSuddividereInTerminiRipartizione Then
            If suddivisioneDefinita Then
                quote_ricalcolate = 0
            Else
                If quote_ricalcolate > (listaSuddivisione.Count) Then
                    Throw New Exception("Errore durante l'elaborazione dei montanti: impossibile calcolare le quote di suddivisione!")
                End If
                quote_ricalcolate += 1
            End If
            GoTo Ripeti
        End If


        ' Final check, left to right: each width must be non-negative, no command may start before
        ' the previous one ends, and each right quote must equal left quote plus width within
        ' utility.isEqual. With the ignore option set, violations pass silently. The .Value reads
        ' expect each command to end the loop with all three values set.
        Dim quotaDx_PrecedenteParagone As Decimal = bordoPoligono.getEstremiDeiVertici_IgnoraBordoArcuato.XMin
        For Each cmdV In listaSuddivisione
            If (cmdV.distanza_BordoSX_BordoDX.Value < 0) OrElse (cmdV.quotaBordoSX.Value < quotaDx_PrecedenteParagone) Then
                If Not bOpzioneIgnoraConflittiSuddivisioneDivisori Then Throw New Exception("Errore durante l'elaborazione dei montanti: gli elementi si sovrappongono!")
            End If


            If Not utility.isEqual(cmdV.quotaBordoDX.Value, cmdV.quotaBordoSX.Value + cmdV.distanza_BordoSX_BordoDX.Value) Then
                If Not bOpzioneIgnoraConflittiSuddivisioneDivisori Then Throw New Exception("Errore durante l'elaborazione dei montanti: gli elementi si sovrappongono!")
            End If
            quotaDx_PrecedenteParagone = cmdV.quotaBordoDX.Value
        Next


    End Sub

    ''' <summary>
    ''' Sets the width of each command in the run that has none, sharing the span between the two
    ''' limits, minus the widths already fixed, in proportion to pesoPerSuddivisione. Only
    ''' distanza_BordoSX_BordoDX is written; quotes are not touched here.
    ''' </summary>
    Private Shared Sub eseguiRipartizioneInVerticale_SeFattibile(ripartizione_quotaLimiteSX As Decimal, ripartizione_QuotaLimiteDX As Decimal, listaSuddivisione As List(Of comandoSuddivisioneInVerticale))
        If listaSuddivisione.Count = 0 Then Exit Sub

        Dim cmdVert As comandoSuddivisioneInVerticale
        Dim fattorePesoTotale, totaleMisureInterneAssolute, fattore As Decimal
        Dim cntNonDefinite As Integer = 0

        fattorePesoTotale = 0
        totaleMisureInterneAssolute = 0

        For i As Integer = 0 To listaSuddivisione.Count - 1
            cmdVert = listaSuddivisione(i)
            ' A command with neither a width nor a weight makes the whole run unsharable, so
            ' nothing is changed.
            If cmdVert.distanza_BordoSX_BordoDX.HasValue Then
                totaleMisureInterneAssolute += cmdVert.distanza_BordoSX_BordoDX.Value
            Else
                If cmdVert.pesoPerSuddivisione.HasValue Then
                    fattorePesoTotale += cmdVert.pesoPerSuddivisione.Value
                    cntNonDefinite += 1
                Else
                    Exit Sub
                End If
            End If
        Next

        ' Zero total weight, which includes a run where every width is already fixed, also leaves
        ' everything unchanged and avoids dividing by zero.
        If fattorePesoTotale = 0 Then Exit Sub

        ' fattore is the free width per unit of weight; e.g. span 1000, one fixed width 200 and
        ' weights 1 and 3 give fattore 800 / 4 = 200.
        fattore = ((ripartizione_QuotaLimiteDX - ripartizione_quotaLimiteSX) - totaleMisureInterneAssolute) / fattorePesoTotale

        Dim cmdVAttivo As comandoSuddivisioneInVerticale
        For i As Integer = 0 To listaSuddivisione.Count - 1
            cmdVAttivo = listaSuddivisione(i)
            If cmdVAttivo.distanza_BordoSX_BordoDX.HasValue Then Continue For 'Se è definito passa oltre

            ' The last undefined command takes whatever is left instead of weight times fattore,
            ' so the widths add up exactly to the span. In the example, the first gets 200, the
            ' running total becomes 400, and the last gets 1000 - 400 = 600.
            If cntNonDefinite = 1 Then
                'L'ultimo non definito
                cmdVAttivo.distanza_BordoSX_BordoDX = (ripartizione_QuotaLimiteDX - ripartizione_quotaLimiteSX) - totaleMisureInterneAssolute
            Else

                Dim quotaRipartizione As Decimal = cmdVAttivo.pesoPerSuddivisione * fattore
                totaleMisureInterneAssolute += quotaRipartizione
                cmdVAttivo.distanza_BordoSX_BordoDX = quotaRipartizione
                cntNonDefinite -= 1
            End If

        Next

    End Sub
    ''' <summary>
    ''' Same weighted sharing for horizontal commands, filling distanza_BordoINF_BordoSUP between
    ''' the lower and upper limits. The same early exits apply, and the last undefined command takes
    ''' the remainder.
    ''' </summary>
    Private Shared Sub eseguiRipartizioneInOrizzontale_SeFattibile(ripartizione_quotaLimiteINF As Decimal, ripartizione_quotaLimiteSUP As Decimal, listaSuddivisione As List(Of comandoSuddivisioneInOrizzontale))
        If listaSuddivisione.Count = 0 Then Exit Sub

        Dim cmdOriz As comandoSuddivisioneInOrizzontale
        Dim fattorePesoTotale, totaleMisureInterneAssolute, fattore As Decimal
        Dim cntNonDefinite As Integer = 0

        fattorePesoTotale = 0
        totaleMisureInterneAssolute = 0

        For i As Integer = 0 To listaSuddivisione.Count - 1
            cmdOriz = listaSuddivisione(i)
            If cmdOriz.distanza_BordoINF_BordoSUP.HasValue Then
                totaleMisureInterneAssolute += cmdOriz.distanza_BordoINF_BordoSUP.Value
            Else
                If cmdOriz.pesoPerSuddivisione.HasValue Then
                    fattorePesoTotale += cmdOriz.pesoPerSuddivisione.Value
                    cntNonDefinite += 1
                Else
                    Exit Sub
                End If
            End If
        Next

        If fattorePesoTotale = 0 Then Exit Sub

        ' Free height per unit of weight, computed exactly as in the vertical routine but from the
        ' lower to the upper limit.
        fattore = ((ripartizione_quotaLimiteSUP - ripartizione_quotaLimiteINF) - totaleMisureInterneAssolute) / fattorePesoTotale

        Dim cmdVAttivo As comandoSuddivisioneInOrizzontale
        For i As Integer = 0 To listaSuddivisione.Count - 1
            cmdVAttivo = listaSuddivisione(i)
            If cmdVAttivo.distanza_BordoINF_BordoSUP.HasValue Then Continue For 'Se è definito passa oltre

            If cntNonDefinite = 1 Then
                'L'ultimo non definito
                cmdVAttivo.distanza_BordoINF_BordoSUP = (ripartizione_quotaLimiteSUP - ripartizione_quotaLimiteINF) - totaleMisureInterneAssolute
            Else

                Dim quotaRipartizione As Decimal = cmdVAttivo.pesoPerSuddivisione * fattore
                totaleMisureInterneAssolute += quotaRipartizione
                cmdVAttivo.distanza_BordoINF_BordoSUP = quotaRipartizione
                cntNonDefinite -= 1
            End If

        Next

    End Sub

#End Region

End Class
