' Plane-geometry helpers for points, angles, polygons and straight lines. SOLVODORUtilityGeometria
' is shared-only: getPuntiDelPoligono turns a text polygon into a point list, and PointInPolygon
' sums the signed angle that each edge subtends at the tested point. Those angles come from
' getAngoloDaTrePunti, which combines screen-coordinate ray angles with
' getAngoloApertura360_MisuratoInSensoAntiOrario. IntersezioneSulTrattoDiBordo records the
' straight segment of another Bordo that overlaps one side of a main Bordo. Retta stores a line as
' an origin point plus an angle in radians, and its translation methods move that origin in place.
' TrasformazioneCartesiana translates and then rotates a point.
Imports System.Drawing

Public Class SOLVODORUtilityGeometria
    ''' <summary>
    ''' Chooses the sign of the opening in getAngoloApertura360_MisuratoInSensoAntiOrario:
    ''' SensoAntiorario gives a non-negative value, and SensoOrario gives a non-positive one.
    ''' </summary>
    Public Enum DirezioneDiPercorrenzaENUM
        SensoOrario
        SensoAntiorario
    End Enum

    ''' <summary>
    ''' Grows the array by one element on every call, copying it through ReDim Preserve, and writes
    ''' the point into the new last slot. The array is passed ByRef so the caller receives the
    ''' resized array. An array for which utility.IsNothing is true is replaced by a one-element
    ''' array.
    ''' </summary>
    Public Shared Sub addPointToArray(ByRef points() As System.Drawing.Point, point As System.Drawing.Point)
        If utility.IsNothing(points) Then
            ReDim points(0)
        Else
            ReDim Preserve points(points.Length)
        End If
        points(points.Length - 1) = point
    End Sub

    ''' <summary>
    ''' Checks only the last stored point, so a point equal to an earlier, non-adjacent point is
    ''' still appended. A point equal to the last one leaves the array unchanged.
    ''' </summary>
    Public Shared Sub addPointToArray_WhenDifferentFormLastPoint(ByRef points() As System.Drawing.Point, point As System.Drawing.Point)
        If utility.IsNothing(points) Then
            ReDim points(0)
        Else
            Dim lastP = points(points.Length - 1)
            If lastP.X = point.X AndAlso lastP.Y = point.Y Then Exit Sub
            ReDim Preserve points(points.Length)
        End If
        points(points.Length - 1) = point
    End Sub

    ''' <summary>
    ''' The Integer coordinates of System.Drawing.Point widen to the Decimal overload, which returns
    ''' radians in [0, 2π).
    ''' </summary>
    Public Shared Function getAngoloRettaPassantePerDuePunti_CoordReali(puntoPartenza As Point, puntoArrivo As Point) As Double
        Return getAngoloRettaPassantePerDuePunti_CoordReali(puntoPartenza.X, puntoPartenza.Y, puntoArrivo.X, puntoArrivo.Y)
    End Function

    ''' <summary>
    ''' Works in screen coordinates, where Y grows downward. For example, from (0,0) to (0,-10) the
    ''' raw dY of -10 becomes 10, asin(10/10) = π/2, and the result is "up" on screen. The result is
    ''' not normalised and lies in [-π/2, 3π/2).
    ''' </summary>
    Public Shared Function getAngoloRettaPassantePerDuePunti_CoordImmagine(puntoPartenza_X As Decimal, puntoPartenza_Y As Decimal, puntoArrivo_X As Decimal, puntoArrivo_Y As Decimal) As Double
        Dim alfa As Double
        Dim dY As Double = puntoArrivo_Y - puntoPartenza_Y
        Dim dX As Double = puntoArrivo_X - puntoPartenza_X
        Dim lunghezzaDelLato As Double = Math.Sqrt(dX * dX + dY * dY)
        ''''''' NOTA: Nelle coordinate delle immagini, l'asse dell'Y del punto è invertita, ovvero è il contrario di quella degli assi cartesiani. Quindi bisogna invertirla secondo questa formula!
        dY = (puntoArrivo_Y - puntoPartenza_Y) * (-1)
        ' Asin only covers [-π/2, π/2], so directions with negative dX are mirrored as π - alfa
        ' into (π/2, 3π/2).
        alfa = Math.Asin(dY / lunghezzaDelLato)
        If dX < 0 Then
            alfa = Math.PI - alfa
        End If
        Return alfa
    End Function

    ''' <summary>
    ''' Same construction as the image version, but without flipping Y, and negative results are
    ''' raised by 2π so the range is [0, 2π). For example, (0,0)→(1,-1) gives asin(-0.707) = -π/4,
    ''' which becomes 7π/4, while (0,0)→(-1,-1) gives π + π/4 = 5π/4.
    ''' </summary>
    Public Shared Function getAngoloRettaPassantePerDuePunti_CoordReali(puntoPartenza_X As Decimal, puntoPartenza_Y As Decimal, puntoArrivo_X As Decimal, puntoArrivo_Y As Decimal) As Double
        Dim alfa As Double
        Dim dY As Double = puntoArrivo_Y - puntoPartenza_Y
        Dim dX As Double = puntoArrivo_X - puntoPartenza_X
        Dim lunghezzaDelLato As Double = Math.Sqrt(dX * dX + dY * dY)
        alfa = Math.Asin(dY / lunghezzaDelLato)
        If dX < 0 Then
            alfa = Math.PI - alfa
        End If
        If alfa < 0 Then
            alfa += (Math.PI * 2)
        End If
        Return alfa
    End Function
    ''' <summary>
    ''' Dato l'angolo di inizio e di fine e la direzione di percorrenza ritorna il valore dell'apertura di tale angolo (sempre comrpeso fra 0 e 360 gradi)
    ''' </summary>
    ''' <param name="angoloInizio"></param>
    ''' <param name="angoloFine"></param>
    ''' <param name="direzioneDiPercorrenza"></param>
    ''' <returns></returns>
    Public Shared Function getAngoloApertura360_MisuratoInSensoAntiOrario(angoloInizio As Decimal, angoloFine As Decimal, direzioneDiPercorrenza As DirezioneDiPercorrenzaENUM) As Decimal
        ' Works in degrees. Counterclockwise: 30→350 gives 320, and 350→30 gives 360+30-350 = 40.
        ' Clockwise returns the matching negative value: 30→350 gives 350-360-30 = -40, and 100→10
        ' gives -90.
        Dim AperturaAngolo As Decimal
        If direzioneDiPercorrenza = DirezioneDiPercorrenzaENUM.SensoAntiorario Then
            If angoloFine >= angoloInizio Then
                AperturaAngolo = angoloFine - angoloInizio
            Else
                AperturaAngolo = (360 + angoloFine) - angoloInizio
            End If
        Else
            If angoloInizio >= angoloFine Then
                AperturaAngolo = angoloFine - angoloInizio
            Else
                AperturaAngolo = (angoloFine - 360) - angoloInizio
            End If
        End If
        Return AperturaAngolo
    End Function

    ''' <summary>
    ''' Adds 360 only once, so an input from -360 to 0 ends in [0, 360), and -90 becomes 270.
    ''' </summary>
    Public Shared Function getAngolo360_ConMisuraPositiva(angolo As Decimal) As Decimal
        Dim angolo360 As Decimal = angolo
        If angolo < 0 Then
            angolo360 = angolo + 360
        End If
        Return angolo360
    End Function
    ''' <summary>
    ''' Verifica se un punto è all'interno di un poligono. Il punto iniziale deve coincidere con quello finale. Se il punto non è all'interno del poligono la somma degli angoli fra il punto ed i lati sarà 0, altrimenti sarà 360°
    ''' </summary>
    ''' <param name="Polygon"></param>
    ''' <param name="PuntoClick"></param>
    ''' <returns></returns>
    Public Shared Function PointInPolygon(ByVal points As List(Of Point), ByVal PuntoClick As Point) As Boolean
        ' Winding test: the signed angles at PuntoClick sum to about ±360 when it is inside the
        ' polygon and to about 0 when it is outside. Either sign is accepted, so the vertex order
        ' can be clockwise or counterclockwise. An empty list fails on points(N1).
        Dim n As Integer, AngTot As Decimal
        Dim N1 = points.Count - 1
        ' The closing edge, from the last point to the first, is counted first. When the list
        ' repeats its first point at the end, this edge returns 0 through the early exit in
        ' getAngoloDaTrePunti, so the repeat does not distort the sum.
        AngTot = getAngoloDaTrePunti(points(N1), PuntoClick, points(0))
        For n = 0 To N1 - 1
            Dim angolo = getAngoloDaTrePunti(points(n), PuntoClick, points(n + 1))
            AngTot += angolo
        Next
        If Math.Abs(AngTot - 360) < 0.0001 Or Math.Abs(AngTot + 360) < 0.0001 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Dati 3 punti, consente di calcdare l'angolo in PuntoVerticeAngolo. L'angolo ritornato sarà sempre minore di 180°. Se il punto PuntoVerticeAngolo è interno a tutto il poligono la somma degli angoli fra il punto ed i lati sarà 360.
    ''' </summary>
    ''' <param name="PuntoInizioAngolo"></param>
    ''' <param name="PuntoVerticeAngolo"></param>
    ''' <param name="pPuntoFineAngolo"></param>
    ''' <returns>ATTENZIONE: STRANAMENTE QUANDO NELLA TRIGO IN GEOMETRIA IL PUNTO CLICK ERA INTERNO AL POLIGONO IL RISULTATO DOVEVA ESSERE 360GRADI E NON 0 GRADI. PER OTTENERE 360 INVECE DI 0 (CIOè PER AVERE POSITIVO SPOSTATO ANZICHè A SINISTRA A DESTRA) HO SOLO SWITCHATO I PUNTI NELL'INPUT DEL CALCOLO DECLA TRIGO ASSEGNANDO A B VALORI DI C E VICEVERSA</returns>
    Public Shared Function getAngoloDaTrePunti(PuntoInizioAngolo As Drawing.Point, PuntoVerticeAngolo As Drawing.Point, PuntoFineAngolo As Drawing.Point) As Decimal
        ' Identical endpoints describe no edge, so they contribute nothing to a winding sum.
        If PuntoInizioAngolo.X = PuntoFineAngolo.X And PuntoInizioAngolo.Y = PuntoFineAngolo.Y Then Return 0
        Dim angPartenza As Decimal
        Dim angFine As Decimal
        ' When the vertex coincides with either endpoint, both angles keep their default of 0, and
        ' the opening below comes out as 0.
        If PuntoVerticeAngolo = PuntoInizioAngolo Then
            angPartenza = Nothing
        ElseIf PuntoVerticeAngolo = PuntoFineAngolo Then
            angFine = Nothing
        Else
            ' Both ray directions are measured in screen coordinates and converted to degrees, so
            ' each lies in [-90, 270) and their difference stays within one turn.
            angPartenza = getAngoloRettaPassantePerDuePunti_CoordImmagine(PuntoVerticeAngolo.X, PuntoVerticeAngolo.Y, PuntoInizioAngolo.X, PuntoInizioAngolo.Y) * 180 / Math.PI
            angFine = getAngoloRettaPassantePerDuePunti_CoordImmagine(PuntoVerticeAngolo.X, PuntoVerticeAngolo.Y, PuntoFineAngolo.X, PuntoFineAngolo.Y) * 180 / Math.PI
        End If
        Dim AperturaAngolo As Decimal = angPartenza - angFine
        ' Takes the clockwise opening, which is at most 0, and switches to the counterclockwise
        ' one when its magnitude exceeds 180. The result is therefore the smaller signed angle, in
        ' [-180, 180). For example, rays at 10° and 100° give a clockwise opening of -270, so the
        ' method returns +90, while rays at 100° and 10° return -90.
        AperturaAngolo = getAngoloApertura360_MisuratoInSensoAntiOrario(angPartenza, angFine, DirezioneDiPercorrenzaENUM.SensoOrario)
        If Math.Abs(AperturaAngolo) > 180 Then
            AperturaAngolo = getAngoloApertura360_MisuratoInSensoAntiOrario(angPartenza, angFine, DirezioneDiPercorrenzaENUM.SensoAntiorario)
        End If
        Return AperturaAngolo
    End Function
    ''' <summary>
    ''' The Decimal squares are passed to Math.Sqrt as Double, and the result is converted back to
    ''' Decimal.
    ''' </summary>
    Public Shared Function getDistanza(x1 As Decimal, y1 As Decimal, x2 As Decimal, y2 As Decimal) As Decimal
        Dim dX As Decimal = x2 - x1
        Dim dY As Decimal = y2 - y1
        Return Math.Sqrt(dX * dX + dY * dY)
    End Function

    ''' <summary>
    ''' Expects text such as "(10;20)(30;40)": splitting on ")" gives "(10;20", "(30;40" and "", and
    ''' the empty piece is skipped. Text with no ")" returns an empty list instead of failing. CInt
    ''' rounds and parses with the current culture. Any piece that cannot produce two integers
    ''' raises an exception that quotes the whole cleaned string. Coordinates after the second one
    ''' are ignored.
    ''' </summary>
    Public Shared Function getPuntiDelPoligono(stringaPoligono As String) As List(Of Point)
        Dim puntiDelPoligono As New List(Of Point)
        If String.IsNullOrEmpty(stringaPoligono) Then Return puntiDelPoligono
        stringaPoligono = stringaPoligono.Trim
        ' Surrounding double quotes are removed between two whitespace trims, so quoted strings
        ' with padding inside or outside the quotes are accepted.
        stringaPoligono = stringaPoligono.Trim(""""c)
        stringaPoligono = stringaPoligono.Trim
        Dim pArr As String()
        If stringaPoligono.Contains(")"c) Then
            pArr = stringaPoligono.Split(")"c)
        Else
            'Stringa non valida per il poligono. Il carattere ")" è obbligatorio
            Return puntiDelPoligono
        End If
        For Each pString In pArr
            pString = pString.Trim
            pString = pString.Trim("("c)
            pString = pString.Trim
            If String.IsNullOrEmpty(pString) = False Then
                Dim coordinate As String()
                coordinate = pString.Split(";")
                Try
                    Dim X As Integer = CInt(coordinate(0))
                    Dim Y As Integer = CInt(coordinate(1))
                    Dim p As New Point(X, Y)
                    puntiDelPoligono.Add(p)
                Catch ex As Exception
                    Throw New Exception("Stringa non valida per il poligono: " & stringaPoligono)
                End Try
            End If
        Next
        Return puntiDelPoligono
    End Function
End Class
''' <summary>
''' Holds the segment of another border (TBA) that overlaps one side of a main border, together with
''' that side's index and its position name from getPosizione_by_IndiceDelLato.
''' </summary>
Public Class IntersezioneSulTrattoDiBordo
    Public puntoDiPartenzaDelTBA As myPoint
    Public puntoDiArrivoDelTBA As myPoint
    Public trattoDiBordo As Bordo.TrattoDiBordo
    Public serItem As SerItem
    Public latoIndex As Integer
    Public latoName As String
    Public ReadOnly Property Asse_X As Decimal
        Get
            ' Midpoint of the stored segment. Asse_Y below does the same for Y.
            Return (puntoDiPartenzaDelTBA.X + puntoDiArrivoDelTBA.X) / 2
        End Get
    End Property
    Public ReadOnly Property Asse_Y As Decimal
        Get
            Return (puntoDiPartenzaDelTBA.Y + puntoDiArrivoDelTBA.Y) / 2
        End Get
    End Property
    ''' <summary>
    ''' Returns the start point as stored, without comparing it with the end point, so it is the
    ''' smaller coordinate only when the segment runs toward increasing values. The same holds for
    ''' the other MIN and MAX properties.
    ''' </summary>
    Public ReadOnly Property Asse_X_MIN As Decimal
        Get
            Return puntoDiPartenzaDelTBA.X
        End Get
    End Property
    Public ReadOnly Property Asse_Y_MIN As Decimal
        Get
            Return puntoDiPartenzaDelTBA.Y
        End Get
    End Property
    Public ReadOnly Property Asse_X_MAX As Decimal
        Get
            Return puntoDiArrivoDelTBA.X
        End Get
    End Property
    Public ReadOnly Property Asse_Y_MAX As Decimal
        Get
            Return puntoDiArrivoDelTBA.Y
        End Get
    End Property
    ''' <summary>
    ''' The main side runs from vertex latoIndex to the vertex returned by getVerticeSuccessivo. The
    ''' result is Nothing unless utility.areSegmentiSovrapposti reports an overlap. Unlike
    ''' getIntersezioneConBordo, this method does not check whether either side is straight.
    ''' </summary>
    Public Shared Function getIntersezioneConTrattoDiBordo(bordoPrincipale As Bordo, latoIndex As Integer, trattoDiBordo_Vertice1 As Bordo.Vertice, trattoDiBordo_Vertice2 As Bordo.Vertice) As IntersezioneSulTrattoDiBordo
        Dim verticePartenza As Bordo.Vertice = bordoPrincipale.getVertice(latoIndex)
        Dim puntoPartenza As myPoint = verticePartenza.punto
        Dim verticeArrivo As Bordo.Vertice = bordoPrincipale.getVerticeSuccessivo(latoIndex)
        Dim puntoArrivo As myPoint = verticeArrivo.punto
        Dim puntoPartenza_TBA As myPoint = trattoDiBordo_Vertice1.punto
        Dim puntoArrivo_TBA As myPoint = trattoDiBordo_Vertice2.punto
        If utility.areSegmentiSovrapposti(puntoPartenza, puntoArrivo, puntoPartenza_TBA, puntoArrivo_TBA) = False Then Return Nothing
        Return New IntersezioneSulTrattoDiBordo With {.puntoDiPartenzaDelTBA = puntoPartenza_TBA, .puntoDiArrivoDelTBA = puntoArrivo_TBA, .latoIndex = latoIndex, .latoName = bordoPrincipale.getPosizione_by_IndiceDelLato(latoIndex)}
    End Function
    ''' <summary>
    ''' Only straight sides are compared. The method scans the other border's vertices in index
    ''' order and returns the first straight side that overlaps. It returns Nothing when the main
    ''' side is curved, when the other border is Nothing, or when no side overlaps.
    ''' </summary>
    Public Shared Function getIntersezioneConBordo(bordoPrincipale As Bordo, latoIndex As Integer, bordoDaVerificareSeInterseca As Bordo) As IntersezioneSulTrattoDiBordo
        If (TypeOf bordoPrincipale.getVertice(latoIndex).TrattoDiBordo Is Bordo.TrattoDiBordo_Retto) = False Then Return Nothing
        If utility.IsNothing(bordoDaVerificareSeInterseca) Then Return Nothing
        Dim verticePartenza As Bordo.Vertice = bordoPrincipale.getVertice(latoIndex)
        Dim puntoPartenza As myPoint = verticePartenza.punto
        Dim verticeArrivo As Bordo.Vertice = bordoPrincipale.getVerticeSuccessivo(latoIndex)
        Dim puntoArrivo As myPoint = verticeArrivo.punto
        For i = 0 To bordoDaVerificareSeInterseca.getNumeroDiVertici - 1
            Dim v = bordoDaVerificareSeInterseca.getVertice(i)
            If (TypeOf v.TrattoDiBordo Is Bordo.TrattoDiBordo_Retto) = False Then Continue For
            Dim puntoPartenza_TBA As myPoint = v.punto
            Dim puntoArrivo_TBA As myPoint = bordoDaVerificareSeInterseca.getVerticeSuccessivo(i).punto
            If utility.areSegmentiSovrapposti(puntoPartenza, puntoArrivo, puntoPartenza_TBA, puntoArrivo_TBA) Then Return New IntersezioneSulTrattoDiBordo With {.puntoDiPartenzaDelTBA = puntoPartenza_TBA, .puntoDiArrivoDelTBA = puntoArrivo_TBA, .latoIndex = latoIndex, .latoName = bordoPrincipale.getPosizione_by_IndiceDelLato(latoIndex)}
        Next
        Return Nothing
    End Function
End Class
Public Class PuntiIntersezioneElementi
    ''' <summary>
    ''' Every point is created along with the object, so callers can set X and Y directly without
    ''' first checking for Nothing.
    ''' </summary>
    Public puntoEsterno As myPoint = New myPoint
    Public puntoInterno As myPoint = New myPoint
    Public puntoEsternoProlungamentoElementoEntrante As myPoint = New myPoint
    Public puntoEsternoProlungamentoElementoUscente As myPoint = New myPoint
End Class
''' <summary>
''' A line stored as a point it passes through plus its direction angle in radians. The direction
''' matters for eseguiTraslazione, which shifts the line to the left of that direction.
''' </summary>
Public Class Retta
    Public puntoPassanteDiOrigine As myPoint
    Public angoloAlfa_radianti As Decimal = 0
    Friend Shared Function getRettaPassantePerDuePunti(ByVal myPoint1 As myPoint, ByVal myPoint2 As myPoint) As Retta
        Dim retta As New Retta
        If myPoint1 = myPoint2 Then Throw New Exception("Errore in getRettaPassantePerDuePunti: i due punti coincidono!")
        retta.puntoPassanteDiOrigine = myPoint1
        ' Equal X values are handled separately and stored as exactly +π/2 when going up or -π/2
        ' when going down. These are the two values that isVerticale and eseguiTraslazione test
        ' for.
        If utility.isEqual(myPoint1.X, myPoint2.X) Then
            If myPoint1.Y < myPoint2.Y Then
                retta.angoloAlfa_radianti = 1.5707963267949D
            Else
                retta.angoloAlfa_radianti = -1.5707963267949D
            End If
        Else
            retta.angoloAlfa_radianti = utility.getAngoloRettaPassantePerDuePunti_CoordReali(myPoint1, myPoint2)
        End If
        Return retta
    End Function
    ''' <summary>
    ''' Only angles near +π/2 or -π/2 count as vertical, so a vertical line's angle must be kept in
    ''' that form.
    ''' </summary>
    Friend Function isVerticale(Optional tolleranzaSullAngolo As Decimal = 0.0001) As Boolean
        If Math.Abs(angoloAlfa_radianti - (Math.PI / 2)) < tolleranzaSullAngolo Then
            Return True
        ElseIf Math.Abs(angoloAlfa_radianti + (Math.PI / 2)) < tolleranzaSullAngolo Then
            Return True
        Else
            Return False
        End If
    End Function
    Friend Function getCoefficienteAngolare() As Decimal
        Return Math.Tan(angoloAlfa_radianti)
    End Function
    Friend Function getY(x As Decimal) As Decimal
        ' Uses point-slope form, y = tan(α)·(x − x0) + y0. For example, with origin (1,2) and α =
        ' π/4, getY(3) returns 4. A vertical line has no single Y, so it throws.
        If Me.isVerticale(0.0001D) Then Throw New Exception("Errore in 'Retta.getY(X)': la retta è verticale!")
        Return getCoefficienteAngolare() * (x - puntoPassanteDiOrigine.X) + puntoPassanteDiOrigine.Y
    End Function
    ''' <summary>
    ''' The translation methods change puntoPassanteDiOrigine in place, so callers that need the
    ''' original line should work on this copy.
    ''' </summary>
    Friend Function getClone() As Retta
        Return New Retta With {.puntoPassanteDiOrigine = Me.puntoPassanteDiOrigine.GetClone, .angoloAlfa_radianti = Me.angoloAlfa_radianti}
    End Function
    ''' <summary>
    ''' Moves the origin by d along the left normal (-sin α, cos α) and keeps α, so the line stays
    ''' parallel. For example, α = 0 with origin (0,0) and d = 5 gives (0,5). The vertical branch
    ''' applies the same normal: -d in X for +π/2 and +d in X for -π/2.
    ''' </summary>
    Friend Sub eseguiTraslazione(distanzaFraRetteParallele As Decimal)
        If Me.isVerticale(0.0001D) Then
            If utility.isEqual(Me.angoloAlfa_radianti, 1.5707963267949D) Then
                Me.puntoPassanteDiOrigine.X -= distanzaFraRetteParallele
            Else
                Me.puntoPassanteDiOrigine.X += distanzaFraRetteParallele
            End If
        Else
            Me.puntoPassanteDiOrigine.X -= (distanzaFraRetteParallele * Math.Sin(Me.angoloAlfa_radianti))
            Me.puntoPassanteDiOrigine.Y += (distanzaFraRetteParallele * Math.Cos(Me.angoloAlfa_radianti))
        End If
    End Sub
    ''' <summary>
    ''' Moves the origin by d along (cos α, sin α). For example, α = 0 and d = 3 adds 3 to X.
    ''' </summary>
    Friend Sub eseguiTraslazionePuntoDiOrigine_LungoLaRetta(distanzaLungoLaRetta As Decimal)
        Me.puntoPassanteDiOrigine.X += (distanzaLungoLaRetta * Math.Cos(Me.angoloAlfa_radianti))
        Me.puntoPassanteDiOrigine.Y += (distanzaLungoLaRetta * Math.Sin(Me.angoloAlfa_radianti))
    End Sub
    ''' <summary>
    ''' First moves along the line, then perpendicular to it, working on a clone rather than this
    ''' instance. For example, origin (0,0), α = 0, 10 along and 2 across give (10,2).
    ''' </summary>
    Friend Function getPunto_by_DistanzaDaOrigine_e_DistanzaDallaRetta(distanzaLungoLaRetta_da_origine_P1 As Decimal, distanzaLungoPerpendicolareAllaRetta As Decimal) As myPoint
        Dim r = Me.getClone()
        r.eseguiTraslazionePuntoDiOrigine_LungoLaRetta(distanzaLungoLaRetta_da_origine_P1)
        r.eseguiTraslazione(distanzaLungoPerpendicolareAllaRetta)
        Return r.puntoPassanteDiOrigine.GetClone
    End Function
    Friend Function getDistanzaPuntoDallaRetta(punto As myPoint) As Decimal
        ' A vertical line cannot be written as y = ax + b, so its distance is just the horizontal
        ' gap.
        If Me.isVerticale(0.0001D) Then
            Return Math.Abs(punto.X - Me.puntoPassanteDiOrigine.X)
        Else
            Dim a As Decimal = getCoefficienteAngolare()
            Dim b As Decimal = Me.getY(0)
            ' Uses |y − (ax + b)| / √(1 + a²), with b taken as the Y at x = 0. For example, with a
            ' = 0 and b = 2, the point (5,7) is at distance 5.
            Dim d As Decimal = (Math.Abs(punto.Y - (a * punto.X + b))) / Math.Sqrt(1 + a * a)
            Return d
        End If
    End Function
End Class
Public Class TrasformazioneCartesiana
    Friend traslazioneX As Decimal
    Friend traslazioneY As Decimal
    Friend angolo_radianti As Decimal
    ''' <summary>
    ''' Translates first, then rotates counterclockwise by angolo_radianti, and the order changes
    ''' the result. For example, a translation of (-1,0) with an angle of π/2 sends (1,1) to (0,1)
    ''' and then to (-1,0). The result is returned in a new myPoint.
    ''' </summary>
    Friend Function getPuntoConNuoveCoordinate(puntoOriginale As myPoint) As myPoint
        Dim newPoint As myPoint = puntoOriginale.GetClone
        newPoint.X += Me.traslazioneX
        newPoint.Y += Me.traslazioneY
        Dim tempPoint As New myPoint
        tempPoint.X = newPoint.X * Math.Cos(Me.angolo_radianti) - newPoint.Y * Math.Sin(Me.angolo_radianti)
        tempPoint.Y = newPoint.X * Math.Sin(Me.angolo_radianti) + newPoint.Y * Math.Cos(Me.angolo_radianti)
        Return tempPoint
    End Function
End Class

''' <summary>
''' Angle conversions: degrees times convert_DA_GRADI_a_RADIANTI give radians.
''' </summary>
Public Class CalcoliSuAngoli
    ''' <summary>
    ''' The value is computed in Double and converted with CDec, so it carries only Double
    ''' precision. 180 times the constant is approximately π, not exactly π.
    ''' </summary>
    Public Const convert_DA_GRADI_a_RADIANTI As Decimal = CDec(Math.PI / 180)
End Class
