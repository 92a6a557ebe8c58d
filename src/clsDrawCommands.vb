' Builds a model of drawable geometry and a serializable drawing instruction. DrawCmd is the JSON
' form of one primitive, with short type codes and compact property names. Concrete
' CammandDraw_Base commands keep points in real coordinates, and a GestoreCoordinateSER converts
' them to image points when they are appended to a point array. Each command may hold a
' back-reference to the ElementoGrafico that groups it, and the polygon command reads its fill
' colour from there. myPoint is the shared Decimal point type, compared by value through its
' overloaded operators.
Imports System.Drawing
Imports Newtonsoft.Json
#Region "**************************** Refactoring gestione DRAWING *******************************"


''' <summary>
''' OptIn serialization writes only members marked JsonProperty, under the names given. For example,
''' ArrowCap_Width is written as "ArrowCap_W" and TextDirection as "TextDir".
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class DrawCmd

#Region "Drawing Cmd >> TYPES"
    Public Const DRAW_TYPE_DrawLine = "DL"
    Public Const DRAW_TYPE_DrawArch = "DA"
    Public Const DRAW_TYPE_DrawRectangle = "DR"
    Public Const DRAW_TYPE_DrawPolygon = "DP"
    Public Const DRAW_TYPE_DrawString = "DS"
    Public Const DRAW_TYPE_DrawImage = "DI"
    Public Const DRAW_TYPE_BeginGraphicPath = "BGP"
    Public Const DRAW_TYPE_CloseGraphicPath = "CGP"
    Public Const DIRECTION_V = "V" 'VERTICALE
    Public Const DIRECTION_O = "O" 'ORIZONTALE

#End Region

    <JsonProperty("ObjID")> Public Property ObjID As String
    <JsonProperty("ObjPart")> Public Property ObjPart As String
    ''' <summary>
    ''' Holds one of the DRAW_TYPE_ codes above, for example "DP" for a polygon.
    ''' </summary>
    <JsonProperty("DrawType")> Public DrawType As String

    'colore del contorno
    <JsonProperty("ForeColor")> Public ForeColor As Integer?
    <JsonProperty("PenWidth")> Public PenWidth As Single?
    <JsonProperty("ArrowCap_W")> Public ArrowCap_Width As Single
    <JsonProperty("ArrowCap_S")> Public ArrowCap_Side As Char
    <JsonProperty("BackColor")> Public BackColor As Integer?
    <JsonProperty("SmoothingMode")> Public SmoothingMode As String

    <JsonProperty("Text")> Public Text As String
    <JsonProperty("TextDir")> Public TextDirection As Char
    <JsonProperty("FontSize")> Public FontSize As Single
    <JsonProperty("ArcStart")> Public ArcStartAngle As Decimal
    <JsonProperty("ArcSweep")> Public ArcSweepAngle As Decimal

    <JsonProperty("Catalog")> Public Catalog As String
    <JsonProperty("ResName")> Public ResourceName As String

    ''' <summary>
    ''' Points are Single-precision PointF, so Decimal coordinates from myPoint lose precision when
    ''' placed here.
    ''' </summary>
    <JsonProperty("Points")> Public Points() As System.Drawing.PointF

End Class
#End Region

#Region "< P.V.O. > Pattern of Visual Objects"

#Region "Drawing"
Public MustInherit Class CammandDraw_Base

    ''' <summary>
    ''' A back-reference set by setElementoGrafico. It stays Nothing until a grouping element
    ''' assigns it, so readers must check for Nothing.
    ''' </summary>
    Private _ParentElementoGrafico As ElementoGrafico

    Public MustOverride Function GetDrawingCommands(gc As GestoreCoordinateSER, pen As Pen, Optional alpha As Integer = 255) As List(Of DrawCmd)
    Public MustOverride Sub addPointsToList(ByRef points() As myPoint, gc As GestoreCoordinateSER)
    Public MustOverride Function getEstremi() As Estremi

    Protected Sub New()
    End Sub
    Friend Sub setElementoGrafico(elementoGrafico As ElementoGrafico)
        Me._ParentElementoGrafico = elementoGrafico
    End Sub
    Friend Function getElementoGrafico() As ElementoGrafico
        Return _ParentElementoGrafico
    End Function

    ''' <summary>
    ''' One pass tracks the min and max of X and Y, seeding each bound from the first point. For
    ''' (2,5), (-1,7) and (4,3), the result is XMin -1, XMax 4, YMin 3, YMax 7. An empty list
    ''' returns an Estremi with no bounds set, and a Nothing list throws on the For Each.
    ''' </summary>
    Function getEstremi(Points As List(Of myPoint)) As Estremi

        Dim est As New Estremi
        With est


            For Each cPoint As myPoint In Points

                If Not .XMin.HasValue OrElse .XMin.Value > cPoint.X Then
                    .XMin = cPoint.X
                End If

                If Not .XMax.HasValue OrElse .XMax.Value < cPoint.X Then
                    .XMax = cPoint.X
                End If

                If Not .YMin.HasValue OrElse .YMin.Value > cPoint.Y Then
                    .YMin = cPoint.Y
                End If

                If Not .YMax.HasValue OrElse .YMax.Value < cPoint.Y Then
                    .YMax = cPoint.Y
                End If

            Next
        End With
        Return est
    End Function
End Class
Public Class CommandDrawLine_DEPRECATO
    Inherits CammandDraw_Base

    Dim _puntoInizioReale As myPoint
    Dim _puntoFineReale As myPoint

    Public Overrides Function GetDrawingCommands(gc As GestoreCoordinateSER, pen As Pen, Optional alpha As Integer = 255) As List(Of DrawCmd)

        gc.getImageDrawingPoint(_puntoInizioReale)
        gc.getImageDrawingPoint(_puntoFineReale)


    End Function

    ''' <summary>
    ''' Appends the start point and then the end point, each converted to image coordinates. The
    ''' array is ByRef so the helper can replace it with a larger one.
    ''' </summary>
    Public Overrides Sub addPointsToList(ByRef points() As myPoint, gc As GestoreCoordinateSER)

        utility.addPointToArray_WhenDifferentFormLastPoint(points, gc.getImagePoint(_puntoInizioReale))
        utility.addPointToArray_WhenDifferentFormLastPoint(points, gc.getImagePoint(_puntoFineReale))

    End Sub
    ''' <summary>
    ''' The extents are computed from the real-coordinate endpoints, not from image points.
    ''' </summary>
    Public Overrides Function getEstremi() As Estremi

        Dim pts As New List(Of myPoint)
        pts.Add(_puntoInizioReale)
        pts.Add(_puntoFineReale)
        Return getEstremi(pts)


    End Function

End Class

Public Class CommandDrawPolygon
    Inherits CammandDraw_Base

    ''' <summary>
    ''' Vertices in real coordinates, kept in drawing order.
    ''' </summary>
    Friend Points As New List(Of myPoint)

    Public Overrides Function GetDrawingCommands(gc As GestoreCoordinateSER, pen As Pen, Optional alpha As Integer = 255) As List(Of DrawCmd)


        utility.getImagePointsArray_from_MyPoints(Points, gc)

        ' A fill colour is set only when a parent element exists and has a BrushColor. Otherwise
        ' it stays Nothing.
        Dim Background_Color As System.Drawing.Color? = Nothing
        If Not utility.IsNothing(getElementoGrafico()) AndAlso getElementoGrafico.BrushColor.HasValue Then
            ' FromArgb replaces the brush's alpha with the given value. For example, alpha 128 on
            ' opaque red gives half-transparent red. The value must lie in 0 to 255, or FromArgb
            ' throws.
            Background_Color = System.Drawing.Color.FromArgb(alpha, getElementoGrafico.BrushColor.Value)
        End If


    End Function
    Public Overrides Sub addPointsToList(ByRef ArrayPoints() As myPoint, gc As GestoreCoordinateSER)

        Dim cPoint As myPoint
        ' Vertices are appended in list order, each converted to image coordinates.
        For Each cPoint In Points
            utility.addPointToArray_WhenDifferentFormLastPoint(ArrayPoints, gc.getImagePoint(cPoint))
        Next

    End Sub
    Public Overrides Function getEstremi() As Estremi

        Return getEstremi(Points)

    End Function

End Class


#End Region

#Region "Raggruppamento di + comandi Disegno"
Public Class ElementoGrafico
    Private _parentItem As Object
    ''' <summary>
    ''' The commands that make up this element. Their order is the order in which they were added.
    ''' </summary>
    Friend drawCommands As New List(Of CammandDraw_Base)
    Public LineColor As Color? = Nothing
    ''' <summary>
    ''' Nullable, so Nothing means the element has no fill and its polygons get no background
    ''' colour.
    ''' </summary>
    Public BrushColor As Color? = Nothing

    Friend Sub setParentItem(ParentItem As Object)
        Me._parentItem = ParentItem
    End Sub
    Friend Function getParentItem() As Object
        Return _parentItem
    End Function
    Friend Function getInfoGeometriche() As String
        Return "*** TO DO / da completare"
    End Function
End Class
#End Region

#End Region


Public Class myPoint

    Public X As Decimal
    Public Y As Decimal

    Sub New()
        ' The default point is the origin (0, 0).
        Me.New(0, 0)
    End Sub
    Sub New(myPoint_ToClone As myPoint)
        Me.New(myPoint_ToClone.X, myPoint_ToClone.Y)
    End Sub
    Sub New(x As Decimal, y As Decimal)
        Me.X = x
        Me.Y = y
    End Sub

    Friend Function GetClone() As myPoint
        Return New myPoint(Me.X, Me.Y)
    End Function
    Friend Function GetDrawingPoint() As System.Drawing.Point
        ' The Decimal coordinates are converted to Integer using banker's rounding. For example,
        ' 2.5 becomes 2 and 3.5 becomes 4.
        Return New Point(Me.X, Me.Y)
    End Function
    Friend Function GetDrawingPointF() As System.Drawing.PointF
        Return New PointF(Me.X, Me.Y)
    End Function
    Overloads Shared Operator =(val1 As myPoint, val2 As myPoint) As Boolean
        ' If either operand is Nothing the result is False, even when both are Nothing. Use
        ' utility.IsNothing, not "= Nothing", to test for a missing point.
        If utility.IsNothing(val1) OrElse utility.IsNothing(val2) Then Return False
        Return (val1.X = val2.X AndAlso val1.Y = val2.Y)
    End Operator
    Overloads Shared Operator <>(val1 As myPoint, val2 As myPoint) As Boolean
        ' The exact complement of "=": any Nothing operand makes the points count as different.
        If utility.IsNothing(val1) OrElse utility.IsNothing(val2) Then Return True
        Return (val1.X <> val2.X OrElse val1.Y <> val2.Y)
    End Operator

End Class
Public Class MyPolyline
    Private _parentItem As Object
    ''' <summary>
    ''' Segments in the order they were added. Consecutive segments are not checked to share
    ''' endpoints.
    ''' </summary>
    Friend Segments As New List(Of MySegment)

    Friend Sub setParentItem(ParentItem As Object)
        Me._parentItem = ParentItem
    End Sub
    Friend Function getParentItem() As Object
        Return _parentItem
    End Function

End Class
Public Class MySegment

    Public PuntoDiPartenza As myPoint
    Public PuntoDiArrivo As myPoint

    Private _PropertyName As String

    Friend Sub New(pPuntoDiPartenza As myPoint, pPuntoDiArrivo As myPoint)

        ' Stores the passed myPoint instances themselves, not copies, so later edits to those
        ' points show up in the segment.
        Me.PuntoDiPartenza = pPuntoDiPartenza
        Me.PuntoDiArrivo = pPuntoDiArrivo

    End Sub

End Class

''' <summary>
''' A project-defined pen with a Decimal width and string caps. StartCap and EndCap are left Nothing
''' unless set after construction.
''' </summary>
Public Class Pen
    Public Property Color As Color
    Public Property Width As Decimal
    Public Property StartCap As String
    Public Property EndCap As String

    Sub New(Color As Color, Width As Decimal)
        Me.Color = Color
        Me.Width = Width
    End Sub
End Class
