' Static helpers for a drawing program's geometry, colours and strings, with no shared state:
' every member is Shared and works only on its arguments. The angle code builds up in layers. The
' angle of a line through two points feeds the opening angle between two directions, which feeds
' the three-point angle. Summing those angles gives the point-in-polygon test used for borders.
' Most coincidence and on-segment checks rely on isEqual's fixed 0.01 tolerance. Arc approximation
' and point collection grow arrays one element at a time through addPointToArray, so callers pass
' arrays ByRef and may start from Nothing.
Imports System.Drawing
Imports Newtonsoft.Json


Public Class utility


#Region "COSTANTI"


#End Region ' COSTANTI


    ''' <summary>
    ''' Chooses the sign convention in getAngoloApertura_MisuratoInGRADI: counter-clockwise openings
    ''' come out in [0, 360), clockwise ones in (-360, 0].
    ''' </summary>
    Public Enum DirezioneDiPercorrenzaENUM
        SensoOrario
        SensoAntiorario
    End Enum


#Region "FUNZIONI STATICHE"


    ''' <summary>
    ''' A Nothing value maps to 0, so callers cannot tell a missing value from a real zero.
    ''' </summary>
    Public Shared Function getDecimalFromNullable(val As Decimal?) As Decimal
        If val IsNot Nothing AndAlso val.HasValue Then
            Return val.Value
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Grows the array by exactly one slot per call with ReDim Preserve, which copies the whole
    ''' array each time. Building n points this way costs O(n²) copies. A Nothing array becomes a
    ''' one-element array holding the point.
    ''' </summary>
    Public Shared Sub addPointToArray(ByRef points() As myPoint, point As myPoint)

        If IsNothing(points) Then
            ReDim points(0)

        Else
            ' ReDim takes the upper bound, so passing the current Length adds one slot at the end.
            ReDim Preserve points(points.Length)

        End If

        points(points.Length - 1) = point

    End Sub

    ''' <summary>
    ''' Same growth rule as the myPoint overload, for System.Drawing.PointF values.
    ''' </summary>
    Public Shared Sub addPointToArray(ByRef points() As PointF, point As PointF)

        If IsNothing(points) Then
            ReDim points(0)

        Else
            ReDim Preserve points(points.Length)

        End If

        points(points.Length - 1) = point

    End Sub

    ''' <summary>
    ''' Appends only when the point differs from the current last element, compared by exact X and Y
    ''' equality with no tolerance. Consecutive duplicates are dropped, but a repeat of an earlier,
    ''' non-last point is still added.
    ''' </summary>
    Public Shared Sub addPointToArray_WhenDifferentFormLastPoint(ByRef points() As myPoint, point As myPoint)

        If IsNothing(points) Then
            ReDim points(0)
            points(points.Length - 1) = point

        Else
            Dim lastPoint As myPoint = points(points.Length - 1)
            If lastPoint.X = point.X AndAlso lastPoint.Y = point.Y Then
                Exit Sub

            Else
                ReDim Preserve points(points.Length)
                points(points.Length - 1) = point

            End If

        End If


    End Sub

    ''' <summary>
    ''' Copies the border's vertex points, in index order, into a polygon and runs the winding-angle
    ''' test. A click exactly on the outline is decided by that test, not by isPuntoSulLatoDelBordo.
    ''' </summary>
    Friend Shared Function isPuntoNelBordo(punto As myPoint, bordo As Bordo) As Boolean

        Dim pSchienaNodo As New List(Of myPoint) ' polygon

        For k = 0 To bordo.getNumeroDiVertici - 1
            Dim punto1 As myPoint
            punto1 = bordo.getVertice(k).punto

            pSchienaNodo.Add(punto1)
        Next

        Return isPointInPolygon(pSchienaNodo, punto)

    End Function

    ''' <summary>
    ''' The side latoIndex runs from vertex latoIndex to the vertex returned by
    ''' getVerticeSuccessivo. When the point is not on it, the function ends without a Return, and a
    ''' Boolean function then yields False.
    ''' </summary>
    Friend Shared Function isPuntoSulLatoDelBordo(punto As myPoint, bordo As Bordo, latoIndex As Integer) As Boolean

        Dim verticePartenza As myPoint = bordo.getVertice(latoIndex).punto
        Dim verticeArrivo As myPoint = bordo.getVerticeSuccessivo(latoIndex).punto

        If isPuntoSuSegmento(punto, verticePartenza, verticeArrivo) Then

            Return True

        End If

    End Function

    Public Shared Function getAngoloRettaPassantePerDuePunti_CoordReali(puntoPartenza As myPoint, puntoArrivo As myPoint) As Decimal

        ' Delegates to the four-coordinate overload, which returns radians in [0, 2π). The result
        ' is narrowed to Decimal here.
        Return getAngoloRettaPassantePerDuePunti_CoordReali(puntoPartenza.X, puntoPartenza.Y, puntoArrivo.X, puntoArrivo.Y)

    End Function

    ''' <summary>
    ''' Image variant: dy is negated, so a larger Y reads as downward. Unlike the real-coordinate
    ''' version it does not wrap negatives, so results lie in (-π/2, 3π/2]. Example: (0,0)→(1,1)
    ''' gives dy = -1, asin(-1/√2) = -π/4, returned as is.
    ''' </summary>
    Public Shared Function getAngoloRettaPassantePerDuePunti_CoordImmagine(puntoPartenza_X As Decimal, puntoPartenza_Y As Decimal, puntoArrivo_X As Decimal, puntoArrivo_Y As Decimal) As Double

        Dim differenzaX As Double = puntoArrivo_X - puntoPartenza_X
        Dim differenzaY As Double = -(puntoArrivo_Y - puntoPartenza_Y)

        Dim distanza As Double = Math.Sqrt(differenzaX * differenzaX _
                                         + differenzaY * differenzaY)

        ' Asin alone only covers -π/2..π/2, the right half-plane; the dx < 0 step reflects the
        ' angle into the left half. Coincident points give 0/0, which is NaN in Double.
        Dim angoloRadianti As Double = Math.Asin(differenzaY / distanza)

        If differenzaX < 0 Then
            angoloRadianti = Math.PI - angoloRadianti
        End If

        ' - ritorno il valore
        Return angoloRadianti

    End Function


    ''' <summary>
    ''' Returns the direction angle in radians normalised to [0, 2π). Example: (0,0)→(1,-1) gives
    ''' asin(-1/√2) = -π/4; dx ≥ 0 so it stays, then wraps to 7π/4. (0,0)→(-1,-1) gives -π/4,
    ''' reflected to π+π/4 = 5π/4.
    ''' </summary>
    Public Shared Function getAngoloRettaPassantePerDuePunti_CoordReali(puntoPartenza_X As Decimal, puntoPartenza_Y As Decimal, puntoArrivo_X As Decimal, puntoArrivo_Y As Decimal) As Double

        Dim differenzaX As Double = puntoArrivo_X - puntoPartenza_X
        Dim differenzaY As Double = puntoArrivo_Y - puntoPartenza_Y

        Dim distanza As Double = Math.Sqrt(differenzaX * differenzaX _
                                         + differenzaY * differenzaY)

        Dim angoloRadianti As Double = Math.Asin(differenzaY / distanza)

        If differenzaX < 0 Then
            angoloRadianti = Math.PI - angoloRadianti
        End If

        If angoloRadianti < 0 Then
            angoloRadianti = 2 * Math.PI + angoloRadianti
        End If

        ' - ritorno il valore
        Return angoloRadianti

    End Function

    ''' <summary>
    ''' Inputs are in degrees, as produced by the callers after converting from radians.
    ''' Counter-clockwise wraps through 360 so the result is non-negative. Example: start 350, end
    ''' 10 gives (360+10)-350 = 20. Clockwise gives a non-positive span: start 90, end 30 gives -60;
    ''' start 10, end 350 gives (350-360)-10 = -20.
    ''' </summary>
    Public Shared Function getAngoloApertura_MisuratoInGRADI(angoloInizio As Decimal, angoloFine As Decimal, direzioneDiPercorrenza As utility.DirezioneDiPercorrenzaENUM) As Decimal


        '------- Calcolo angolo di apertura
        Dim angoloApertura As Decimal = 0

        If direzioneDiPercorrenza = utility.DirezioneDiPercorrenzaENUM.SensoAntiorario Then
            '- percorso in senso Antiorario

            If angoloFine >= angoloInizio Then
                angoloApertura = angoloFine - angoloInizio

            Else
                angoloApertura = (360 + angoloFine) - angoloInizio

            End If

        Else
            '- percorso in senso Orario

            If angoloInizio >= angoloFine Then
                angoloApertura = angoloFine - angoloInizio

            Else
                angoloApertura = (angoloFine - 360) - angoloInizio

            End If

        End If


        ' - ritorno il valore
        Return angoloApertura


    End Function


    ''' <summary>
    ''' Adds a single 360, so only inputs in [-360, 0) land in [0, 360); an input of -400 returns
    ''' -40.
    ''' </summary>
    Public Shared Function getAngolo360_ConMisuraPositiva(angolo As Decimal) As Decimal

        Dim retVal As Decimal = angolo

        If angolo < 0 Then
            retVal = angolo + 360

        End If

        Return retVal

    End Function


    ''' <summary>
    ''' Treats two radian directions as parallel when they differ by a multiple of π, within 1e-6.
    ''' Opposite directions count as parallel. Example: 0.3 and 0.3+π give a difference of π, and π
    ''' Mod π is about 0, so the result is True.
    ''' </summary>
    Public Shared Function isAngoliParalleli_Radianti(angolo1 As Decimal, angolo2 As Decimal) As Boolean

        Dim retVal As Boolean


        Dim differenza As Decimal = Math.Abs(angolo1 - angolo2)

        If differenza < 0.000001 Then
            retVal = True

        Else

            differenza = differenza Mod Math.PI

            ' The π - differenza test catches remainders just below π, which floating-point Mod
            ' leaves when the true difference is a whole multiple of π.
            If differenza < 0.000001 OrElse Math.PI - differenza < 0.000001 Then
                retVal = True

            Else
                retVal = False

            End If

        End If

        ' - ritorno il valore
        Return retVal


    End Function

    ''' <summary>
    ''' Winding-angle test: sums the signed angle each edge subtends at the click point, closing
    ''' edge included. Inside gives ±360 (sign depends on vertex order), outside gives about 0.
    ''' Example: the centre of a square sees each of its four edges at 90°, total 360, so True. An
    ''' empty list fails because points(N) is indexed with N = -1.
    ''' </summary>
    Public Shared Function isPointInPolygon(points As List(Of myPoint), PuntoClick As myPoint) As Boolean

        Dim i As Integer

        Dim N = points.Count - 1

        Dim AngoloCumulato As Decimal = 0

        ' Starts with the closing edge from the last vertex back to the first, so the caller need
        ' not repeat the first vertex at the end of the list.
        AngoloCumulato = getAngoloConvessoFraTrePunti_CoordinateImmagine_GRADI(points(N), PuntoClick, points(0),
                                                                                   utility.DirezioneDiPercorrenzaENUM.SensoAntiorario)

        For i = 0 To N - 1

            Dim Angolo As Decimal = getAngoloConvessoFraTrePunti_CoordinateImmagine_GRADI(points(i), PuntoClick, points(i + 1),
                                                                                           utility.DirezioneDiPercorrenzaENUM.SensoAntiorario)
            AngoloCumulato += Angolo

        Next


        ' Using Or (not OrElse) evaluates both tests, which is harmless here since neither has
        ' side effects.
        If Math.Abs(AngoloCumulato - 360) < 0.0001 Or Math.Abs(AngoloCumulato + 360) < 0.0001 Then
            Return True

        Else
            Return False

        End If

    End Function


    ''' <summary>
    ''' Accepts a click near the middle of the polygon's bounding box, not of the polygon itself.
    ''' Boxes more than 1.5 times longer on one axis test only that axis.
    ''' </summary>
    Public Shared Function isPointInZonaCentrale(points As List(Of myPoint), PuntoClick As myPoint) As Boolean

        ' - definico il box della figura
        Dim xMin As Integer?
        ' Nullable so the first point seeds each extreme. Point coordinates are narrowed to
        ' Integer when stored.
        Dim xMax As Integer?
        Dim yMin As Integer?
        Dim yMax As Integer?

        For i As Integer = 0 To points.Count - 1
            If xMin Is Nothing OrElse xMin > points(i).X Then
                xMin = points(i).X
            End If
            If xMax Is Nothing OrElse xMax < points(i).X Then
                xMax = points(i).X
            End If
            If yMin Is Nothing OrElse yMin > points(i).Y Then
                yMin = points(i).Y
            End If
            If yMax Is Nothing OrElse yMax < points(i).Y Then
                yMax = points(i).Y
            End If
        Next i


        ' - calcolo il baricentro
        Dim baricentro As New Point
        ' Point holds Integers, so the half-sum is rounded to a whole coordinate.
        baricentro.X = (xMin + xMax) / 2
        baricentro.Y = (yMin + yMax) / 2

        ' - calcolo le dimensioni del box
        Dim dimX As Integer = xMax - xMin
        ' Example: box 0..300 × 0..100 gives dimX 300 > 150, so only |x - 150| < 50 is checked and
        ' x in (100, 200) is accepted at any Y. Box 0..120 × 0..100 is regular, so it needs |x -
        ' 60| ≤ 20 and |y - 50| ≤ 100/6.
        Dim dimY As Integer = yMax - yMin

        ' - effettuo il confronto

        If dimX > dimY * 1.5 Then
            ' - il box è molto irregolare 
            '   (ad esempio un sottile e lungo rettangolo)
            ' - verifico se il punto cliccato si trova nella zona centrale del lato sottile e lungo del box
            If Math.Abs(PuntoClick.X - baricentro.X) < dimX / 6 Then
                Return True

            Else
                Return False

            End If

        ElseIf dimY > dimX * 1.5 Then
            ' - il box è molto irregolare 
            '   (ad esempio un sottile e lungo rettangolo)
            ' - verifico se il punto cliccato si trova nella zona centrale del lato sottile e lungo del box
            If Math.Abs(PuntoClick.Y - baricentro.Y) < dimY / 6 Then
                Return True

            Else
                Return False

            End If

        Else
            ' - il box è regolare
            ' - verifico se il punto cliccato si trova nella zona vicina al suo baricentro
            If Math.Abs(PuntoClick.X - baricentro.X) > dimX / 6 Then
                ' In this branch the bounds are inclusive (only a strictly larger distance
                ' rejects), while the elongated branches require a strictly smaller distance.
                Return False
            End If

            If Math.Abs(PuntoClick.Y - baricentro.Y) > dimY / 6 Then
                Return False
            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' Real-coordinate counterpart of the image version, returning the opening angle in degrees
    ''' from the vertex→start ray to the vertex→end ray in the given direction. A start point equal
    ''' to the end point returns 0 before any angle is computed.
    ''' </summary>
    Public Shared Function getAngoloDaTrePunti_CoordinateReali_GRADI(PuntoInizioAngolo As myPoint,
                                                                     PuntoVerticeAngolo As myPoint,
                                                                     PuntoFineAngolo As myPoint,
                                                                     sensoDiPercorrenza As DirezioneDiPercorrenzaENUM) As Decimal

        ' - gestisco i casi particolari (punti coincidenti)
        If PuntoInizioAngolo.X = PuntoFineAngolo.X And PuntoInizioAngolo.Y = PuntoFineAngolo.Y Then
            Return 0

        End If

        ' - calcolo gli angoli
        Dim angoloInizio As Decimal
        Dim angoloFine As Decimal

        ' Is compares references, so only the very same myPoint instance takes this branch, not an
        ' equal copy. In that case neither angle is computed and both stay at their default 0.
        If PuntoVerticeAngolo Is PuntoInizioAngolo Then
            angoloInizio = 0

        ElseIf PuntoVerticeAngolo Is PuntoFineAngolo Then
            angoloFine = 0

        Else
            angoloInizio = getAngoloRettaPassantePerDuePunti_CoordReali(PuntoVerticeAngolo.X, PuntoVerticeAngolo.Y, PuntoInizioAngolo.X, PuntoInizioAngolo.Y) * 180 / System.Math.PI
            angoloFine = getAngoloRettaPassantePerDuePunti_CoordReali(PuntoVerticeAngolo.X, PuntoVerticeAngolo.Y, PuntoFineAngolo.X, PuntoFineAngolo.Y) * 180 / System.Math.PI

        End If


        ' - - ritorno il valore 
        Return getAngoloApertura_MisuratoInGRADI(angoloInizio, angoloFine, sensoDiPercorrenza)


    End Function

    ''' <summary>
    ''' Folds the opening angle from getAngoloFraTrePunti into (-180, 180], giving the signed turn
    ''' that isPointInPolygon sums. Example: a counter-clockwise opening of 270 becomes -90.
    ''' </summary>
    Public Shared Function getAngoloConvessoFraTrePunti_CoordinateImmagine_GRADI(PuntoInizioAngolo As myPoint,
                                                                                 PuntoVerticeAngolo As myPoint,
                                                                                 PuntoFineAngolo As myPoint,
                                                                                 sensoDiPercorrenza As DirezioneDiPercorrenzaENUM) As Decimal


        Dim retVal As Decimal


        retVal = getAngoloFraTrePunti_CoordinateImmagine_GRADI(PuntoInizioAngolo,
                                                               PuntoVerticeAngolo,
                                                               PuntoFineAngolo,
                                                               sensoDiPercorrenza)

        If retVal > 180 Then
            retVal -= 360

        End If

        ' - ritorno il valore 
        Return retVal


    End Function

    ''' <summary>
    ''' Same flow as the real-coordinate version, but measures directions with the Y-flipped image
    ''' angle, so the opening follows screen orientation.
    ''' </summary>
    Public Shared Function getAngoloFraTrePunti_CoordinateImmagine_GRADI(PuntoInizioAngolo As myPoint,
                                                                         PuntoVerticeAngolo As myPoint,
                                                                         PuntoFineAngolo As myPoint,
                                                                         sensoDiPercorrenza As DirezioneDiPercorrenzaENUM) As Decimal

        ' - gestisco i casi particolari (punti coincidenti)
        If PuntoInizioAngolo.X = PuntoFineAngolo.X And PuntoInizioAngolo.Y = PuntoFineAngolo.Y Then
            Return 0

        End If

        ' - calcolo gli angoli
        Dim angoloInizio As Decimal
        Dim angoloFine As Decimal

        ' Compared by coordinates, so a clicked point on a vertex leaves both angles 0.
        If PuntoVerticeAngolo = PuntoInizioAngolo Then
            angoloInizio = 0

        ElseIf PuntoVerticeAngolo = PuntoFineAngolo Then
            angoloFine = 0

        Else
            angoloInizio = getAngoloRettaPassantePerDuePunti_CoordImmagine(PuntoVerticeAngolo.X, PuntoVerticeAngolo.Y, PuntoInizioAngolo.X, PuntoInizioAngolo.Y) * 180 / System.Math.PI
            angoloFine = getAngoloRettaPassantePerDuePunti_CoordImmagine(PuntoVerticeAngolo.X, PuntoVerticeAngolo.Y, PuntoFineAngolo.X, PuntoFineAngolo.Y) * 180 / System.Math.PI

        End If


        ' - ritorno il valore 
        Return getAngoloApertura_MisuratoInGRADI(angoloInizio, angoloFine, sensoDiPercorrenza)


    End Function


    ''' <summary>
    ''' Computed through Double Sqrt and narrowed back to Decimal. Example: (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Shared Function getDistanza(x1 As Decimal, y1 As Decimal, x2 As Decimal, y2 As Decimal) As Decimal

        Dim difX As Decimal = x2 - x1
        Dim difY As Decimal = y2 - y1

        Return Math.Sqrt(difX * difX + difY * difY)

    End Function

    ''' <summary>
    ''' A zero-length input produces a zero-length result, since Dim with upper bound -1 allocates
    ''' an empty array.
    ''' </summary>
    Public Shared Function getPointsArray_from_MyPoints(myPoints() As myPoint) As Point()

        Dim retVal(myPoints.Length - 1) As Point

        For i As Integer = 0 To myPoints.Length - 1

            retVal(i) = myPoints(i).GetDrawingPoint

        Next i

        Return retVal

    End Function

    Public Shared Function getPointsArray_from_MyPoints(myPoints As List(Of myPoint)) As Point()

        Dim retVal(myPoints.Count - 1) As Point

        For i As Integer = 0 To myPoints.Count - 1

            retVal(i) = myPoints(i).GetDrawingPoint

        Next i

        Return retVal

    End Function

    ''' <summary>
    ''' Each point is first mapped through the coordinate manager's getImagePoint and then
    ''' converted, so the result is in image space, unlike getPointsArray_from_MyPoints.
    ''' </summary>
    Public Shared Function getImagePointsArray_from_MyPoints(myPoints As List(Of myPoint), ByVal gc As GestoreCoordinateSER) As Point()

        Dim retVal(myPoints.Count - 1) As Point

        For i As Integer = 0 To myPoints.Count - 1

            retVal(i) = gc.getImagePoint(myPoints(i)).GetDrawingPoint

        Next i

        Return retVal

    End Function

    ''' <summary>
    ''' Absolute tolerance of 0.01 regardless of magnitude. Example: 1.004 vs 1.0 is True, 1.02 vs
    ''' 1.0 is False. Most coincidence checks in this class depend on it.
    ''' </summary>
    Public Shared Function isEqual(val1 As Decimal, val2 As Decimal) As Boolean

        If Math.Abs(val1 - val2) < 0.01D Then
            Return True

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Equal slopes are rejected before the vertical checks run. Verticality uses a 0.0001
    ''' tolerance: the vertical line fixes X, and the other line supplies Y.
    ''' </summary>
    Public Shared Function getPuntoIntersezioneFraRette(retta1 As Retta, retta2 As Retta) As myPoint

        If retta1.getCoefficienteAngolare = retta2.getCoefficienteAngolare Then
            Throw New Exception("Errore in 'getPuntoIntersezioneFrarette': le rette sono parallele!")
        End If

        Dim retVal As New myPoint

        If retta1.isVerticale(0.0001D) Then
            '- RETTA VERTICALE
            retVal.X = retta1.puntoPassanteDiOrigine.X
            retVal.Y = retta2.getY(retVal.X)

        ElseIf retta2.isVerticale(0.0001D) Then
            '- RETTA VERTICALE
            retVal.X = retta2.puntoPassanteDiOrigine.X
            retVal.Y = retta1.getY(retVal.X)

        Else
            ' le rette non sono verticali
            retVal.X = (retta1.getY(0) - retta2.getY(0)) / (retta2.getCoefficienteAngolare - retta1.getCoefficienteAngolare)
            ' Non-vertical case: both lines are treated as y = m·x + q, with q = getY(0). Example:
            ' y = x and y = -x + 4 give x = (0 - 4)/(-1 - 1) = 2 and y = 2.
            retVal.Y = retta1.getY(retVal.X)

        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Finds the corner of the outline offset from a vertex by intersecting the two adjacent sides
    ''' after each is translated by its own thickness. Coincidence of neighbours is judged with
    ''' isEqual.
    ''' </summary>
    Public Shared Function getVerticeTraslato_by_SezioniDelNodo(puntoVerticeDaTraslare As myPoint, puntoVerticePrecedente As myPoint, puntoVerticeSuccessivo As myPoint, spessoreBordoLatoPrecedente As Decimal, spessoreBordoLatoSuccessivo As Decimal) As myPoint


        ' -- non esistono 3 punti coincidenti


        Dim rettaLatoPrecedente As Retta
        Dim rettaLatoSuccessivo As Retta

        If utility.isEqual(puntoVerticePrecedente.X, puntoVerticeDaTraslare.X) AndAlso utility.isEqual(puntoVerticePrecedente.Y, puntoVerticeDaTraslare.Y) Then

            ' -- I PRIMI DUE PUNTI SONO COINCIDENTI - non esiste il lato precedente

            ' -- non possono essere coincidenti anche gli ultimi due
            If utility.isEqual(puntoVerticeDaTraslare.X, puntoVerticeSuccessivo.X) AndAlso utility.isEqual(puntoVerticeDaTraslare.Y, puntoVerticeSuccessivo.Y) Then
                Throw New Exception("Errore in 'getVerticeTraslato_by_SezioniDelNodo': i tre punti coindcidono")
            End If

            ' -- Lato successivo
            rettaLatoSuccessivo = Retta.getRettaPassantePerDuePunti(puntoVerticeDaTraslare, puntoVerticeSuccessivo)

            ' -- Lato precedente: clono il successivo e ruoto di 90°
            rettaLatoPrecedente = rettaLatoSuccessivo.getClone
            ' With no previous side, a perpendicular to the next side stands in for it, so the two
            ' lines still cross. Otherwise, equal slopes would make getPuntoIntersezioneFraRette
            ' throw.
            rettaLatoPrecedente.angoloAlfa_radianti += Math.PI / 2


        ElseIf utility.isEqual(puntoVerticeDaTraslare.X, puntoVerticeSuccessivo.X) AndAlso utility.isEqual(puntoVerticeDaTraslare.Y, puntoVerticeSuccessivo.Y) Then

            ' -- I DUE PUNTI FINALI SONO COINCIDENTI - non esiste il segmento successivo

            ' -- Lato precedente
            rettaLatoPrecedente = Retta.getRettaPassantePerDuePunti(puntoVerticePrecedente, puntoVerticeDaTraslare)

            ' -- Lato successivo: clono il precedente e ruoto di 90°
            rettaLatoSuccessivo = rettaLatoPrecedente.getClone
            rettaLatoSuccessivo.angoloAlfa_radianti += Math.PI / 2


        Else

            ' -- NESSUNO DEI SEGMENTI MANCA - calcolo entrambe le rette
            rettaLatoPrecedente = Retta.getRettaPassantePerDuePunti(puntoVerticePrecedente, puntoVerticeDaTraslare)
            rettaLatoSuccessivo = Retta.getRettaPassantePerDuePunti(puntoVerticeDaTraslare, puntoVerticeSuccessivo)


        End If


        ' -- traslo le due rette
        Dim rettaTraslataPrecedente As Retta = rettaLatoPrecedente.getClone
        ' The translation is applied to the objects from getClone, so the original side lines stay
        ' available untranslated.
        rettaTraslataPrecedente.eseguiTraslazione(spessoreBordoLatoPrecedente)

        Dim rettaTraslataSuccessiva As Retta = rettaLatoSuccessivo.getClone
        rettaTraslataSuccessiva.eseguiTraslazione(spessoreBordoLatoSuccessivo)

        ' -- Calcolo il punto di intersezione fra le due rette
        Return getPuntoIntersezioneFraRette(rettaTraslataPrecedente, rettaTraslataSuccessiva)


    End Function

    ''' <summary>
    ''' Returns the point of the circle at the given X with Y above the centre (centre Y plus the
    ''' height); the lower intersection is never returned. Example: centre (0,0), radius 5, X 3
    ''' gives width -3 and height √(25 - 9) = 4, so the point is (3, 4).
    ''' </summary>
    Public Shared Function getPuntoSullArco_by_CoordX(puntoCentro As myPoint, raggio As Decimal, coordX As Decimal) As myPoint

        ' - calcolo quanto è larga la sotto-circonferenza la coordX
        Dim larghezzaSottoCirconferenza As Decimal = puntoCentro.X - coordX

        Dim retVal As New myPoint


        ' When X is within 0.01 of the circle's left or right extreme, returns centre Y directly,
        ' avoiding a square root of a value that may be slightly negative.
        If isEqual(System.Math.Abs(larghezzaSottoCirconferenza), raggio) Then

            retVal.X = coordX
            retVal.Y = puntoCentro.Y

            Return retVal

        ElseIf System.Math.Abs(larghezzaSottoCirconferenza) > raggio Then
            Throw New Exception("Errore in 'getPuntoSullArco_by_CoordX': il punto non si trova sull'arco")

        End If

        ' - calcolo l'altezza (usando il teorema di pitagora)
        Dim altezza As Decimal = Math.Sqrt(Math.Pow(raggio, 2) - Math.Pow(larghezzaSottoCirconferenza, 2))

        retVal.X = coordX
        retVal.Y = puntoCentro.Y + altezza

        Return retVal


    End Function

    Public Shared Function getQuotaArrotondataDec(quota As Decimal) As Decimal

        ' Decimal Math.Round defaults to banker's rounding. Example: 2.25 becomes 2.2 and 2.35
        ' becomes 2.4.
        Return Math.Round(quota, 1)

    End Function

    Public Shared Function getQuotaArrotondataStr(quota As Decimal) As String

        ' Always shows one decimal place (3 becomes "3.0"), and uses the current culture's decimal
        ' separator.
        Return Math.Round(quota, 1).ToString("0.0")

    End Function

    ''' <summary>
    ''' Appends to an existing array or starts a new one: puntoInizio, then points stepped by one
    ''' fortieth of the opening angle, then puntoFinale itself. Every generated point uses the
    ''' radius of puntoInizio from the centre, while puntoFinale is appended exactly as given.
    ''' </summary>
    Public Shared Sub approssimaTrattoDiArco_con_ArrayDiPunti(ByRef points() As myPoint,
                                                              puntoCentro As myPoint,
                                                              puntoInizio As myPoint,
                                                              puntoFinale As myPoint,
                                                              ByVal direzioneDiPercorrenza As DirezioneDiPercorrenzaENUM)

        ' - Calcoli preliminari
        '- calcolo angolo di apertura
        Dim angoloInizio As Decimal
        Dim angoloFine As Decimal
        Dim angoloApertura As Decimal

        Try
            angoloInizio = getAngoloRettaPassantePerDuePunti_CoordReali(puntoCentro.X, puntoCentro.Y, puntoInizio.X, puntoInizio.Y) * 180 / System.Math.PI
            angoloFine = getAngoloRettaPassantePerDuePunti_CoordReali(puntoCentro.X, puntoCentro.Y, puntoFinale.X, puntoFinale.Y) * 180 / System.Math.PI

            ' Clockwise gives a negative opening, so the step below is negative too and the angle
            ' decreases.
            angoloApertura = getAngoloApertura_MisuratoInGRADI(angoloInizio, angoloFine, direzioneDiPercorrenza)

        Catch ex As Exception
            Throw ex

        End Try

        ' - calcolo distanza tra centro e punto ruotante
        Dim raggio As Decimal = Math.Sqrt(Math.Pow(puntoCentro.X - puntoInizio.X, 2) + Math.Pow(puntoCentro.Y - puntoInizio.Y, 2))

        ' - inizializzo l'array di punti
        utility.addPointToArray(points, puntoInizio)

        ' - calcolo distanza angolare per ogni punto
        Dim distanzaAngolaturaTraPuntiAdiacenti As Decimal = angoloApertura / 40
        Dim angoloCorrente As Decimal = angoloInizio
        Dim angolaturaProgressivaCumulata As Decimal = 0

        ' A Do…Loop While body always runs once, so a zero opening still adds one generated point
        ' before the end point. Comparing absolute values lets the same test stop both clockwise
        ' and counter-clockwise walks.
        Do
            angoloCorrente += distanzaAngolaturaTraPuntiAdiacenti
            angolaturaProgressivaCumulata += distanzaAngolaturaTraPuntiAdiacenti

            ' - calcolo il punto successivo
            Dim puntoSuccessivo As New myPoint

            puntoSuccessivo.X = puntoCentro.X + Math.Cos(angoloCorrente / 180 * System.Math.PI) * raggio
            puntoSuccessivo.Y = puntoCentro.Y + Math.Sin(angoloCorrente / 180 * System.Math.PI) * raggio

            ' - aggiungo il punto nella collection
            utility.addPointToArray(points, puntoSuccessivo)

        Loop While Math.Abs(angolaturaProgressivaCumulata) < Math.Abs(angoloApertura)

        ' - aggiungo il punto finale nella collection
        utility.addPointToArray(points, puntoFinale)

    End Sub

    ''' <summary>
    ''' Heron's formula from the three side lengths. Example: sides 3, 4, 5 give p = 6 and 6·3·2·1 =
    ''' 36, so the area is 6.
    ''' </summary>
    Public Shared Function getAreaTriangolo(pA As myPoint, pB As myPoint, pC As myPoint) As Decimal
        ' -- vado a cercare l'area con il teorema di erone
        ' http://it.wikipedia.org/wiki/Teorema_di_Erone

        Dim a As Decimal = utility.getDistanza(pA.X, pA.Y, pB.X, pB.Y)
        Dim b As Decimal = utility.getDistanza(pB.X, pB.Y, pC.X, pC.Y)
        Dim c As Decimal = utility.getDistanza(pA.X, pA.Y, pC.X, pC.Y)

        Dim p As Decimal = (a + b + c) / 2

        Dim areaAlCuadrado As Decimal = p * (p - a) * (p - b) * (p - c)
        ' Nearly collinear points can make the product slightly negative through rounding, so it
        ' is clamped to 0 before the square root.
        Dim area As Decimal = Math.Sqrt(Math.Max(areaAlCuadrado, 0))

        Return area

    End Function

    ''' <summary>
    ''' First rejects points outside the segment's X and Y ranges, then checks the point lies on the
    ''' line, all with isEqual's 0.01 tolerance. Example: segment (0,0)-(10,10) and point (5, 5.005)
    ''' pass both range checks, the line gives Y = 5, and the result is True.
    ''' </summary>
    Friend Shared Function isPuntoSuSegmento(puntoDaVerificare As myPoint, puntoInizioSegmento As myPoint, puntoFineSegmento As myPoint) As Boolean

        ' - verifico se il punto si trova nell'intervallo delle X
        Dim minX As Decimal = puntoInizioSegmento.X
        Dim maxX As Decimal = puntoInizioSegmento.X
        If minX > puntoFineSegmento.X Then
            minX = puntoFineSegmento.X
        End If
        If maxX < puntoFineSegmento.X Then
            maxX = puntoFineSegmento.X
        End If

        ' A coordinate within 0.01 of either end of the range skips the strict range test, so
        ' points on or just past an endpoint pass.
        If Not utility.isEqual(puntoDaVerificare.X, minX) AndAlso Not utility.isEqual(puntoDaVerificare.X, maxX) Then
            If puntoDaVerificare.X <= minX OrElse
             puntoDaVerificare.X >= maxX Then
                Return False
            End If
        End If

        ' - verifico se il punto si trova nell'intervallo delle Y
        Dim minY = puntoInizioSegmento.Y
        Dim maxY = puntoInizioSegmento.Y
        If minY > puntoFineSegmento.Y Then
            minY = puntoFineSegmento.Y
        End If
        If maxY < puntoFineSegmento.Y Then
            maxY = puntoFineSegmento.Y
        End If

        If Not utility.isEqual(puntoDaVerificare.Y, minY) AndAlso Not utility.isEqual(puntoDaVerificare.Y, maxY) Then
            If puntoDaVerificare.Y <= minY OrElse
             puntoDaVerificare.Y >= maxY Then
                Return False
            End If
        End If

        ' - verifico se il punto si trova sulla retta
        '   Y = ya + (yb - ya) * (Xp - xa)/(xb - xa)
        If utility.isEqual(puntoInizioSegmento.X, puntoFineSegmento.X) Then
            Return True

        ElseIf utility.isEqual(puntoInizioSegmento.Y, puntoFineSegmento.Y) Then
            Return True

        ElseIf utility.isEqual(puntoInizioSegmento.Y + (puntoFineSegmento.Y - puntoInizioSegmento.Y) * (puntoDaVerificare.X - puntoInizioSegmento.X) / (puntoFineSegmento.X - puntoInizioSegmento.X), puntoDaVerificare.Y) Then
            Return True

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' True only when the segments are collinear and share a stretch of positive length. Touching
    ''' at a single endpoint returns False. Example: (0,0)-(10,0) and (5,0)-(15,0) give True, while
    ''' (0,0)-(10,0) and (10,0)-(20,0) give False.
    ''' </summary>
    Friend Shared Function areSegmentiSovrapposti(SegmentoA_P1 As myPoint, SegmentoA_P2 As myPoint,
                                                  SegmentoB_P1 As myPoint, SegmentoB_P2 As myPoint) As Boolean

        ' - inizializzo le nuove variabili
        Dim SegA_P1 As myPoint = SegmentoA_P1
        Dim SegA_P2 As myPoint = SegmentoA_P2
        Dim SegB_P1 As myPoint = SegmentoB_P1
        Dim SegB_P2 As myPoint = SegmentoB_P2


        ' - casi particolari
        If utility.isEqual(SegA_P1.X, SegA_P2.X) Then

            ' Segment A is vertical, so B must have both endpoints on A's X (within 0.01). Its Y
            ' ranges are then compared after sorting each pair.
            If Not utility.isEqual(SegB_P1.X, SegA_P1.X) OrElse Not utility.isEqual(SegB_P2.X, SegA_P1.X) Then
                Return False

            Else

                ' The swaps only reorder these local variables; the caller's points are untouched.
                If SegA_P1.Y > SegA_P2.Y Then
                    Dim tmp As myPoint = SegA_P1
                    SegA_P1 = SegA_P2
                    SegA_P2 = tmp
                End If

                If SegB_P1.Y > SegB_P2.Y Then
                    Dim tmp As myPoint = SegB_P1
                    SegB_P1 = SegB_P2
                    SegB_P2 = tmp
                End If

                If SegA_P2.Y <= SegB_P1.Y Then
                    Return False

                ElseIf SegA_P1.Y >= SegB_P2.Y Then
                    Return False

                ElseIf utility.isEqual(SegA_P2.Y, SegB_P1.Y) Then
                    Return False

                ElseIf utility.isEqual(SegB_P2.Y, SegA_P1.Y) Then
                    Return False

                Else
                    Return True

                End If

            End If


        Else

            If SegA_P1.X > SegA_P2.X Then
                Dim tmp As myPoint = SegA_P1
                SegA_P1 = SegA_P2
                SegA_P2 = tmp
            End If

            If SegB_P1.X > SegB_P2.X Then
                Dim tmp As myPoint = SegB_P1
                SegB_P1 = SegB_P2
                SegB_P2 = tmp
            End If

            If SegA_P2.X <= SegB_P1.X Then
                Return False

            ElseIf SegA_P1.X >= SegB_P2.X Then
                Return False

            ElseIf utility.isEqual(SegA_P2.X, SegB_P1.X) Then
                Return False

            ElseIf utility.isEqual(SegB_P2.X, SegA_P1.X) Then
                Return False

            ElseIf Not utility.isEqual(SegA_P1.Y + (SegA_P2.Y - SegA_P1.Y) * (SegB_P1.X - SegA_P1.X) / (SegA_P2.X - SegA_P1.X), SegB_P1.Y) Then
                Return False

            ElseIf Not utility.isEqual(SegA_P1.Y + (SegA_P2.Y - SegA_P1.Y) * (SegB_P2.X - SegA_P1.X) / (SegA_P2.X - SegA_P1.X), SegB_P2.Y) Then
                Return False

            Else
                Return True

            End If

        End If


    End Function

    ''' <summary>
    ''' Inside this class, this Shared member is the IsNothing that unqualified calls such as those
    ''' in addPointToArray reach.
    ''' </summary>
    Public Shared Function IsNothing(ByVal obj As Object) As Boolean


        If obj Is Nothing Then
            Return True

        Else
            Return False

        End If

    End Function

    Public Shared Function IsNullOrEmpty(Stringa As String) As Boolean

        If Stringa Is Nothing Then
            Return True

        ElseIf Stringa = "" Then
            Return True

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object. String.Substring throws when chars
    ''' exceeds the length, unlike the forgiving VB runtime Left.
    ''' </summary>
    Public Shared Function Left(ByVal stringa As String, ByVal chars As Integer)

        Return stringa.Substring(0, chars)

    End Function

    Public Shared Function Right(ByVal stringa As String, ByVal chars As Integer)

        ' Takes the last chars characters; throws if chars is negative or longer than the string.
        Return stringa.Substring(stringa.Length - chars)

    End Function

    Public Shared Function Mid(ByVal stringa As String, ByVal start As Integer, len As Integer)

        ' Start is zero-based, as in Substring, not one-based as in the VB runtime Mid.
        Return stringa.Substring(start, len)

    End Function


    ''' <summary>
    ''' Accepts strings passing isColorStringRGB. The text after the first colon is trimmed and
    ''' split on ";" if present, otherwise on ",". Three values use the alpha argument, and four
    ''' values take alpha from the first. Example: "RGB: 10,20,30" gives A 255 and RGB (10,20,30),
    ''' while "#RGB:128;10;20;30" gives A 128. Any other count yields Fuchsia.
    ''' </summary>
    Friend Shared Function getColor_from_ColorStringRGB(colorStringRGB As String, Optional ByVal alpha As Integer = 255) As Color

        If Not isColorStringRGB(colorStringRGB) Then
            ' Nothing for a Color structure yields its default value, with all components 0.
            Return Nothing

        Else
            Dim tmp As String = colorStringRGB.Substring(colorStringRGB.IndexOf(":") + 1).Trim

            Dim values As String()
            If tmp.Contains(";") Then
                values = tmp.Split(";", StringSplitOptions.None)

            Else
                values = tmp.Split(",", StringSplitOptions.None)

            End If

            Dim retVal As Color
            If values.Length = 3 Then
                retVal = Color.FromArgb(alpha, CInt(values(0)), CInt(values(1)), CInt(values(2)))

            ElseIf values.Length = 4 Then
                retVal = Color.FromArgb(CInt(values(0)), CInt(values(1)), CInt(values(2)), CInt(values(3)))

            Else
                retVal = Color.Fuchsia

            End If

            Return retVal


        End If

    End Function

    ''' <summary>
    ''' Colours whose largest component is below 230 are brightened by PercVariazione percent,
    ''' clamped at 255. Lighter ones are darkened by 0.7 × PercVariazione percent. Example:
    ''' (100,150,200) at 20 becomes (120,180,240); (240,240,240) at 20 uses factor 0.86, giving
    ''' about 206. Alpha is kept.
    ''' </summary>
    Friend Shared Function GetColoreConPiccolaVariazione(Colore As Color, PercVariazione As Integer) As Color

        If PercVariazione = 0 Then Return Colore
        If PercVariazione > 50 Then Throw New Exception("Errore in 'getColoreConPiccolaVariazione'")

        '- identifico se il Colore originale è tendente ad un estremo
        '  (bianco/nero) o ad una posizione intermedia
        Dim MaxComp As Integer = Math.Max(Math.Max(Colore.R, Colore.G), Colore.B)
        Dim R As Integer
        Dim G As Integer
        Dim B As Integer

        If MaxComp < 230 Then

            '- Colore scuro
            Dim DecimalCalcolo As Decimal = (100 + PercVariazione) / 100
            Dim R2 As Decimal = Colore.R * DecimalCalcolo
            Dim G2 As Decimal = Colore.G * DecimalCalcolo
            Dim B2 As Decimal = Colore.B * DecimalCalcolo

            ' Decimal to Integer conversion rounds to the nearest integer, with banker's rounding
            ' at .5.
            R = R2
            G = G2
            B = B2
            If R > 255 Then R = 255
            If G > 255 Then G = 255
            If B > 255 Then B = 255

        Else

            '- Colore chiaro
            Dim DecimalCalcolo As Decimal = (100 - (PercVariazione * 0.7)) / 100
            Dim R2 As Decimal = Colore.R * DecimalCalcolo
            Dim G2 As Decimal = Colore.G * DecimalCalcolo
            Dim B2 As Decimal = Colore.B * DecimalCalcolo

            R = R2
            G = G2
            B = B2
            If R < 0 Then R = 0
            If G < 0 Then G = 0
            If B < 0 Then B = 0

        End If

        Return Color.FromArgb(Colore.A, R, G, B)


    End Function

    Friend Shared Function isColorStringRGB(colorStringRGB As String) As Boolean

        Dim retVal As Boolean

        If String.IsNullOrEmpty(colorStringRGB) Then
            ' Nothing converted to Boolean is False, so null or empty strings are not colour
            ' strings.
            Return Nothing

        Else
            ' The prefix test is case-sensitive, so "rgb:" is rejected.
            retVal = colorStringRGB.StartsWith("RGB:") OrElse colorStringRGB.StartsWith("#RGB:")

            Return retVal

        End If

    End Function

    ''' <summary>
    ''' Decimal.TryParse uses the current culture's number format and returns False for Nothing or
    ''' empty input.
    ''' </summary>
    Public Shared Function IsNumeric(ByVal val As String) As Boolean

        Dim number As Decimal
        Return Decimal.TryParse(val, number)

    End Function

#End Region ' funzioni statiche

End Class
