' Models one drawable item of a drawing: its style (colours, pen width, drawing level, sort key),
' an optional link to a SerItem, a Bordo outline and an ordered list of CommandDraw objects added
' through addDrawCommand. Each nested CommandDraw subclass keeps its points in real coordinates
' and, given a GestoreCoordinateSER, turns them into DrawCmd records tagged with a type code
' ("DL", "DR", "DP", "DS", "DA", "BGP", "CGP") or into image-space point arrays used to build
' outlines. Commands reach their owning Elemento through parentElemento, set in their constructor.
' Elemento reads the same command list to build a text report of the geometry, and asks the linked
' SerItem for length, section and thickness when one is present. Arc commands must have one of
' their set… methods called before they are drawn, because drawing and sampling read the centre,
' start and end points those methods fill.
Option Strict Off
Imports System.Drawing
Imports PelroVan.utility

Public Class Elemento

    'BR=BordoReale, BV=BordoVisibile, BM=BordoMaggiorato, SA=SistemaApertura, LA=Lavorazione
    'I=Info
    Public Const OBJ_PART_BORDO_REALE As String = "BR"
    Public Const OBJ_PART_BORDO_VISIBILE As String = "BV"
    Public Const OBJ_PART_BORDO_MAGGIORATO As String = "BM"
    Public Const OBJ_PART_SISTEMA_APERTURA As String = "SA"
    Public Const OBJ_PART_LAVORAZIONE As String = "LA"
    Public Const OBJ_PART_INFO As String = "I"

    Public ElementType As String 'può contenere uno dei valori previsti dalla tabella SER_DIS_ElementiTipo
    ''' <summary>
    ''' Optional link to the item this element represents; when set, its drawing level and length
    ''' take priority over the element's own values.
    ''' </summary>
    Public rifSerramentoItem As SerItem
    Public Descrizione As String
    Public ObjPart As String
    Public puntoRiferimento As Drawing.Point
    Public bDisegnaSoloSeElementoEvidenziato As Boolean = False
    ''' <summary>
    ''' Stored as an ARGB integer, not a Color, so it can be left Nothing; the default is opaque
    ''' black.
    ''' </summary>
    Public ForeColor As Integer? = Color.Black.ToArgb
    Public BackColor As Integer?
    Public BackColor_x_Anomalia As Integer?
    Public PenWidth As Single? = 1
    ''' <summary>
    ''' Starts as an empty Bordo, but GetClone leaves it Nothing, so members that read it test for
    ''' Nothing first.
    ''' </summary>
    Public bordo As Bordo = New Bordo(Nothing)
    Public livelloPerDisegno As Integer?
    Public subOrdinamento As Integer
    ''' <summary>
    ''' Ordered list of draw commands; getInfoGeometriche walks it in insertion order, so the order
    ''' commands are added decides the order of the reported points.
    ''' </summary>
    Private _DrawCommands As New List(Of CommandDraw)

    'Info di disegno dell'elemento (viene settato in fase di disegno perchè prima non si puo' sapere)
    Public InfoDis_XMin As Decimal?
    Public InfoDis_XMax As Decimal?
    Public InfoDis_YMin As Decimal?
    Public InfoDis_YMax As Decimal?


    Public Shared Sub NOTE_Elementi_e_Accessori()
        ProductInformationModeling.NOTE_ConcettoDi_Elemento()
    End Sub

    ''' <summary>
    ''' Returns the drawing level as a six-character string: the explicit livelloPerDisegno if set,
    ''' else the linked item's level, else 0. Adding 10000 keeps levels from -10000 to 989999
    ''' non-negative and six digits wide, so the strings compare in the same order as the numbers;
    ''' for example level 5 gives "010005" and level -3 gives "009997".
    ''' </summary>
    Friend Function getLivelloPerDisegno() As String

        Dim iLiv As Integer
        If livelloPerDisegno IsNot Nothing Then
            iLiv = livelloPerDisegno.Value
        Else
            If Not IsNothing(rifSerramentoItem) Then
                iLiv = rifSerramentoItem.getLivelloPerDisegno
            Else
                iLiv = 0
            End If
        End If

        'normalizzo a 6 numeri
        iLiv = iLiv + 10000
        getLivelloPerDisegno = iLiv.ToString("000000")

    End Function

    ''' <summary>
    ''' Copies the style, level, type and link fields into a new Elemento; bordo is set to Nothing,
    ''' and the draw command list and the InfoDis bounds are not copied, so the clone starts with no
    ''' commands.
    ''' </summary>
    Public Function GetClone() As Elemento

        Dim X As New Elemento
        X.BackColor = BackColor
        X.BackColor_x_Anomalia = BackColor_x_Anomalia
        X.bordo = Nothing
        X.Descrizione = Descrizione
        X.ElementType = ElementType
        X.ForeColor = ForeColor
        X.livelloPerDisegno = livelloPerDisegno
        X.ObjPart = ObjPart
        X.PenWidth = PenWidth
        X.puntoRiferimento = puntoRiferimento
        X.rifSerramentoItem = rifSerramentoItem
        X.subOrdinamento = subOrdinamento

        GetClone = X

    End Function

    Public Sub clearDrawCommand(ByVal dc As CommandDraw)

        _DrawCommands.Clear()

    End Sub

    Public Sub addDrawCommand(ByVal dc As CommandDraw)

        _DrawCommands.Add(dc)

    End Sub

    ''' <summary>
    ''' Guards against a Nothing list, although the field is created with the instance.
    ''' </summary>
    Public Function getDrawCommandsNumber() As Integer

        If IsNothing(_DrawCommands) Then
            getDrawCommandsNumber = 0
        Else
            getDrawCommandsNumber = _DrawCommands.Count
        End If

    End Function

    ''' <summary>
    ''' Returns the command as Object; an index outside 0 to getDrawCommandsNumber - 1 throws from
    ''' the list.
    ''' </summary>
    Public Function getDrawCommand(ByVal index As Integer) As Object

        getDrawCommand = _DrawCommands(index)

    End Function

    ''' <summary>
    ''' Parses the colour string through utility and stores the ARGB value in ForeColor, which is
    ''' the colour the element's border is drawn with.
    ''' </summary>
    Public Sub SetColoreBordo_FromStr(ByVal ColoreStr As String)

        Me.ForeColor = utility.getColor_from_ColorStringRGB(ColoreStr, 255).ToArgb

    End Sub

    Public Sub SetColoreSfondo_FromStr(ByVal ColoreStr As String)

        Me.BackColor = utility.getColor_from_ColorStringRGB(ColoreStr, 255).ToArgb

    End Sub

    ''' <summary>
    ''' Builds a multi-line text describing the element: group and name from the linked item,
    ''' length, surface, the distinct horizontal and vertical spans between consecutive points,
    ''' radii of any arcs and the list of points. "AC" and "DE" types return a fixed message without
    ''' reading geometry.
    ''' </summary>
    Public Function getInfoGeometriche() As String

        Dim sRitorno As String = ""

        Select Case ElementType

            Case "AC"
                getInfoGeometriche = "Accessorio >> nessuna info disponibile ..."
                Exit Function

            Case Else
                If ElementType = "DE" Then
                    getInfoGeometriche = "Decoro >> nessuna info disponibile ..."
                    Exit Function
                End If

                ' The outer Try catches any failure while reading geometry and appends its message
                ' to the partial text instead of throwing.
                Try

                    Try
                        Dim sGrp As String = ""
                        If Not IsNothing(Me.rifSerramentoItem) Then
                            ' The item ID is embedded in double quotes inside an expression string
                            ' evaluated by the item's data manager; if the evaluation throws, the
                            ' inner Catch drops the whole "Grp" line rather than writing an empty
                            ' value.
                            sGrp = CType(Me.rifSerramentoItem.getDataManager().evaluateExpression("PROD_PezzoLav_getGrp(""" & Me.rifSerramentoItem.getID & """)"), String)
                        End If
                        sRitorno &= "Pezzo lav. - Grp: " & sGrp & vbCrLf
                    Catch ex As Exception

                    End Try

                    Try
                        Dim sNome As String = ""
                        If Not IsNothing(Me.rifSerramentoItem) Then
                            sNome = CType(Me.rifSerramentoItem.getDataManager().evaluateExpression("PROD_PezzoLav_getNome(""" & Me.rifSerramentoItem.getID & """)"), String)
                        End If
                        sRitorno &= "Pezzo lav. - Nome: " & sNome & vbCrLf & vbCrLf
                    Catch ex As Exception

                    End Try

                    Dim elencoPoints As New List(Of myPoint)
                    Dim myp, mypPrev, mypNext As myPoint
                    Dim sPoints As String = ""
                    Dim ArcInfo As String = Nothing

                    ' Collects the points of every command in list order; an arc contributes only
                    ' the points stored in its points list, so for arcs created with
                    ' setArcoRegolare_by_PuntiEstremi or setArcoRibassato_by_PuntiEstremi that
                    ' means its two ends, with the curve represented only by the radius text.
                    For Each dCmd As CommandDraw In _DrawCommands

                        For i As Integer = 0 To dCmd.points.Count - 1
                            'salvo info
                            myp = dCmd.points(i)
                            elencoPoints.Add(myp)
                        Next

                        If TypeOf dCmd Is commandDrawArco Then

                            Dim dmCA As commandDrawArco = dCmd
                            ArcInfo &= " + arco " &
                                        "R=" & getQuotaArrotondataStr(dmCA.getRaggioReale)

                        End If

                    Next

                    ' With zero or one point there are no segments to measure, so the text
                    ' gathered so far, including group and name, is replaced by a fixed message.
                    If elencoPoints.Count <= 1 Then
                        sRitorno = "(nessuna info disponibile)"
                        getInfoGeometriche = sRitorno
                        Exit Function
                    End If

                    Dim lstQuoteY As New List(Of Decimal)
                    Dim lstQuoteX As New List(Of Decimal)
                    Dim k As Integer
                    Dim sTmp As Decimal

                    ' Treats the points as a closed ring: each point is paired with the next and
                    ' the last with the first. For a rectangle (0,0),(100,0),(100,50),(0,50) the
                    ' pairs give widths 100 and 100 and heights 50 and 50, so lstQuoteX ends as
                    ' {100} and lstQuoteY as {50}.
                    For i As Integer = 0 To elencoPoints.Count - 1

                        myp = elencoPoints(i)
                        If i = 0 Then
                            mypPrev = elencoPoints(elencoPoints.Count - 1)
                        Else
                            mypPrev = elencoPoints(i - 1)
                        End If
                        If i = elencoPoints.Count - 1 Then
                            'gestione punto CHIUSURA
                            k = 0
                        Else
                            k = i + 1
                        End If
                        mypNext = elencoPoints(k)

                        ' Consecutive points that isEqual reports as identical in both X and Y are
                        ' skipped entirely, so they add neither a coordinate nor a span.
                        If Not isEqual(myp.X, mypNext.X) OrElse
                           Not isEqual(myp.Y, mypNext.Y) Then
                            'considero come diversi i punti solo se ne avanzo, pur minima
                            'altrimenti non li considero

                            sPoints &= "(X=" & getQuotaArrotondataStr(myp.X) & "; " & "Y=" & getQuotaArrotondataStr(myp.Y) & ")"

                            If isEqual(myp.X, mypNext.X) Then
                                'due punti allineati verticalmente: ne aggiorno l'altezza
                                sTmp = getQuotaArrotondataDec(Math.Abs(myp.Y - mypNext.Y))
                                ' Spans are rounded before the Contains test, so values that round
                                ' to the same figure are listed once.
                                If Not lstQuoteY.Contains(sTmp) Then lstQuoteY.Add(sTmp)
                            ElseIf isEqual(myp.Y, mypNext.Y) Then
                                'due punti allineati orizzontalmente: ne aggiorno la larghezza
                                sTmp = getQuotaArrotondataDec(Math.Abs(myp.X - mypNext.X))
                                If Not lstQuoteX.Contains(sTmp) Then lstQuoteX.Add(sTmp)
                            Else
                                sTmp = getQuotaArrotondataDec(Math.Abs(myp.Y - mypNext.Y))
                                If Not lstQuoteY.Contains(sTmp) Then lstQuoteY.Add(sTmp)
                                sTmp = getQuotaArrotondataDec(Math.Abs(myp.X - mypNext.X))
                                If Not lstQuoteX.Contains(sTmp) Then lstQuoteX.Add(sTmp)
                            End If

                        End If

                    Next

                    ' Without a bordo, length and surface are shown as "??"; getLunghezza is not
                    ' consulted here even when a linked item could answer.
                    If IsNothing(bordo) Then
                        sRitorno &= "Lunghezza = ??" & vbCrLf
                        sRitorno &= "Superficie = ??" & vbCrLf
                    Else
                        sRitorno &= "Lunghezza = " & getQuotaArrotondataStr(getLunghezza) & vbCrLf
                        sRitorno &= "Superficie = " & getQuotaArrotondataStr(bordo.getSuperficie) & vbCrLf
                    End If

                    Dim sLarghezza As String = ""
                    For i As Integer = 0 To lstQuoteX.Count - 1
                        If i > 0 Then sLarghezza &= " / "
                        sLarghezza &= getQuotaArrotondataStr(lstQuoteX(i))
                    Next
                    ' Several distinct widths are shown in parentheses separated by " / ", for
                    ' example "(100 / 40)"; a single width is shown bare.
                    If lstQuoteX.Count > 1 Then sLarghezza = "(" & sLarghezza & ")"
                    sRitorno &= "L =" & sLarghezza

                    Dim sAltezza As String = ""
                    For i As Integer = 0 To lstQuoteY.Count - 1
                        If i > 0 Then sAltezza &= " / "
                        sAltezza &= getQuotaArrotondataStr(lstQuoteY(i))
                    Next
                    If lstQuoteY.Count > 1 Then sAltezza = "(" & sAltezza & ")"
                    If Not String.IsNullOrEmpty(sAltezza) Then
                        If String.IsNullOrEmpty(sRitorno) Then
                            sRitorno = sAltezza
                        Else
                            sRitorno &= vbCrLf & "H = " & sAltezza
                        End If

                    End If

                    If Not String.IsNullOrEmpty(ArcInfo) Then
                        sRitorno &= vbCrLf & ArcInfo
                    End If

                    sRitorno &= vbCrLf & "Punti: " & sPoints

                Catch ex As Exception
                    sRitorno &= vbCrLf & "Errore: " & ex.Message
                End Try

                getInfoGeometriche = sRitorno

        End Select

    End Function

    ''' <summary>
    ''' The linked item's length wins when present; otherwise the bordo's length is returned, or
    ''' -9999 when neither exists.
    ''' </summary>
    Public Function getLunghezza() As Decimal

        If Not IsNothing(rifSerramentoItem) Then
            Return rifSerramentoItem.getLunghezza(Nothing)
        End If

        If IsNothing(bordo) Then Return -9999
        Return bordo.getLunghezza

    End Function

    ''' <summary>
    ''' Returns 0 when the outline has no vertices or there is no linked item; otherwise delegates
    ''' to Telaio, Divisore or Affiancato. Any other item type falls off the end of the function and
    ''' returns the Decimal default 0.
    ''' </summary>
    Public Function getSezione() As Decimal

        If IsNothing(bordo) OrElse
           bordo.getNumeroDiVertici = 0 Then
            Return 0
        End If

        If IsNothing(rifSerramentoItem) Then Return 0

        If TypeOf rifSerramentoItem Is Telaio Then
            ' A Telaio whose outline collapses to a line reports section 0 instead of its own
            ' value.
            If hasSezioneZero() Then Return 0
            Return CType(Me.rifSerramentoItem, Telaio).getSezione
        End If
        If TypeOf rifSerramentoItem Is Divisore Then
            Return CType(Me.rifSerramentoItem, Divisore).getSezione
        End If
        If TypeOf rifSerramentoItem Is Affiancato Then
            Return CType(Me.rifSerramentoItem, Affiancato).getSezione
        End If

    End Function

    ''' <summary>
    ''' True when the outline is missing, has no vertices, or its vertex bounding box, taken while
    ''' ignoring any arched edge, has zero width or zero height; for example vertices (0,0) and
    ''' (100,0) give YMax = YMin and so return True.
    ''' </summary>
    Private Function hasSezioneZero() As Boolean
        'true con sezione zero

        If IsNothing(bordo) OrElse bordo.getNumeroDiVertici = 0 Then Return True

        'verifico X la presenza di sezione zero
        Dim estr As Estremi = bordo.getEstremiDeiVertici_IgnoraBordoArcuato
        If estr.YMax = estr.YMin OrElse
           estr.XMax = estr.XMin Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Function getSpessore() As Decimal

        If IsNothing(Me.rifSerramentoItem) Then Return 0
        If TypeOf rifSerramentoItem Is Telaio Then Return CType(Me.rifSerramentoItem, Telaio).getSpessore
        If TypeOf rifSerramentoItem Is Divisore Then Return CType(Me.rifSerramentoItem, Divisore).getSpessore
        If TypeOf rifSerramentoItem Is Affiancato Then Return CType(Me.rifSerramentoItem, Affiancato).getSpessore

    End Function

    ''' <summary>
    ''' Base for every drawing primitive of an Elemento. Subclasses must override
    ''' GetDrawingCommands, since the base version halts and throws; addImagePointsToList is
    ''' overridden by commands that take part in building image outlines.
    ''' </summary>
    Public MustInherit Class CommandDraw

        Public parentElemento As Elemento

        Public ObjectID As Integer = 1
        Public LayerIndex As Integer = 1

        ''' <summary>
        ''' Flag carried with the command; nothing in this class reads it.
        ''' </summary>
        Public QuestoDC_DefinisceUnPoligonoIndipendente As Boolean = False
        ''' <summary>
        ''' Points in real coordinates; each subclass expects a particular count, for example lines
        ''' and rectangles read indexes 0 and 1.
        ''' </summary>
        Public points As New List(Of myPoint)
        Public ForeColor As Int32?
        Public BackColor As Int32?

        Public ArrowCap_Width As Single
        Public ArrowCap_Side As String

        ''' <summary>
        ''' Support commands (the path markers) return True; drawing primitives keep the base False.
        ''' </summary>
        Public Overridable Function IsDrawingCommandDiSupporto() As Boolean
            IsDrawingCommandDiSupporto = False
        End Function

        Public Sub New(ByVal el As Elemento)
            parentElemento = el
        End Sub

        Public Overridable Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)
            Stop
            Throw New Exception("Opzione non gestita: CommandDraw.GetDrawingCommands (per il command base)")
        End Function

        Public Overridable Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)
            Stop
        End Sub

        ''' <summary>
        ''' Bounding box of the stored points; each bound starts Nothing and is set by the first
        ''' point, so an empty list returns an Estremi with all four bounds still Nothing.
        ''' </summary>
        Public Overridable Function getEstremi() As Estremi

            getEstremi = New Estremi

            With getEstremi

                For Each p As myPoint In points

                    If Not .XMin.HasValue OrElse .XMin.Value > p.X Then
                        .XMin = p.X
                    End If

                    If Not .XMax.HasValue OrElse .XMax.Value < p.X Then
                        .XMax = p.X
                    End If

                    If Not .YMin.HasValue OrElse .YMin.Value > p.Y Then
                        .YMin = p.Y
                    End If

                    If Not .YMax.HasValue OrElse .YMax.Value < p.Y Then
                        .YMax = p.Y
                    End If

                Next

            End With

        End Function

        ''' <summary>
        ''' Cyclic successor of an index: with 4 points, 1 gives 2 and 3 gives 0; a negative index
        ''' also gives 0. With an empty list every non-negative index gives 0, and getNextPoint then
        ''' fails when reading points(0).
        ''' </summary>
        Public Function getNextIndex(currentIndex As Integer) As Integer

            Dim nextIndex As Integer

            If currentIndex >= points.Count - 1 Then
                nextIndex = 0
            ElseIf currentIndex < 0 Then
                nextIndex = 0
            Else
                nextIndex = currentIndex + 1
            End If

            Return nextIndex

        End Function

        Public Function getNextPoint(currentIndex As Integer) As myPoint

            Dim nextIndex = Me.getNextIndex(currentIndex)
            Dim nextPoint As myPoint = Me.points(nextIndex)
            Return nextPoint

        End Function

    End Class

    ''' <summary>
    ''' Marker command with no points or colours whose DrawCmd only carries the type "BGP"; it
    ''' reports itself as a support command.
    ''' </summary>
    Public Class CommandDrawBeginGraphicPath
        Inherits CommandDraw

        Public Overrides Function IsDrawingCommandDiSupporto() As Boolean
            IsDrawingCommandDiSupporto = True
        End Function

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim list As New List(Of DrawCmd)
            Dim d As New DrawCmd()
            list.Add(d)

            d.DrawType = "BGP"

            Return list

        End Function
    End Class

    ''' <summary>
    ''' Counterpart marker emitting a DrawCmd of type "CGP", also with no points and flagged as a
    ''' support command.
    ''' </summary>
    Public Class CommandDrawClosenGraphicPath
        Inherits CommandDraw

        Public Overrides Function IsDrawingCommandDiSupporto() As Boolean
            IsDrawingCommandDiSupporto = True
        End Function

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim list As New List(Of DrawCmd)
            Dim d As New DrawCmd()
            list.Add(d)

            d.DrawType = "CGP"

            Return list

        End Function
    End Class

    Public Class commandDrawLine
        Inherits Elemento.CommandDraw

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        ''' <summary>
        ''' Needs at least two points, since indexes 0 and 1 are read first, but every stored point
        ''' is copied into the DrawCmd, so extra points make a polyline. The arrow cap width is
        ''' divided by gc.fattoreScala, converting it with the coordinate manager's scale.
        ''' </summary>
        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim el As Elemento = parentElemento

            Dim myp As myPoint
            Dim dcp As Point

            myp = points(0)
            dcp = gc.getImageDrawingPoint(myp)
            myp = points(1)
            dcp = gc.getImageDrawingPoint(myp)


            Dim dcList As New List(Of DrawCmd)
            Dim dc As New DrawCmd()
            dcList.Add(dc)

            dc.DrawType = "DL"
            dc.SmoothingMode = SmoothingMode
            dc.ForeColor = ForeColor
            dc.ArrowCap_Width = ArrowCap_Width / gc.fattoreScala
            dc.ArrowCap_Side = ArrowCap_Side

            For Each myp In points
                addPointToArray(dc.Points, gc.getImagePointF(myp))
            Next

            Return dcList

        End Function

        ''' <summary>
        ''' Appends the segment's two image points to the outline in the orientation that continues
        ''' from puntoDiPartenza, which is compared as an image point. If there is no start point,
        ''' or the first point already sits on it, the order is 0 then 1; otherwise the segment is
        ''' reversed so it runs from its other end. The "WhenDifferentFormLastPoint" helper is used
        ''' so the shared joint is not added twice.
        ''' </summary>
        Public Overrides Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)

            'la linea è sempre composta da 2 punti definiti (non son previsti punti aggiuntivi di raccordo)

            If IsNothing(puntoDiPartenza) OrElse (
               gc.getImagePoint(dc.points(0)).X = puntoDiPartenza.X AndAlso
               gc.getImagePoint(dc.points(0)).Y = puntoDiPartenza.Y) Then
                addPointToArray_WhenDifferentFormLastPoint(points, gc.getImagePoint(dc.points(0)))
                addPointToArray_WhenDifferentFormLastPoint(points, gc.getImagePoint(dc.points(1)))
            Else
                addPointToArray_WhenDifferentFormLastPoint(points, gc.getImagePoint(dc.points(1)))
                addPointToArray_WhenDifferentFormLastPoint(points, gc.getImagePoint(dc.points(0)))
            End If

        End Sub

    End Class

    Public Class commandDrawRectangle
        Inherits Elemento.CommandDraw

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        ''' <summary>
        ''' Treats points 0 and 1 as opposite corners and passes both, converted to image
        ''' coordinates, to a "DR" command with fill colour.
        ''' </summary>
        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim el As Elemento = parentElemento

            Dim myp As myPoint
            Dim pd1 As System.Drawing.PointF
            myp = points(0)
            pd1 = gc.getImagePointF(myp)
            Dim pd2 As PointF
            myp = points(1)
            pd2 = gc.getImagePointF(myp)

            Dim d As New DrawCmd
            d.DrawType = "DR"
            d.ForeColor = ForeColor
            d.BackColor = BackColor
            With d
                addPointToArray(.Points, pd1)
                addPointToArray(.Points, pd2)
            End With

            Return New List(Of DrawCmd) From {d}

        End Function

        ''' <summary>
        ''' Expands the two corners into the four rectangle vertices in ring order: corners (0,0)
        ''' and (10,5) give (0,0), (0,5), (10,5), (10,0), each converted to image coordinates.
        ''' </summary>
        Public Overrides Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)

            Dim myp01 As myPoint = dc.points(0)
            Dim myp02 As myPoint = dc.points(1)

            addPointToArray(points, gc.getImagePoint(myp01))
            addPointToArray(points, gc.getImagePoint(New myPoint(myp01.X, myp02.Y)))
            addPointToArray(points, gc.getImagePoint(myp02))
            addPointToArray(points, gc.getImagePoint(New myPoint(myp02.X, myp01.Y)))

        End Sub
    End Class

    Public Class commandDrawPolygon
        Inherits Elemento.CommandDraw

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        ''' <summary>
        ''' Emits a single "DP" command with every stored point; the SmoothingMode argument is not
        ''' used and "AntiAlias" is always set.
        ''' </summary>
        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim myp As myPoint
            Dim pf As System.Drawing.PointF

            Dim dCmdList As New List(Of DrawCmd)

            Dim d As New DrawCmd
            dCmdList.Add(d)

            d.DrawType = "DP"
            d.ForeColor = ForeColor
            d.BackColor = BackColor
            d.SmoothingMode = "AntiAlias"
            For Each myp In points
                pf = gc.getImagePointF(myp)
                addPointToArray(d.Points, pf)
            Next

            Return dCmdList

        End Function

        ''' <summary>
        ''' Adds every point of dc in stored order, with no reordering and no removal of duplicates
        ''' at the joint.
        ''' </summary>
        Public Overrides Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)

            'elemento potenzialmente complesso 

            For Each myp As myPoint In dc.points
                addPointToArray(points, gc.getImagePoint(myp))
            Next

        End Sub

    End Class

    Public Class commandDrawQuota
        Inherits Elemento.CommandDraw

        Public testo As String

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        ''' <summary>
        ''' Builds two commands for a dimension: a "DL" arrow line between the two points and a "DS"
        ''' text label. Font size is the larger image side divided by 40 (an 800 by 600 image gives
        ''' 20) and the arrow cap width is that size divided by 1.5, about 13.3.
        ''' </summary>
        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim el As Elemento = parentElemento

            Dim myp As myPoint
            Dim p1, p2 As Point

            myp = points(0)
            p1 = gc.getImageDrawingPoint(myp)
            myp = points(1)
            p2 = gc.getImageDrawingPoint(myp)

            Dim lato As Integer = gc.Width
            If gc.High > lato Then lato = gc.High
            Dim fontSize As Integer = lato / 40

            Dim dcList As New List(Of DrawCmd)

            'linea di direzione della quota
            Dim dc As New DrawCmd
            dcList.Add(dc)
            dc.DrawType = "DL"
            dc.ForeColor = ForeColor
            dc.ArrowCap_Width = fontSize / 1.5

            addPointToArray(dc.Points, gc.getImagePointF(Me.points(0)))
            addPointToArray(dc.Points, gc.getImagePointF(Me.points(1)))

            'riquadro nome della quota
            dc = New DrawCmd()
            dcList.Add(dc)

            dc.DrawType = "DS"
            dc.Text = testo
            dc.TextDirection = "V"
            dc.FontSize = fontSize
            dc.ForeColor = ForeColor

            Dim pv, ph As PointF

            ' Horizontal or vertical is decided on the rounded image points; any difference in Y,
            ' however small, makes the label vertical. The first label point is shifted by 1.6
            ' font sizes, above the line when horizontal and to its left when vertical; with font
            ' size 20 that is 32 pixels.
            If p1.Y = p2.Y Then
                'quota orizzontale
                dc.TextDirection = "O"
                pv = New PointF
                pv.X = p1.X
                pv.Y = p1.Y - fontSize * 1.6
                ph = New PointF
                ph.X = p2.X
                ph.Y = p2.Y
            Else
                'quota verticale
                dc.TextDirection = "V"
                pv = New PointF
                pv.X = p1.X - fontSize * 1.6
                pv.Y = p1.Y
                ph = New PointF
                ph.X = p2.X
                ph.Y = p2.Y
            End If

            addPointToArray(dc.Points, pv)
            addPointToArray(dc.Points, ph)

            Return dcList

        End Function

        Public Overrides Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)
            'non è previsto che venga chiamata
        End Sub

    End Class

    Public Class commandDrawTesto
        Inherits Elemento.CommandDraw

        Public testo As String
        Public position As PositionEnum

        Public Enum PositionEnum As Integer

            TOP
            BOTTOM
            INSIDE

        End Enum

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        ''' <summary>
        ''' Emits one horizontal "DS" text command. Font size uses the smaller image side divided by
        ''' 30, so 800 by 600 gives 20; the points depend on position, and TOP adds no points at
        ''' all.
        ''' </summary>
        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim el As Elemento = parentElemento

            Dim dcList As New List(Of DrawCmd)

            Dim lato As Integer = gc.Width
            If gc.High < lato Then lato = gc.High
            Dim fontSize As Integer = lato / 30

            Dim dc As DrawCmd
            Dim ph As PointF

            dc = New DrawCmd()
            dcList.Add(dc)
            dc.DrawType = "DS"
            dc.Text = testo
            dc.TextDirection = "O"
            dc.FontSize = fontSize
            dc.ForeColor = ForeColor

            ' BOTTOM ignores the command's own points and passes two values taken from the
            ' coordinate manager: the bitmap origin P0bitmap, then the width less both side
            ' margins paired with the bottom margin.
            If Me.position = PositionEnum.BOTTOM Then
                ph = New PointF
                ph.X = gc.P0bitmap.X
                ph.Y = gc.P0bitmap.Y
                addPointToArray(dc.Points, ph)

                ph = New PointF
                ph.X = gc.Width - gc.MargineSx - gc.MargineDx
                ph.Y = gc.MargineInf
                addPointToArray(dc.Points, ph)

                Return dcList
            End If

            ' INSIDE places the text at the midpoint of the two image points, raised by 1.6 font
            ' sizes; for points (100,200) and (300,200) and font size 20 this is (200,168).
            If Me.position = PositionEnum.INSIDE Then
                Dim p1 As myPoint = Me.points(0)
                Dim dp1 As Drawing.Point = gc.getImageDrawingPoint(p1)
                Dim p2 As myPoint = Me.points(1)
                Dim dp2 As Drawing.Point = gc.getImageDrawingPoint(p2)

                ph = New PointF
                ph.X = (dp1.X + dp2.X) / 2
                ph.Y = (dp1.Y + dp2.Y) / 2 - fontSize * 1.6
                addPointToArray(dc.Points, ph)
            End If


            Return dcList

        End Function

        Public Overrides Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)
            'non è previsto che venga chiamata
        End Sub

    End Class

    Public Class commandDrawArco
        Inherits Elemento.CommandDraw

        ''' <summary>
        ''' Set only by setBordoCerchio_by_Centro; it makes drawing and sampling use a full 0 to 360
        ''' degree sweep instead of angles derived from the end points.
        ''' </summary>
        Private _isCerchio As Boolean = False
        Friend puntoCentroReale As myPoint
        Public puntoInizioReale As myPoint
        Public puntoFineReale As myPoint
        Public direzioneDiPercorrenza As utility.DirezioneDiPercorrenzaENUM

        Public Sub New(ByVal el As Elemento)
            MyBase.New(el)
        End Sub

        Public Function getRaggio(ByVal gc As GestoreCoordinateSER) As Decimal
            getRaggio = gc.getLength(getRaggioReale)
        End Function

        ''' <summary>
        ''' Radius is the distance from the centre to the start point, so the centre and start point
        ''' must be set first; the end point is not checked against it.
        ''' </summary>
        Public Function getRaggioReale() As Double
            getRaggioReale = Math.Sqrt(CDec((puntoInizioReale.X - puntoCentroReale.X) ^ 2 + (puntoInizioReale.Y - puntoCentroReale.Y) ^ 2))
        End Function

        ''' <summary>
        ''' Arc whose centre is taken at the midpoint of the two ends in X and at the start point's
        ''' Y, which makes a half circle when both ends share a Y value: ends (0,0) and (100,0) give
        ''' centre (50,0) and radius 50. The two ends are also added to points, feeding getEstremi
        ''' and getInfoGeometriche.
        ''' </summary>
        Public Sub setArcoRegolare_by_PuntiEstremi(ByVal puntoInizioReale As myPoint, ByVal puntoFineReale As myPoint)

            Me.puntoInizioReale = puntoInizioReale
            Me.puntoFineReale = puntoFineReale
            puntoCentroReale = New myPoint((puntoInizioReale.X + puntoFineReale.X) / 2, puntoInizioReale.Y)

            points.Add(puntoInizioReale)
            points.Add(puntoFineReale)

        End Sub

        ''' <summary>
        ''' Sets start, centre and direction only; the end point and the points list are left
        ''' untouched, so getEstremi on such an arc sees no points and returns a zero box.
        ''' </summary>
        Friend Sub setBordoArcoRegolare_by_CentroEPunto(puntoInizioReale As myPoint, puntoCentroReale As myPoint, direzioneDiPercorrenza As utility.DirezioneDiPercorrenzaENUM)

            Me.puntoInizioReale = puntoInizioReale
            Me.puntoCentroReale = puntoCentroReale
            Me.direzioneDiPercorrenza = direzioneDiPercorrenza

        End Sub

        ''' <summary>
        ''' Describes a full circle: start and end are the same point, one radius to the right of
        ''' the centre, direction is clockwise, and no points are added to the list.
        ''' </summary>
        Friend Sub setBordoCerchio_by_Centro(puntoCentroReale As myPoint, raggio As Decimal)

            Me.puntoCentroReale = puntoCentroReale
            Dim tmpPuntoEstremo As myPoint = puntoCentroReale.GetClone
            tmpPuntoEstremo.X += raggio

            'CERCHIO
            puntoInizioReale = tmpPuntoEstremo
            puntoFineReale = tmpPuntoEstremo
            direzioneDiPercorrenza = utility.DirezioneDiPercorrenzaENUM.SensoOrario
            _isCerchio = True

        End Sub

        ''' <summary>
        ''' Arc through two ends with rise freccia above the start point. altVera is the radius of
        ''' the circle through a chord of width lar with that rise, f/2 + lar²/(8f); for width 100
        ''' and rise 20 it is 10 + 62.5 = 72.5, so the centre sits 52.5 below the start Y and the
        ''' top of the arc is 20 above it. A freccia of 0 divides by zero and throws.
        ''' </summary>
        Public Sub setArcoRibassato_by_PuntiEstremi(ByVal puntoInizio As myPoint, ByVal puntoFinale As myPoint, ByVal freccia As Decimal)

            Me.puntoInizioReale = puntoInizio
            Me.puntoFineReale = puntoFinale

            'calcolo preventivo
            Dim lar As Decimal = puntoFinale.X - puntoInizio.X
            Dim altVera As Decimal = freccia / 2 + (lar * lar) / (8 * freccia)

            puntoCentroReale = New myPoint((puntoInizioReale.X + puntoFineReale.X) / 2, puntoInizioReale.Y + freccia - altVera)

            points.Add(puntoInizioReale)
            points.Add(puntoFineReale)

        End Sub

        ''' <summary>
        ''' Produces one "DA" command: the square that bounds the full circle in image coordinates
        ''' plus start and sweep angles in degrees. The radius is converted to image units and kept
        ''' at least 1 pixel, so tiny arcs remain visible.
        ''' </summary>
        Public Overrides Function GetDrawingCommands(ByVal gc As GestoreCoordinateSER, Optional ByVal SmoothingMode As String = Nothing) As List(Of DrawCmd)

            Dim dcList As New List(Of DrawCmd)

            Try

                Dim DesPoint As Point = gc.getImageDrawingPoint(Me.puntoCentroReale)


                Dim pi, pf As Drawing.Point
                Dim Desr As Integer = CInt(getRaggio(gc))
                If Desr < 1 Then
                    Desr = 1
                End If

                Dim AngoloApertura As Decimal
                Dim AngoloInizio As Decimal

                ' For a non-circle the angles come from the image points; a start or end point
                ' that coincides with the centre gives angle 0 instead of calling the helper. The
                ' start angle is stored as 360 minus the start direction and the sweep is negated.
                If _isCerchio Then
                    AngoloInizio = 0
                    AngoloApertura = 360
                Else
                    pi = gc.getImageDrawingPoint(Me.puntoInizioReale)
                    pf = gc.getImageDrawingPoint(Me.puntoFineReale)

                    Dim AltroAngolo1 As Decimal
                    If DesPoint.X = pi.X AndAlso
                       DesPoint.Y = pi.Y Then
                        AltroAngolo1 = 0
                    Else
                        AltroAngolo1 = utility.getAngoloRettaPassantePerDuePunti_CoordReali(DesPoint.X, DesPoint.Y, pi.X, pi.Y) * 180 / Math.PI
                    End If

                    Dim AltroAngolo2 As Decimal
                    If DesPoint.X = pf.X AndAlso
                       DesPoint.Y = pf.Y Then
                        AltroAngolo2 = 0
                    Else
                        AltroAngolo2 = utility.getAngoloRettaPassantePerDuePunti_CoordReali(DesPoint.X, DesPoint.Y, pf.X, pf.Y) * 180 / Math.PI
                    End If

                    AngoloInizio = 360 - AltroAngolo1
                    AngoloApertura = -utility.getAngoloApertura_MisuratoInGRADI(AltroAngolo1, AltroAngolo2, direzioneDiPercorrenza)

                End If

                Dim dc As New DrawCmd

                dc.DrawType = "DA"
                dc.ForeColor = ForeColor
                dc.BackColor = BackColor

                dc.ArcStartAngle = AngoloInizio
                dc.ArcSweepAngle = AngoloApertura

                ' Bounding square of the circle: centre (200,150) with radius 50 gives corners
                ' (150,100) and (250,200).
                Dim pd1 As New PointF
                pd1.X = DesPoint.X - Desr
                pd1.Y = DesPoint.Y - Desr

                Dim pd2 As New PointF
                pd2.X = pd1.X + Desr * 2
                pd2.Y = pd1.Y + Desr * 2

                addPointToArray(dc.Points, pd1)
                addPointToArray(dc.Points, pd2)

                dcList.Add(dc)

            Catch ex As Exception

                Throw ex

            End Try

            Return dcList

        End Function

        ''' <summary>
        ''' Samples the arc in real coordinates through AddRealPointsToList and converts each sample
        ''' to an image point; the samples come from this instance, while dc is not used to pick the
        ''' geometry.
        ''' </summary>
        Public Overrides Sub addImagePointsToList(ByRef points() As myPoint, ByVal dc As CommandDraw, ByVal puntoDiPartenza As myPoint, ByVal gc As GestoreCoordinateSER)

            'elemento potenzialmente complesso 

            Dim realPoints() As myPoint = Nothing
            AddRealPointsToList(realPoints)
            Dim el As Elemento = dc.parentElemento
            For Each myp As myPoint In realPoints
                addPointToArray(points, gc.getImagePoint(myp))
            Next

        End Sub

        ''' <summary>
        ''' Approximates the arc by points every 2.25 degrees, moving in the sign of the sweep from
        ''' the start angle to start plus sweep, with the exact start and end points added at the
        ''' ends. For a 0 to 90 degree sweep this gives the start, 40 samples from 2.25 to 90, then
        ''' the end, so when the sweep is a multiple of 2.25 the last sample coincides with the end
        ''' point.
        ''' </summary>
        Public Sub AddRealPointsToList(ByRef points() As myPoint)

            Try

                Dim puntoInizio As myPoint = Nothing
                Dim puntoFine As myPoint = Nothing

                Dim puntoCentro As New myPoint
                puntoCentro = puntoCentroReale
                Dim angoloApertura As Decimal
                Dim angoloInizio As Decimal
                Dim angoloFine As Decimal

                ' For a circle the start and end stay Nothing, so only the samples from 2.25 up to
                ' 360 degrees are added, 160 points in all.
                If _isCerchio Then
                    'CERCHIO
                    angoloInizio = 0
                    angoloApertura = 360
                    angoloFine = 360

                Else

                    puntoInizio = puntoInizioReale
                    puntoFine = puntoFineReale
                    angoloInizio = utility.getAngoloRettaPassantePerDuePunti_CoordReali(puntoCentro.X, puntoCentro.Y, puntoInizio.X, puntoInizio.Y) * 180.0 / Math.PI
                    angoloFine = utility.getAngoloRettaPassantePerDuePunti_CoordReali(puntoCentro.X, puntoCentro.Y, puntoFine.X, puntoFine.Y) * 180.0 / Math.PI
                    angoloApertura = utility.getAngoloApertura_MisuratoInGRADI(angoloInizio, angoloFine, direzioneDiPercorrenza)

                End If

                'aggiungo sempre il primo
                If Not IsNothing(puntoInizio) Then
                    addPointToArray(points, puntoInizio)
                End If

                Dim angoloCorrente As Decimal
                Dim stepArco As Decimal
                If angoloApertura > 0 Then
                    stepArco = 2.25
                Else
                    stepArco = -2.25
                End If

                angoloCorrente = angoloInizio
                angoloFine = angoloInizio + angoloApertura
                Dim Desr As Decimal = getRaggioReale()

                While True

                    angoloCorrente += stepArco

                    If stepArco > 0 Then
                        If angoloCorrente > angoloFine Then Exit While
                    Else
                        If angoloCorrente < angoloFine Then Exit While
                    End If

                    Dim p1 As New myPoint
                    p1.X = CDec(puntoCentro.X + Math.Cos(angoloCorrente / 180 * Math.PI) * Desr)
                    p1.Y = CDec(puntoCentro.Y + Math.Sin(angoloCorrente / 180 * Math.PI) * Desr)
                    addPointToArray(points, p1)

                End While

                'aggiungo sempre il punto finale (se il punto esiste)
                If Not IsNothing(puntoFine) Then
                    addPointToArray(points, puntoFine)
                End If

            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Bounds of the stored end points, widened upward to centre Y plus radius when the arc
        ''' passes the 90 degree direction. Only the top is widened; the other bounds remain those
        ''' of the end points.
        ''' </summary>
        Public Overrides Function getEstremi() As Estremi

            Dim est As New Estremi

            With est

                ' Arcs built without adding points (circles and centre-based arcs) get a box of
                ' zeros, including the left and right top values, which are set only on this path.
                If points.Count = 0 Then
                    'metto tutti i valori a 0 (ad esempio un cerchio è composto da coordinate con raggio 0 e gradi 0-360)
                    est.XMin = 0
                    est.XMax = 0
                    est.YMin = 0
                    est.YMax = 0
                    est.YMax_a_SX = 0
                    est.YMax_a_DX = 0
                    Return est
                End If

                For Each p As myPoint In points

                    If Not .XMin.HasValue OrElse .XMin.Value > p.X Then
                        .XMin = p.X
                    End If

                    If Not .XMax.HasValue OrElse .XMax.Value < p.X Then
                        .XMax = p.X
                    End If

                    If Not .YMin.HasValue OrElse .YMin.Value > p.Y Then
                        .YMin = p.Y
                    End If

                    If Not .YMax.HasValue OrElse .YMax.Value < p.Y Then
                        .YMax = p.Y
                    End If

                Next

            End With

            Dim anglo_Inz As Decimal = getAngoloRettaPassantePerDuePunti_CoordReali(puntoCentroReale.X, puntoCentroReale.Y, puntoInizioReale.X, puntoInizioReale.Y) * 180.0 / Math.PI
            Dim anglo_Fin As Decimal = getAngoloRettaPassantePerDuePunti_CoordReali(puntoCentroReale.X, puntoCentroReale.Y, puntoFineReale.X, puntoFineReale.Y) * 180.0 / Math.PI

            ' The two angles are sorted before the test, so the check ignores
            ' direzioneDiPercorrenza: ends at 0 and 180 degrees always count as crossing 90 and
            ' set YMax, for example to 50 for centre (50,0) and radius 50.
            If anglo_Inz > anglo_Fin Then
                Dim tmp As Decimal = anglo_Inz
                anglo_Inz = anglo_Fin
                anglo_Fin = tmp
            End If

            If anglo_Inz < 90 And anglo_Fin > 90 Then
                est.YMax = puntoCentroReale.Y + getRaggioReale()
            End If

            Return est

        End Function

    End Class

End Class
