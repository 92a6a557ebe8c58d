' Models a closed outline as an ordered list of vertices, where edge i runs from vertex i to the
' next vertex and the last vertex wraps back to the first. Each Vertice holds a TrattoDiBordo that
' makes its outgoing edge either straight or a circular arc, and it reaches its neighbours through
' the owning Bordo, which addVertice sets. Most queries start from an Estremi built by one of the
' two extents methods and then label edges as SX, DX, SUP or INF. They also measure edges, area
' and perimeter, or derive the long and short dimensions of an element. Rotation and translation
' are applied to copies made by getClone, so callers keep the original points.
Option Explicit On
Imports Newtonsoft.Json

Public Class Bordo
#Region "PUBBLICO"
    Public nome As String
    ''' <summary>
    ''' Order matters: edge i is the segment or arc from vertices(i) to vertices(i+1), wrapping at
    ''' the end, so every index-based method depends on insertion order.
    ''' </summary>
    Private vertici As List(Of Vertice)
    ''' <summary>
    ''' Shared by reference with every clone made by getClone; hasBordoInclinato reads the data
    ''' manager from it to get its tolerance, and passes Nothing when this is Nothing.
    ''' </summary>
    Private _serPrincipale As StrutturaSerramento

#Region "COSTANTI TIPI DI BORDO"
    Friend Const BORDO_INT As String = "BORDO_INT"
    Friend Const BORDO_EST As String = "BORDO_EST"
    Friend Const BORDO_RIF_ET As String = "BORDO_RIF_ET"
    Friend Const BORDO_ETM As String = "BORDO_ETM"
#End Region


    ''' <summary>
    ''' The vertex list starts empty; extents, length and position queries need vertices added
    ''' through addVertice first.
    ''' </summary>
    Sub New(ByVal serPrincipale As StrutturaSerramento)
        vertici = New List(Of Vertice)
        _serPrincipale = serPrincipale
    End Sub

    Friend Function getSerPrincipale() As StrutturaSerramento
        Return _serPrincipale
    End Function

#Region "GESTIONE VERTICI"
    ''' <summary>
    ''' The returned vertex is not attached to any Bordo: until it is passed to addVertice, its
    ''' getVerticeSuccessivo has no parent to ask.
    ''' </summary>
    Public Function getNewVertice() As Vertice
        Dim vertice As New Vertice()
        Return vertice
    End Function

    ''' <summary>
    ''' No wrap-around here: an index outside 0..Count-1, including the -1 returned by the search
    ''' methods, throws from List.Item.
    ''' </summary>
    Public Function getVertice(ByVal indice As Integer) As Vertice
        Return vertici.Item(indice)
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty outline instead of throwing, unlike getVertice.
    ''' </summary>
    Public Function GetUltimoVertice() As Vertice
        If vertici.Count = 0 Then
            Return Nothing
        Else
            Return vertici.Item(vertici.Count - 1)
        End If
    End Function

    ''' <summary>
    ''' Setting the parent before adding is what lets the vertex and its TrattoDiBordo find the next
    ''' vertex later, through getVerticeSuccessivo.
    ''' </summary>
    Public Sub addVertice(ByVal v As Vertice)
        v.setParent(Me)
        vertici.Add(v)
    End Sub

    ''' <summary>
    ''' Maps a side label to the index of the edge that starts at it; a numeric string is used
    ''' directly as the index, so getIndiceDelLato_by_Posizione("2") returns 2 without checking that
    ''' edge 2 exists.
    ''' </summary>
    Public Function getIndiceDelLato_by_Posizione(ByVal posizione As String) As Integer
        Dim indiceLato As Integer
        ' With Option Strict off, the numeric string is converted implicitly to Integer on the
        ' next line.
        If utility.IsNumeric(posizione) Then
            indiceLato = posizione
        Else
            ' Extents come from vertex points only, so the top of an arc does not move YMax_a_SX
            ' or YMax_a_DX used by the SUP search.
            Dim estremi As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            Select Case posizione
                Case "SX"
                    indiceLato = cercaLato_VERTICALE_by_QuotaX(estremi.XMin.Value)
                    Return indiceLato
                Case "SUP"
                    indiceLato = cercaLato_SUPERIORE_by_Estremi(estremi)
                    Return indiceLato
                Case "DX"
                    indiceLato = cercaLato_VERTICALE_by_QuotaX(estremi.XMax.Value)
                    Return indiceLato
                Case "INF"
                    indiceLato = cercaLato_INFERIORE_by_QuotaY(estremi.YMin.Value)
                    Return indiceLato
                ' An unknown label gives -1, the same value the cercaLato helpers return when no
                ' edge matches, so callers must check for -1 before calling getVertice.
                Case Else
                    Return -1
            End Select
        End If
        Return indiceLato
    End Function
    ''' <summary>
    ''' Averages the coordinates of the edge's two ends, e.g. (0,0) to (1000,2000) gives (500,1000);
    ''' arc edges are rejected first because their midpoint is not on the chord.
    ''' </summary>
    Public Function getPuntoMedioDelLato(ByVal latoIndex As Integer) As myPoint
        If Not (TypeOf getVertice(latoIndex).TrattoDiBordo Is TrattoDiBordo_Retto) Then
            Throw New Exception("getPuntoMedioDelLato() non è ancora implementata per i tratti di bordo arcuati!!!")
        End If
        Dim puntoInizio As myPoint = Me.getVertice(latoIndex).punto
        Dim puntoFine As myPoint = getVerticeSuccessivo(latoIndex).punto
        Return New myPoint((puntoInizio.X + puntoFine.X) / 2, (puntoInizio.Y + puntoFine.Y) / 2)
    End Function
    ''' <summary>
    ''' Returns the first edge whose two ends both lie at quotaY (compared through isEqual), i.e. a
    ''' horizontal edge at that height; -1 when none exists.
    ''' </summary>
    Private Function cercaLato_INFERIORE_by_QuotaY(ByVal quotaY As Decimal) As Integer
        For i = 0 To getNumeroDiVertici() - 1
            If isEqual(getVertice(i).punto.Y, quotaY) AndAlso isEqual(getVerticeSuccessivo(i).punto.Y, quotaY) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Returns the first edge whose start and end share quotaX, i.e. a vertical edge on that
    ''' column; -1 when none exists.
    ''' </summary>
    Private Function cercaLato_VERTICALE_by_QuotaX(ByVal quotaX As Decimal) As Integer
        For i = 0 To getNumeroDiVertici() - 1
            If isEqual(getVertice(i).punto.X, quotaX) AndAlso isEqual(getVerticeSuccessivo(i).punto.X, quotaX) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Direction-sensitive: an edge matches only when it starts at height YMax_a_SX and ends at
    ''' YMax_a_DX. An edge running from the right corner to the left corner is matched only when
    ''' both heights are equal.
    ''' </summary>
    Private Function cercaLato_SUPERIORE_by_Estremi(ByVal estremi As Estremi) As Integer
        For i = 0 To getNumeroDiVertici() - 1
            If isEqual(getVertice(i).punto.Y, estremi.YMax_a_SX.Value) AndAlso isEqual(getVerticeSuccessivo(i).punto.Y, estremi.YMax_a_DX.Value) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Inverse of getIndiceDelLato_by_Posizione: arcs and slanted edges that are not the top edge
    ''' come back as the index string, which that method turns back into the same index.
    ''' </summary>
    Friend Function getPosizione_by_IndiceDelLato(ByVal indiceLato As Integer) As String
        If Not (TypeOf getVertice(indiceLato).TrattoDiBordo Is TrattoDiBordo_Retto) Then
            Return indiceLato.ToString
        End If
        Dim pI As myPoint = getVertice(indiceLato).punto
        Dim pF As myPoint = getVerticeSuccessivo(indiceLato).punto
        ' Any vertical edge not on the XMin column is labelled DX, even one in the middle of a
        ' non-rectangular outline; horizontal edges follow the same rule with YMin and INF/SUP.
        If isEqual(pI.X, pF.X) Then
            If isEqual(pI.X, getEstremiDeiVertici_IgnoraBordoArcuato().XMin.Value) Then
                Return "SX"
            Else
                Return "DX"
            End If
        ElseIf isEqual(pI.Y, pF.Y) Then
            If isEqual(pI.Y, getEstremiDeiVertici_IgnoraBordoArcuato().YMin.Value) Then
                Return "INF"
            Else
                Return "SUP"
            End If
        Else
            ' For a slanted edge, SUP requires its ends to sit at the highest left and right
            ' vertex heights in either order. For example, in (0,0),(1000,0),(1000,2500),(0,2000)
            ' edge 2 matches with 2500 and 2000.
            Dim estremi As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            If (isEqual(pI.Y, estremi.YMax_a_SX.Value) AndAlso isEqual(pF.Y, estremi.YMax_a_DX.Value)) OrElse _
               (isEqual(pI.Y, estremi.YMax_a_DX.Value) AndAlso isEqual(pF.Y, estremi.YMax_a_SX.Value)) Then
                Return "SUP"
            Else
                Return indiceLato.ToString
            End If
        End If
    End Function
    ''' <summary>
    ''' Labels each of exactly four edges by where it touches the bottom edge, so st(i) describes
    ''' edge i from vertex i to the next vertex.
    ''' </summary>
    Friend Function getPosizioneDeiLati() As String()
        If vertici.Count <> 4 Then
            Throw New Exception("Errore in 'Bordo.getPosizioneDeiLati()': funzione non ancora supportata per poligoni con numero lati <> 4 !")
        End If
        Dim estremi As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
        Dim st(3) As String
        'cerco il lato inferiore:N.B. L'INFERIORE E' SEMPRE COMPLETO!!!
        Dim pInferioreSX As myPoint = Nothing
        Dim pInferioreDX As myPoint = Nothing
        ' If more than one edge lies at YMin, the last one found wins; the two ends are ordered by
        ' X so SX and DX do not depend on winding.
        For i = 0 To vertici.Count - 1
            Dim v1 As Vertice = getVertice(i)
            Dim pI As myPoint = v1.punto
            Dim pF As myPoint = getVerticeSuccessivo(i).punto
            If isEqual(estremi.YMin.Value, pI.Y) AndAlso isEqual(estremi.YMin.Value, pF.Y) Then
                If pI.X < pF.X Then
                    pInferioreSX = pI
                    pInferioreDX = pF
                Else
                    pInferioreSX = pF
                    pInferioreDX = pI
                End If
            End If
        Next
        ' Without a horizontal edge at the lowest height there is no reference for SX and DX, so
        ' the labelling cannot proceed.
        If IsNothing(pInferioreSX) Then
            Throw New Exception("Errore in 'Bordo.getPosizioneDeiLati()': funzione non ancora supportata per poligoni 'atipici' !")
        End If
        ' Trace for (0,0),(1000,0),(1000,2000),(0,2000): edge 0 is INF, edge 1 touches (1000,0)
        ' and is DX, edge 2 touches neither bottom corner and is SUP, and edge 3 touches (0,0) and
        ' is SX.
        For i = 0 To vertici.Count - 1
            Dim v1 As Vertice = getVertice(i)
            Dim pI As myPoint = v1.punto
            Dim v2 As Vertice = getVerticeSuccessivo(i)
            Dim pF As myPoint = v2.punto
            If pI.Equals(pInferioreSX) AndAlso pF.Equals(pInferioreDX) Then
                st(i) = "INF"
            ElseIf pI.Equals(pInferioreDX) AndAlso pF.Equals(pInferioreSX) Then
                st(i) = "INF"

            ElseIf pI.Equals(pInferioreSX) OrElse pF.Equals(pInferioreSX) Then
                st(i) = "SX"
            ElseIf pI.Equals(pInferioreDX) OrElse pF.Equals(pInferioreDX) Then
                st(i) = "DX"
            Else
                st(i) = "SUP"
            End If
        Next
        Return st
    End Function
    Public Function getNumeroDiVertici() As Integer
        Return vertici.Count
    End Function
#End Region


#Region "GESTIONE BORDO"
    ''' <summary>
    ''' Vertices are copied one by one and re-attached through addVertice, so cloned vertices and
    ''' their TrattoDiBordo point at the new Bordo, while _serPrincipale stays shared.
    ''' </summary>
    Public Function getClone() As Bordo
        Dim nuovoBordo As New Bordo(_serPrincipale)
        For Each v As Vertice In vertici
            nuovoBordo.addVertice(v.getClone)
        Next
        nuovoBordo.nome = nome
        Return nuovoBordo
    End Function

    ''' <summary>
    ''' Wraps through getIndicePrecedente, so index 0 yields the last vertex.
    ''' </summary>
    Public Function getVerticePrecedente(ByVal indice As Integer) As Vertice
        Return vertici.Item(getIndicePrecedente(indice))
    End Function

    Public Function getVerticeSuccessivo(ByVal indice As Integer) As Vertice
        Return vertici.Item(getIndiceSuccessivo(indice))
    End Function
    ''' <summary>
    ''' Vertice does not override Equals here, so this looks for the same instance, not a coincident
    ''' point; a vertex from another Bordo, such as one of a clone, gives Nothing.
    ''' </summary>
    Public Function getVerticeSuccessivo(ByVal v As Vertice) As Vertice
        For i = 0 To vertici.Count - 1
            If Me.getVertice(i).Equals(v) Then
                Return getVerticeSuccessivo(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Index 0 wraps to Count-1. On an empty list this returns -1, and the caller's List.Item then
    ''' throws.
    ''' </summary>
    Public Function getIndicePrecedente(ByVal indice As Integer) As Integer
        If indice = 0 Then
            Return vertici.Count - 1
        Else
            Return indice - 1
        End If
    End Function
    ''' <summary>
    ''' With 4 vertices, 3 wraps to 0 and 1 gives 2; with a single vertex, index 0 is its own
    ''' successor.
    ''' </summary>
    Public Function getIndiceSuccessivo(ByVal indice As Integer) As Integer
        If indice = vertici.Count - 1 Then
            Return 0
        Else
            Return indice + 1
        End If
    End Function


    ''' <summary>
    ''' Like getEstremiDeiVertici_IgnoraBordoArcuato, but an arc edge may raise the Y used for its
    ''' start vertex to the arc's top point, so YMin and YMax can cover a rounded top.
    ''' </summary>
    Public Function getEstremi_ConAnalisiDeiBordi() As Estremi
        Dim e As New Estremi
        For Each v As Vertice In vertici
            Dim quotaX As Decimal = v.punto.X
            Dim quotaY As Decimal = v.punto.Y
            ' Only the Y of the arc is considered; XMin and XMax still come from vertex points
            ' alone.
            If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                Dim trattoArco As TrattoDiBordo_Arco = v.TrattoDiBordo
                Dim puntoSuccessivo As myPoint = v.getVerticeSuccessivo.punto
                Dim puntoApice As myPoint = trattoArco.getPuntoApice
                ' The apex counts only when its X lies strictly between the start and next vertex
                ' X, which needs the start to be left of the next vertex, and only when it is
                ' higher than the start.
                If puntoApice.X > quotaX AndAlso _
                    puntoApice.X < puntoSuccessivo.X AndAlso _
                        puntoApice.Y > quotaY Then
                    quotaY = puntoApice.Y
                End If
            End If
            With e
                If Not .XMin.HasValue OrElse .XMin.Value > quotaX Then
                    .XMin = quotaX
                End If
                If Not .XMax.HasValue OrElse .XMax.Value < quotaX Then
                    .XMax = quotaX
                End If
                If Not .YMin.HasValue OrElse .YMin.Value > quotaY Then
                    .YMin = quotaY
                End If
                If Not .YMax.HasValue OrElse .YMax.Value < quotaY Then
                    .YMax = quotaY
                End If
            End With
        Next
        ' YMax_a_SX and YMax_a_DX are the highest vertex heights on the XMin and XMax columns,
        ' taken from vertex points, not from the arc apex. If XMin equals XMax, only YMax_a_SX is
        ' filled because of the ElseIf.
        For Each p As myPoint In (From i In vertici Select i.punto)
            If isEqual(p.X, e.XMin.Value) Then
                If Not e.YMax_a_SX.HasValue OrElse e.YMax_a_SX.Value < p.Y Then
                    e.YMax_a_SX = p.Y
                End If
            ElseIf isEqual(p.X, e.XMax.Value) Then
                If Not e.YMax_a_DX.HasValue OrElse e.YMax_a_DX.Value < p.Y Then
                    e.YMax_a_DX = p.Y
                End If
            End If
        Next
        Return e
    End Function

    ''' <summary>
    ''' Bounds of the vertex points alone, ignoring any bulge of arc edges; on an empty outline
    ''' every field stays without a value, and callers that read .Value then throw.
    ''' </summary>
    Public Function getEstremiDeiVertici_IgnoraBordoArcuato() As Estremi
        Dim e As New Estremi
        For Each p As myPoint In (From i In vertici Select i.punto)
            With e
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
            End With
        Next
        ' Second pass over the same points, needed because the XMin and XMax columns are only
        ' known after the first pass; for a trapezoid with left top 2000 and right top 2500 it
        ' gives YMax_a_SX 2000 and YMax_a_DX 2500.
        For Each p As myPoint In (From i In vertici Select i.punto)
            If isEqual(p.X, e.XMin.Value) Then
                If Not e.YMax_a_SX.HasValue OrElse e.YMax_a_SX.Value < p.Y Then
                    e.YMax_a_SX = p.Y
                End If
            ElseIf isEqual(p.X, e.XMax.Value) Then
                If Not e.YMax_a_DX.HasValue OrElse e.YMax_a_DX.Value < p.Y Then
                    e.YMax_a_DX = p.Y
                End If
            End If
        Next
        Return e
    End Function

    ''' <summary>
    ''' Width of the vertex bounding box; throws when there are no vertices and the extents are
    ''' therefore unset.
    ''' </summary>
    Public Function getLarghezza() As Decimal
        Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
        If e.XMin.HasValue AndAlso e.XMax.HasValue Then
            Return e.XMax.Value - e.XMin.Value
        Else
            Throw New Exception("Impossibile calcolare la larghezza del bordo: dimensioni non definite!")
        End If
    End Function

    ''' <summary>
    ''' Height of the vertex bounding box, so an arc rising above its vertices is not included;
    ''' getHMax uses the arc-aware extents instead.
    ''' </summary>
    Public Function getAltezza() As Decimal
        Dim ext As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
        If ext.YMin.HasValue AndAlso ext.YMax.HasValue Then
            Return ext.YMax.Value - ext.YMin.Value
        Else
            Throw New Exception("Impossibile calcolare l'altezza del bordo: dimensioni non definite!")
        End If
    End Function

    ''' <summary>
    ''' True as soon as any vertex carries an arc edge.
    ''' </summary>
    Public Function hasBordoArcuato() As Boolean
        For Each v As Vertice In vertici
            If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only the first arc edge decides: it counts when the arc's centre, its real start point and
    ''' the next vertex all sit at the same height, so both ends of the arc are level with the
    ''' centre.
    ''' </summary>
    Public Function hasBordoConArcoRegolareCompleto() As Boolean
        For i = 0 To vertici.Count - 1
            Dim v As Vertice = vertici(i)
            If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                Dim t As TrattoDiBordo_Arco = v.TrattoDiBordo
                If Not isEqual(t.puntoCentroReale.Y, t.puntoInizioReale.Y) Then
                    Return False
                End If
                If Not isEqual(t.puntoCentroReale.Y, getVerticeSuccessivo(i).punto.Y) Then
                    Return False
                End If
                ' Any arc edges after the first are never examined.
                Return True 'per ora solo questo caso ricopre arco regolare e completo
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Weaker check than the previous method: the first arc edge only needs its real start point
    ''' level with the next vertex, whatever the height of the centre.
    ''' </summary>
    Public Function hasBordoConArcoCompleto() As Boolean
        For i = 0 To vertici.Count - 1
            Dim v As Vertice = vertici(i)
            If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                Dim t As TrattoDiBordo_Arco = v.TrattoDiBordo
                If Not isEqual(t.puntoInizioReale.Y, getVerticeSuccessivo(i).punto.Y) Then
                    Return False
                End If
                Return True 'per ora solo questo caso ricopre arco regolare e completo
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' An edge counts as inclined only if it is straight, its ends differ in both X and Y under
    ''' isEqual, and both differences reach the tolerance from GestSerParametri.
    ''' </summary>
    Public Function hasBordoInclinato() As Boolean
        For i = 0 To getNumeroDiVertici() - 1
            Dim v2 As Vertice = Me.getVertice(i)
            If Not (TypeOf v2.TrattoDiBordo Is TrattoDiBordo_Arco) Then
                Dim v1 As Vertice = Me.getVerticeSuccessivo(i)
                ' The plain Or evaluates both isEqual calls; the tolerance test below then rejects
                ' edges that are only slightly off vertical or horizontal.
                If Not (isEqual(v2.punto.X, v1.punto.X) Or isEqual(v2.punto.Y, v1.punto.Y)) Then
                    Dim dataManager As IDataManager = Nothing
                    If Not IsNothing(_serPrincipale) Then
                        dataManager = _serPrincipale.getDataManager
                    End If
                    ' For example, with a tolerance of 5, an edge from (0,2000) to (1000,2003) is
                    ' not inclined, because its Y change of 3 is below the tolerance.
                    If Not (Math.Abs(v2.punto.X - v1.punto.X) < GestSerParametri.getTolleranzaPerVerificaLatoInclinato(dataManager) Or Math.Abs(v2.punto.Y - v1.punto.Y) < GestSerParametri.getTolleranzaPerVerificaLatoInclinato(dataManager)) Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the slope of the line between the highest left and highest right vertex, in degrees,
    ''' using only vertex extents.
    ''' </summary>
    Public Function getInclinazioneBordoSup() As Decimal
        'L'inclinazione è data da tan(alfa)= variazione Y/ variazione x
        If Not hasBordoInclinato() Then
            Return Nothing
        Else
            Dim p As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            Dim x, y, angoloInRadianti As Decimal
            x = p.XMax - p.XMin
            y = p.YMax_a_DX - p.YMax_a_SX
            ' A zero width would make the division below fail, so 0 is returned instead.
            If x = 0 Then
                Return 0
            End If
            ' Worked example: width 1000 and tops 2000 left and 2500 right give atan(0.5), about
            ' 0.4636 rad, about 26.57 degrees; a lower right top gives a negative angle.
            angoloInRadianti = Math.Atan(y / x)
            'converto l'angolo da radianti ad angolo
            Return (angoloInRadianti * 180) / Math.PI

        End If
    End Function

    ''' <summary>
    ''' SX and DX lengths are measured from the bottom of the outline to the highest vertex on that
    ''' column, so they equal the side edge only when that side is a single vertical edge.
    ''' </summary>
    Public Function getLungezzaDelLato(ByVal lato As String) As Decimal
        CodiceDaCompletare()
        Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
        Select Case lato
            Case "SX"
                Return e.YMax_a_SX.Value - e.YMin.Value
            Case "SUP"
                Return getLunghezzaBordoSuperiore()
            Case "DX"
                Return e.YMax_a_DX.Value - e.YMin.Value
            Case "INF"
                Return e.XMax.Value - e.XMin.Value
            Case Else
                Throw New Exception("Opzione non gestita in 'getLungezzaDelLato' con valore '" & lato & "'")
        End Select
    End Function
    ''' <summary>
    ''' Returns the length of the edge that leaves the first vertex found at (XMin, YMax_a_SX). That
    ''' edge is the top one only if the next vertex lies on the top, e.g. order
    ''' (0,0),(0,2000),(1000,2000),(1000,0) picks edge 1, length 1000.
    ''' </summary>
    Public Function getLunghezzaBordoSuperiore() As Decimal
        Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato
        Dim pInizioSuperiore As Integer = -1
        For i = 0 To getNumeroDiVertici() - 1
            Dim v As Vertice = getVertice(i)
            ' And here does not short-circuit, so both comparisons always run.
            If isEqual(v.punto.X, e.XMin.Value) And isEqual(v.punto.Y, e.YMax_a_SX.Value) Then
                pInizioSuperiore = i
                Exit For
            End If
        Next
        If pInizioSuperiore = -1 Then
            Throw New Exception("Errore in 'getLunghezzaBordoSuperiore': algoritmo con valore non congruo!")
        End If
        ' The edge may be an arc, and getLunghezzaTrattoDiBordo measures its curve length rather
        ' than its chord.
        Return getLunghezzaTrattoDiBordo(pInizioSuperiore)
    End Function
    ''' <summary>
    ''' Arc edges use radius times angle and straight edges use the distance between their ends, so
    ''' the same index can give different values from the chord length used elsewhere.
    ''' </summary>
    Public Function getLunghezzaTrattoDiBordo(ByVal verticeIndex As Integer) As Decimal
        Dim v As Vertice = getVertice(verticeIndex)
        If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
            'Se è un arco, calcolo la formula dell'arco 'L = 2 * Math.PI * r/(360/ang)
            Dim tratto As Bordo.TrattoDiBordo_Arco = v.TrattoDiBordo
            Dim centro As myPoint = tratto.puntoCentroReale
            Dim puntoPartenzaReale As New myPoint(centro.X, centro.Y)
            Dim puntoPartenza As myPoint = v.punto
            Dim puntoArrivo As myPoint = getVerticeSuccessivo(verticeIndex).punto
            ' puntoPartenzaReale is a copy of the centre, so this is the angle at the centre
            ' between the edge's start vertex and the next vertex.
            Dim ang As Decimal = Math.Abs(getAngoloDaTrePunti_CoordinateReali_GRADI(puntoPartenza, puntoPartenzaReale, puntoArrivo, tratto.direzioneDiPercorrenza))
            ' Folding to at most 180 degrees means an arc sweeping more than half a circle is
            ' measured by its smaller complement.
            If ang > 180 Then
                ang = 360 - ang
            End If
            ' Arc length = radius x 2π/360 x angle; radius 500 and angle 180 give about 1570.80
            ' before rounding by getQuotaArrotondataDec.
            Return getQuotaArrotondataDec(tratto.getRaggio * 2 * Math.PI / 360 * ang)
        Else
            ' Straight edge: plain distance between the edge's start and end vertices.
            Dim p1 As myPoint = getVertice(verticeIndex).punto
            Dim p2 As myPoint = getVerticeSuccessivo(verticeIndex).punto
            Return getDistanza(p1.X, p1.Y, p2.X, p2.Y)
        End If
    End Function
#End Region
    'non definirne di privati..forse confondono
#Region "ROTOTRASLAZIONE DEL PUNTO (e del bordo)"
    ''' <summary>
    ''' Pure translation that moves puntoDiOrigine onto puntoDestinazione; the angle is left at the
    ''' default of TrasformazioneCartesiana.
    ''' </summary>
    Friend Function getTrasformazionePerTraslareUnPunto(ByVal puntoDiOrigine As myPoint, ByVal puntoDestinazione As myPoint) As TrasformazioneCartesiana
        Dim t As New TrasformazioneCartesiana
        t.traslazioneX = puntoDestinazione.X - puntoDiOrigine.X
        t.traslazioneY = puntoDestinazione.Y - puntoDiOrigine.Y
        Return t
    End Function
    ''' <summary>
    ''' Builds a transformation that moves the start of the chosen edge to the origin and turns the
    ''' edge onto the X axis.
    ''' </summary>
    Friend Function getTrasformazionePerTraslareERotareSulLato(ByVal indexVerticeLatoDaPorreInX As Integer) As TrasformazioneCartesiana
        Dim tr As New TrasformazioneCartesiana

        'individuo la trasformazione cartesiana da portare
        tr.traslazioneX = -getVertice(indexVerticeLatoDaPorreInX).punto.X
        ' The translation is the negated start point, e.g. start (100,100) gives (-100,-100).
        tr.traslazioneY = -getVertice(indexVerticeLatoDaPorreInX).punto.Y
        'dopo la traslazione calcolo la rotazione
        Dim punto1 As New myPoint
        ' The end of the edge is moved with the same translation, so the angle below is measured
        ' at the origin.
        punto1.X = getVerticeSuccessivo(indexVerticeLatoDaPorreInX).punto.X + tr.traslazioneX
        punto1.Y = getVerticeSuccessivo(indexVerticeLatoDaPorreInX).punto.Y + tr.traslazioneY
        Dim punto2 As New myPoint
        punto2.X = 0
        punto2.Y = 0
        ' (1000,0) only fixes the direction of the positive X axis; any positive X would serve.
        Dim punto3 As New myPoint With {.X = 1000}
        punto3.Y = 0
        'la rotazione la calcolo verificando l'ampiezza dell'angolo 
        Dim angoloRotazione As Decimal = getAngoloDaTrePunti_CoordinateReali_GRADI(punto3, punto2, punto1, DirezioneDiPercorrenzaENUM.SensoAntiorario)
        'nel passaggio da cartesiane a numeri complessi a parità di angolo 
        '1.valore positivo ruota in senso antiorario 2.Valore negativo in senso orario
        'QUINDI CAMBIO IL SEGNO POICHè L'ORIENTAMENTO REALE ROTA AL CONTRARIO
        angoloRotazione = -angoloRotazione
        ' Degrees to radians after the sign flip: a helper result of 90 degrees becomes -90 and is
        ' stored as -π/2.
        tr.angolo_radianti = (angoloRotazione / 180) * Math.PI
        Return tr
    End Function

    ''' <summary>
    ''' Works on a clone, so this outline keeps its coordinates; only vertex points are transformed,
    ''' and arc centres and real start points keep their old values.
    ''' </summary>
    Friend Function getBordoTraslatoERotatoSulLato(ByVal indexVerticeLatoDaPorreInX As Integer) As Bordo
        Dim tr As TrasformazioneCartesiana = Me.getTrasformazionePerTraslareERotareSulLato(indexVerticeLatoDaPorreInX)
        Dim clone As Bordo = Me.getClone()
        For i = 0 To clone.getNumeroDiVertici - 1
            ' Each point is replaced by a new object from the transformation rather than edited in
            ' place.
            clone.getVertice(i).punto = tr.getPuntoConNuoveCoordinate(clone.getVertice(i).punto)
        Next
        Return clone
    End Function


    ''' <summary>
    ''' Same as getBordoTraslatoERotatoSulLato but with a transformation supplied by the caller.
    ''' </summary>
    Friend Function getBordoTrasloRotato(ByVal tr As TrasformazioneCartesiana) As Bordo
        Dim fc As Bordo = Me.getClone
        For i = 0 To fc.getNumeroDiVertici - 1
            fc.getVertice(i).punto = tr.getPuntoConNuoveCoordinate(fc.getVertice(i).punto)
        Next
        Return fc
    End Function

#End Region

#Region "GESTIONE DIMENSIONALE SERRAMENTO"
    'SERVE PER IL CALCOLO DEI METRI LINEARI
    'restituisce la lunghezza del lato che si sviluppa maggiormente..(utile negli elementi di facciata come accessori e montanti per i metri lineari
    'campo d'uso indiretto i METRI LINEARI
    'serve a identificare in metri lineari del singolo elemento che vanno a compporne il serramento
    Public Function getLunghezza() As Decimal
        ' Empty outline: length 0, rounded the same way as the other results.
        If Me.getNumeroDiVertici() = 0 Then
            Return getQuotaArrotondataDec(0)
        End If
        'Con tratti di bordo anche non rettilinei,l'algoritmo deve andare a prendere in considerazione anche le lunghezze dei tratti di bordo
        'non cambia nulla con i tratti di bordo retti
        '1.verifica esistenza di tratti piegati o arcuati
        Dim maggioreTrattoNonRettilinneo As Decimal = 0
        Dim esistonotrattiNonrettilinei As Boolean = False
        ' When any edge is an arc, the result is the longest single edge, measured along the curve
        ' for arcs, not a bounding-box size.
        For i = 0 To getNumeroDiVertici() - 1
            Dim buff As Vertice = Me.getVertice(i)
            Dim lunghTratto As Decimal = getLunghezzaTrattoDiBordo(i)
            If lunghTratto > maggioreTrattoNonRettilinneo Then
                maggioreTrattoNonRettilinneo = lunghTratto
            End If
            If TypeOf buff.TrattoDiBordo Is TrattoDiBordo_Arco Then
                esistonotrattiNonrettilinei = True
            End If
        Next
        If esistonotrattiNonrettilinei Then
            Return maggioreTrattoNonRettilinneo
        End If

        Dim maggiore As Decimal = 0
        Dim indice As Integer = 0
        ' Picks the first longest straight edge; strict > keeps the earliest edge on ties.
        For i = 0 To Me.getNumeroDiVertici() - 1
            Dim nuova As Decimal = getDistanza(getVertice(i).punto.X, getVertice(i).punto.Y, getVerticeSuccessivo(i).punto.X, getVerticeSuccessivo(i).punto.Y)


            If nuova > maggiore Then
                maggiore = nuova
                indice = i
            End If
        Next
        ' Longest edge vertical: the element runs along Y, so its length is the full vertex
        ' height, e.g. an 80 x 2000 upright gives 2000.
        If getVertice(indice).punto.X = getVerticeSuccessivo(indice).punto.X Then
            Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            Dim valore As Decimal = e.YMax.Value - e.YMin.Value
            Return getQuotaArrotondataDec(valore)
        ElseIf (getVertice(indice).punto.Y = getVerticeSuccessivo(indice).punto.Y) Then
            Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            Dim valore As Decimal = e.XMax.Value - e.XMin.Value
            Return getQuotaArrotondataDec(valore)
        Else
            ' For a slanted longest edge, the outline is rotated onto that edge and the rotated
            ' bounding box is measured, so a tilted bar gives its own length rather than its
            ' projection.
            Dim fc As Bordo = getBordoTraslatoERotatoSulLato(indice)
            ' The same index refers to the same edge in the clone, because getClone keeps vertex
            ' order.
            If isEqual(fc.getVertice(indice).punto.X, fc.getVerticeSuccessivo(indice).punto.X) Then
                Dim e As Estremi = fc.getEstremiDeiVertici_IgnoraBordoArcuato()
                Dim valore As Decimal = e.YMax.Value - e.YMin.Value
                Return getQuotaArrotondataDec(valore)
            ElseIf isEqual(fc.getVertice(indice).punto.Y, fc.getVerticeSuccessivo(indice).punto.Y) Then
                Dim e As Estremi = fc.getEstremiDeiVertici_IgnoraBordoArcuato()
                Dim valore As Decimal = e.XMax.Value - e.XMin.Value
                Return getQuotaArrotondataDec(valore)
            Else
                Throw New Exception("Errore in Elemento.getMetriLineari: algoritmo con valore non congruo!")
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the first edge with the greatest length from getLunghezzaTrattoDiBordo;
    ''' -1 with no vertices, and also when every edge has length 0 because the test is strictly
    ''' greater.
    ''' </summary>
    Public Function getIndiceLatoLungo() As Integer
        'solo per elementi verticali e orizzontali
        If Me.getNumeroDiVertici() = 0 Then
            Return -1
        End If
        'Con tratti di bordo anche non rettilinei,l'algoritmo deve andare a prendere in considerazione anche le lunghezze dei tratti di bordo
        'non cambia nulla con i tratti di bordo retti
        '1.verifica esistenza di tratti piegati o arcuati
        Dim maggioreTrattoNonRettilinneo As Decimal = 0
        Dim esistonotrattiNonrettilinei As Boolean = False
        Dim indiceMaggioreTrattoNonRettilinno As Integer = -1
        ' When arcs exist this first pass is the answer; otherwise the second pass below can only
        ' replace the index with a strictly longer edge.
        For i = 0 To getNumeroDiVertici() - 1
            Dim buff As Vertice = Me.getVertice(i)
            Dim lunghTratto As Decimal = getLunghezzaTrattoDiBordo(i)
            If lunghTratto > maggioreTrattoNonRettilinneo Then
                maggioreTrattoNonRettilinneo = lunghTratto
                indiceMaggioreTrattoNonRettilinno = i
            End If
            If TypeOf buff.TrattoDiBordo Is TrattoDiBordo_Arco Then
                esistonotrattiNonrettilinei = True
            End If
        Next
        If esistonotrattiNonrettilinei Then
            Return indiceMaggioreTrattoNonRettilinno
        End If

        ' For straight edges getLunghezzaTrattoDiBordo already returned this same getDistanza
        ' value, so the index found in the first pass normally stands.
        For i = 0 To Me.getNumeroDiVertici() - 1
            Dim nuova As Decimal = getDistanza(getVertice(i).punto.X, getVertice(i).punto.Y, getVerticeSuccessivo(i).punto.X, getVerticeSuccessivo(i).punto.Y)
            If nuova > maggioreTrattoNonRettilinneo Then
                maggioreTrattoNonRettilinneo = nuova
                indiceMaggioreTrattoNonRettilinno = i
            End If
        Next
        Return indiceMaggioreTrattoNonRettilinno
    End Function
    ''' <summary>
    ''' Needs at least one vertex: with none, getIndiceLatoLungo returns -1 and getVertice(-1)
    ''' throws.
    ''' </summary>
    Public Function isLatoMaxDispostoInVerticale() As Boolean
        Dim indice As Integer = 0
        indice = getIndiceLatoLungo()
        If isEqual(getVertice(indice).punto.X, getVerticeSuccessivo(indice).punto.X) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tolerant match on both coordinates through isEqual; points on an edge between vertices do
    ''' not count.
    ''' </summary>
    Friend Function isVerticeDelBordo(ByVal punto As myPoint) As Boolean
        For Each v As Vertice In vertici
            If isEqual(punto.X, v.punto.X) AndAlso _
               isEqual(punto.Y, v.punto.Y) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks vertices first, then asks isPuntoSulLatoDelBordo for each edge.
    ''' </summary>
    Friend Function isPuntoSulBordo(ByVal punto As myPoint) As Boolean
        For Each v As Vertice In vertici
            If isEqual(punto.X, v.punto.X) AndAlso _
               isEqual(punto.Y, v.punto.Y) Then
                Return True
            End If
        Next
        ' Edge index i is passed together with this outline, so the helper works on the edge from
        ' vertex i to the next one.
        For i = 0 To getNumeroDiVertici() - 1
            If isPuntoSulLatoDelBordo(punto, Me, i) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A point exactly on a vertex returns that vertex's index, which is the edge starting there,
    ''' even though it also ends the previous edge.
    ''' </summary>
    Friend Function getIndiceTrattoDiBordoDelPunto(ByVal punto As myPoint) As Integer
        For i = 0 To getNumeroDiVertici() - 1
            Dim v As Vertice = getVertice(i)
            If isEqual(punto.X, v.punto.X) AndAlso _
               isEqual(punto.Y, v.punto.Y) Then
                Return i
            End If
        Next
        For i = 0 To getNumeroDiVertici() - 1
            If isPuntoSulLatoDelBordo(punto, Me, i) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The short dimension, built as the mirror of getLunghezza: it finds the same longest edge but
    ''' measures the bounding box across it, e.g. an 80 x 2000 upright gives 80.
    ''' </summary>
    Public Function getSezione() As Decimal
        If Me.getNumeroDiVertici() = 0 Then
            Return getQuotaArrotondataDec(0)
        End If
        'Con tratti di bordo anche non rettilinei,l'algoritmo deve andare a prendere in considerazione anche le lunghezze dei tratti di bordo
        'non cambia nulla con i tratti di bordo retti
        '1.verifica esistenza di tratti piegati o arcuati
        Dim maggioreTrattoNonRettilinneo As Decimal = 0
        Dim esistonotrattiNonrettilinei As Boolean = False
        For i = 0 To getNumeroDiVertici() - 1
            Dim buff As Vertice = Me.getVertice(i)
            Dim lunghTratto As Decimal = getLunghezzaTrattoDiBordo(i)
            If lunghTratto > maggioreTrattoNonRettilinneo Then
                maggioreTrattoNonRettilinneo = lunghTratto
            End If
            If TypeOf buff.TrattoDiBordo Is TrattoDiBordo_Arco Then
                esistonotrattiNonrettilinei = True

            End If
        Next
        ' Outlines with any arc edge are not measured and return -9999.
        If esistonotrattiNonrettilinei Then
            Return -9999
        End If

        Dim maggiore As Decimal = 0
        Dim indice As Integer = 0
        For i = 0 To Me.getNumeroDiVertici() - 1
            Dim nuova As Decimal = getDistanza(getVertice(i).punto.X, getVertice(i).punto.Y, getVerticeSuccessivo(i).punto.X, getVerticeSuccessivo(i).punto.Y)


            If nuova > maggiore Then
                maggiore = nuova
                indice = i
            End If
        Next
        ' Longest edge vertical, so the section is the width; the next branch takes the height for
        ' a horizontal longest edge.
        If getVertice(indice).punto.X = getVerticeSuccessivo(indice).punto.X Then
            Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            Dim valore As Decimal = e.XMax.Value - e.XMin.Value
            Return getQuotaArrotondataDec(valore)
        ElseIf (getVertice(indice).punto.Y = getVerticeSuccessivo(indice).punto.Y) Then
            Dim e As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
            Dim valore As Decimal = e.YMax.Value - e.YMin.Value
            Return getQuotaArrotondataDec(valore)
        Else
            ' As in getLunghezza, a slanted longest edge is rotated onto an axis and the other
            ' side of the rotated box is taken.
            Dim fc As Bordo = getBordoTraslatoERotatoSulLato(indice)
            If isEqual(fc.getVertice(indice).punto.X, fc.getVerticeSuccessivo(indice).punto.X) Then
                Dim e As Estremi = fc.getEstremiDeiVertici_IgnoraBordoArcuato()
                Dim valore As Decimal = e.XMax.Value - e.XMin.Value
                Return getQuotaArrotondataDec(valore)
            ElseIf isEqual(fc.getVertice(indice).punto.Y, fc.getVerticeSuccessivo(indice).punto.Y) Then
                Dim e As Estremi = fc.getEstremiDeiVertici_IgnoraBordoArcuato()
                Dim valore As Decimal = e.YMax.Value - e.YMin.Value
                Return getQuotaArrotondataDec(valore)
            Else
                Throw New Exception("Errore in Elemento.getSezione: algoritmo con valore non congruo!")
            End If
        End If
    End Function

    ''' <summary>
    ''' Area from a fan of triangles anchored at the first point, after arc edges have been replaced
    ''' by points along the arc.
    ''' </summary>
    Public Function getSuperficie() As Decimal
        Try
            Dim area As Decimal = 0
            Dim arrayDiPunti() As myPoint = Nothing
            'Creo l'array di punti sulla base dei punti esistenti
            'approssima tratto di arco..
            For i = 0 To vertici.Count - 1
                Dim v As Vertice = getVertice(i)
                'aggiungo il punto di partenza..
                addPointToArray(arrayDiPunti, v.punto)
                ' The arc helper receives the centre, both ends and the direction, so the array
                ' holds the start vertex followed by points along the arc up to the next vertex.
                If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                    Dim t As TrattoDiBordo_Arco = v.TrattoDiBordo
                    approssimaTrattoDiArco_con_ArrayDiPunti(arrayDiPunti, t.puntoCentroReale, v.punto, getVerticeSuccessivo(i).punto, t.direzioneDiPercorrenza)
                End If
            Next

            ' p1 stays fixed and each consecutive pair (p2,p3) forms a triangle with it; a
            ' rectangle's four points give two triangles that together cover it.
            Dim p1, p2, p3 As myPoint
            p1 = arrayDiPunti(0)
            For i = 1 To arrayDiPunti.Length - 2
                p2 = arrayDiPunti(i)
                p3 = arrayDiPunti(i + 1)
                ' The sign of the angle at p1 from p2 to p3 decides whether the triangle adds or
                ' subtracts, which lets concave outlines cancel the parts outside them.
                Dim ang As Decimal = -getAngoloDaTrePunti_CoordinateReali_GRADI(p2, p1, p3, DirezioneDiPercorrenzaENUM.SensoOrario)

                Dim sign As Integer = Nothing
                ' Angles of 0 or 180 mean p1, p2 and p3 are collinear, so the triangle has no area
                ' and is skipped.
                If ang = 0 Or ang = 180 Then
                    ' do nothing
                Else
                    If ang > 0 And ang < 180 Then
                        sign = 1

                    Else
                        sign = -1
                    End If
                    ' Area from getAreaTriangolo weighted by +1 or -1.
                    Dim areaTriangolo As Decimal = getAreaTriangolo(p1, p2, p3)
                    area += sign * areaTriangolo
                End If
            Next
            Return area
        Catch ex As Exception

        End Try
        ' Reached only after an exception, e.g. with no vertices, where arrayDiPunti(0) fails on a
        ' Nothing array; -999999 marks that no area was computed.
        Return -999999
    End Function

    ''' <summary>
    ''' Sums point-to-point distances over the same arc-approximated point list used by
    ''' getSuperficie, so arc edges count by their polyline length.
    ''' </summary>
    Public Function getPerimetro() As Decimal
        Try
            Dim perimetro As Decimal = 0
            Dim arrayDiPunti() As myPoint = Nothing
            For i = 0 To vertici.Count - 1
                Dim v As Vertice = getVertice(i)
                addPointToArray(arrayDiPunti, v.punto)
                If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                    Dim t As TrattoDiBordo_Arco = v.TrattoDiBordo
                    approssimaTrattoDiArco_con_ArrayDiPunti(arrayDiPunti, t.puntoCentroReale, v.punto, getVerticeSuccessivo(i).punto, t.direzioneDiPercorrenza)
                End If
            Next
            ' The first vertex is appended again to close the loop; without it the edge back to
            ' the start would be missing.
            addPointToArray(arrayDiPunti, getVertice(0).punto)

            ' n points give n-1 segments, e.g. a rectangle gives 5 points and 4 sides.
            For i = 0 To arrayDiPunti.Length - 2
                Dim p1, p2 As myPoint
                p1 = arrayDiPunti(i)
                p2 = arrayDiPunti(i + 1)
                perimetro += getDistanza(p1.X, p1.Y, p2.X, p2.Y)

            Next
            Return perimetro
        Catch ex As Exception

        End Try
        Return -999999

    End Function

    ''' <summary>
    ''' Highest point of the first arc edge between two X values; the X values may come in either
    ''' order.
    ''' </summary>
    Public Function getQuotaMaxPerTrattoArcuato(ByVal puntoIniziale_coordinataX As Decimal, ByVal puntoFinale_coordinataX As Decimal) As myPoint
        Dim x1, x2 As Decimal
        If puntoIniziale_coordinataX < puntoFinale_coordinataX Then
            x1 = puntoIniziale_coordinataX
            x2 = puntoFinale_coordinataX
        Else
            x1 = puntoFinale_coordinataX
            x2 = puntoIniziale_coordinataX
        End If
        'trovo il vertice con l'arco
        '1.trovo il vertice con arco
        Dim tratto As TrattoDiBordo_Arco = Nothing
        ' Only the first vertex with an arc edge is used; later arcs are ignored.
        For i = 0 To vertici.Count - 1
            Dim v As Vertice = vertici(i)
            If TypeOf v.TrattoDiBordo Is TrattoDiBordo_Arco Then
                tratto = v.TrattoDiBordo
                Exit For
            End If
        Next
        ' (-999,-999) is returned when the outline has no arc edge.
        If IsNothing(tratto) Then
            Return New myPoint(-999, -999)
        End If
        Dim p1, p2 As myPoint
        p1 = tratto.getPuntoSulBordo_by_X(x1)
        p2 = tratto.getPuntoSulBordo_by_X(x2)
        ' If the centre lies strictly between the two X values, the top of the circle is inside
        ' the range and is the highest point.
        If tratto.puntoCentroReale.X > x1 AndAlso tratto.puntoCentroReale.X < x2 Then
            Return tratto.getPuntoApice
        Else
            ' Otherwise the circle is monotone over the range, so the higher end wins; both X
            ' values must be within one radius of the centre, or getPuntoSulBordo_by_X gives
            ' Nothing.
            If p1.Y > p2.Y Then
                Return p1
            Else
                Return p2
            End If
        End If
    End Function

    ''' <summary>
    ''' estende il bordo di un valore e restituisce una copia
    ''' </summary>
    ''' <param name="estensione"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getBordoEsteso(ByVal estensione As Double) As Bordo
        ' Each edge index gets the same estensione on a temporary Cornice with no parent, and that
        ' Cornice then builds the resized outline from this one.
        Dim tempCornice As New Cornice(Nothing)
        For i = 0 To getNumeroDiVertici() - 1
            tempCornice.setSezioneDelLato_PerElementoEsterno(i, estensione)
        Next
        Return tempCornice.getBordoRidimensionato_By_Sezioni(Me)
    End Function
    ''' <summary>
    ''' Imposta ,Nel bordo,i lati a contatto con i bordi orizontali
    ''' come testa
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub setTrattiDiTesta_x_ElementoVerticale()
        ' For an upright element every edge that is not vertical is marked as a head edge; flags
        ' already set are never cleared.
        For i = 0 To Me.getNumeroDiVertici() - 1
            Dim p1, p2 As myPoint
            p1 = getVertice(i).punto
            p2 = getVerticeSuccessivo(i).punto
            If (Not isEqual(p1.X, p2.X)) Then
                getVertice(i).TrattoDiBordo.isTrattoDiTesta = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' For a horizontal element every edge that is not horizontal is marked as a head edge; flags
    ''' already set stay True.
    ''' </summary>
    Public Sub setTrattiDiTesta_x_ElementoOrizzontale()
        For i = 0 To Me.getNumeroDiVertici() - 1
            Dim p1, p2 As myPoint
            p1 = getVertice(i).punto
            p2 = getVerticeSuccessivo(i).punto
            If (Not isEqual(p1.Y, p2.Y)) Then
                getVertice(i).TrattoDiBordo.isTrattoDiTesta = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Height including the rise of arc edges, from getEstremi_ConAnalisiDeiBordi, unlike
    ''' getAltezza.
    ''' </summary>
    Public Function getHMax() As Decimal
        Dim ext As Estremi = getEstremi_ConAnalisiDeiBordi()
        Return CDbl(ext.YMax.Value - ext.YMin.Value)
    End Function
    ''' <summary>
    ''' Width from vertex points only, same as getLarghezza but without the check for empty extents.
    ''' </summary>
    Public Function getLmax() As Decimal
        Dim ext As Estremi = getEstremiDeiVertici_IgnoraBordoArcuato()
        Return CDbl(ext.XMax.Value - ext.XMin.Value)
    End Function
    ''' <summary>
    ''' Only straight edges are tested, each through the line built from its two vertices by Retta;
    ''' arc edges never match, and the comparison is strict.
    ''' </summary>
    Public Function isPuntoEntroDistanzaMaxDalBordo(ByVal Punto As myPoint, ByVal DistanzaMAx As Decimal) As Boolean
        For Each t As TrattoDiBordo In (From i In vertici Select i.TrattoDiBordo)
            If TypeOf t Is TrattoDiBordo_Retto Then
                Dim tRetto As TrattoDiBordo_Retto = t
                If tRetto.getRettaPassante.getDistanzaPuntoDallaRetta(Punto) < DistanzaMAx Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds a multi-line text description; every branch needs an INF edge to exist, because a -1
    ''' index would make getLunghezzaTrattoDiBordo throw.
    ''' </summary>
    Public Function getInfoBordo() As String
        Dim p As String = ""
        Dim indice As Integer
        If hasBordoInclinato() Then
            p = "Bordo a forma trapezoidale" & vbCrLf
            ' In the inclined branch, SX and DX must resolve to vertical edges at XMin and XMax,
            ' and their lengths are the edge lengths, not the column heights.
            indice = getIndiceDelLato_by_Posizione("INF")
            p &= "Larghezza: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
            indice = getIndiceDelLato_by_Posizione("SX")
            p &= "Altezza SX: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
            indice = getIndiceDelLato_by_Posizione("DX")
            p &= "Altezza DX: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
        ElseIf hasBordoArcuato() Then
            p = "Bordo con forma ad arco" & vbCrLf
            indice = getIndiceDelLato_by_Posizione("INF")
            p &= "Larghezza: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
            indice = getIndiceDelLato_by_Posizione("SX")
            p &= "Altezza SX: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
            indice = getIndiceDelLato_by_Posizione("DX")
            p &= "Altezza DX: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
        Else
            p = "Bordo a forma rettangolare" & vbCrLf
            indice = getIndiceDelLato_by_Posizione("INF")
            p &= "Larghezza: " & getLunghezzaTrattoDiBordo(indice) & vbCrLf
            p &= "Altezza: " & getHMax() & vbCrLf
        End If
        ' Lists every vertex in order, one line each.
        For Each v As Vertice In vertici
            p &= "Punto partenza : X = " & v.punto.X & "Y = " & v.punto.Y & vbCrLf
        Next
        Return p
    End Function
#End Region

#End Region


#Region "PRIVATO"
    ''' <summary>
    ''' Holds the SerItem references an edge relates to, together with a local name; it is owned by
    ''' one TrattoDiBordo unless it is shared through setRiferimentiDelBordo.
    ''' </summary>
    Public Class RiferimentiDelTrattoDiBordo
        Friend itemsDiRiferimento As List(Of SerItem)
        Friend nomeLocale As String
        Sub New()
            itemsDiRiferimento = New List(Of SerItem)
        End Sub
        ''' <summary>
        ''' The list is new but its items are the same SerItem references, so changing the list of
        ''' the copy leaves the original list alone, while the items themselves stay shared.
        ''' </summary>
        Public Function getClone() As RiferimentiDelTrattoDiBordo
            Dim nuovoOggetto As New RiferimentiDelTrattoDiBordo
            nuovoOggetto.itemsDiRiferimento = New List(Of SerItem)
            For Each t As SerItem In itemsDiRiferimento
                nuovoOggetto.itemsDiRiferimento.Add(t)
            Next
            nuovoOggetto.nomeLocale = Me.nomeLocale
            Return nuovoOggetto
        End Function

    End Class

    ''' <summary>
    ''' One point of the outline plus the edge that leaves it; the owning Bordo, set by addVertice,
    ''' is needed to find the end of that edge.
    ''' </summary>
    Public Class Vertice
        Public punto As myPoint
        ''' <summary>
        ''' Set only by Bordo.addVertice; Nothing for a vertex that is not attached or has just been
        ''' cloned.
        ''' </summary>
        Private _parentBordo As Bordo
        Friend Sub setParent(ByVal parentBordo As Bordo)
            Me._parentBordo = parentBordo
        End Sub
        Friend Function getParentBordo() As Bordo
            Return _parentBordo
        End Function

        ''' <summary>
        ''' Describes the edge from this vertex to the next; it may be Nothing, and getClone keeps
        ''' that.
        ''' </summary>
        Public TrattoDiBordo As TrattoDiBordo

        Sub New()
        End Sub

        ''' <summary>
        ''' Copies the point and clones the edge with the new vertex as its parent; the parent Bordo
        ''' is not copied, so the copy must be added to a Bordo before its edge can find its end.
        ''' </summary>
        Public Function getClone() As Vertice
            Dim nv As New Vertice
            nv.punto = New myPoint(Me.punto.X, Me.punto.Y)
            If IsNothing(Me.TrattoDiBordo) Then
                nv.TrattoDiBordo = Nothing
            Else
                nv.TrattoDiBordo = Me.TrattoDiBordo.getClone(nv)

            End If
            Return nv
        End Function

        ''' <summary>
        ''' Position-only comparison using isEqual tolerance, unlike Bordo.getVerticeSuccessivo(v),
        ''' which looks for the same instance.
        ''' </summary>
        Public Function IsCoincidente(ByVal v As Vertice) As Boolean
            If Not isEqual(Me.punto.X, v.punto.X) Then
                Return False
            End If
            If Not isEqual(Me.punto.Y, v.punto.Y) Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Delegates to the parent, which searches for this instance, so it needs a parent and
        ''' returns Nothing if the parent no longer holds this vertex.
        ''' </summary>
        Public Function getVerticeSuccessivo() As Vertice
            Return _parentBordo.getVerticeSuccessivo(Me)
        End Function


    End Class

    ''' <summary>
    ''' Base for the straight and arc kinds of edge; it knows its start vertex and reaches the end
    ''' through that vertex's parent Bordo.
    ''' </summary>
    Public MustInherit Class TrattoDiBordo
        ''' <summary>
        ''' Created empty for every edge, so getRiferimentoDelBordo returns Nothing only after a
        ''' caller passes Nothing to setRiferimentiDelBordo.
        ''' </summary>
        Protected _riferimentiDelTrattoDiBordo As New RiferimentiDelTrattoDiBordo
        Protected _parentVertice As Vertice
        ''' <summary>
        ''' Set by the Bordo.setTrattiDiTesta methods; TrattoDiBordo_Retto.getClone does not copy
        ''' it, so clones start False.
        ''' </summary>
        Friend isTrattoDiTesta As Boolean
        Friend sormonto_o_incastro As Decimal

        ''' <summary>
        ''' Declared without a return type, so under Option Strict off it returns Object and callers
        ''' assign the result to a TrattoDiBordo.
        ''' </summary>
        Public MustOverride Function getClone(ByVal parent As Vertice)

        Public MustOverride Function getPuntoSulBordo(ByVal distanza As Decimal) As myPoint

        Public MustOverride Function getPunto_by_DistanzaDaOrigine_e_DistanzaDalBordo(ByVal distanzaDalverticeLungoIlBordo As Decimal, ByVal distanzaLungoPerpendicolareAlBordo As Decimal) As myPoint

        Protected Sub New()
        End Sub

        Public Sub New(ByVal parent As Vertice)
            _parentVertice = parent
        End Sub
        Public Function getRiferimentoDelBordo() As RiferimentiDelTrattoDiBordo
            Return _riferimentiDelTrattoDiBordo
        End Function
        ''' <summary>
        ''' Replaces the current items with a single item while keeping the same list object.
        ''' </summary>
        Public Sub setRiferimentiDelBordo(ByVal itemDiRiferimento As SerItem, ByVal nomeLocale As String)
            Me._riferimentiDelTrattoDiBordo.itemsDiRiferimento.Clear()
            Me._riferimentiDelTrattoDiBordo.itemsDiRiferimento.Add(itemDiRiferimento)
            Me._riferimentiDelTrattoDiBordo.nomeLocale = nomeLocale
        End Sub
        Public Sub setRiferimentiDelBordo(ByVal itemsDiRiferimento As List(Of SerItem), ByVal nomeLocale As String)
            Me._riferimentiDelTrattoDiBordo.itemsDiRiferimento.Clear()
            Me._riferimentiDelTrattoDiBordo.itemsDiRiferimento.AddRange(itemsDiRiferimento)
            Me._riferimentiDelTrattoDiBordo.nomeLocale = nomeLocale
        End Sub
        ''' <summary>
        ''' Stores the given object itself, so two edges set this way share and change the same
        ''' references; the getClone methods pass a copy instead.
        ''' </summary>
        Public Sub setRiferimentiDelBordo(ByVal riferimentiDelBordo As RiferimentiDelTrattoDiBordo)
            Me._riferimentiDelTrattoDiBordo = riferimentiDelBordo
        End Sub
        ''' <summary>
        ''' True only when exactly one reference item is set and it is a Telaio; an empty list or
        ''' several items give False.
        ''' </summary>
        Public Function IncideSuBordoEsterno() As Boolean
            Dim rifBordo As RiferimentiDelTrattoDiBordo = Me.getRiferimentoDelBordo()
            If Not IsNothing(rifBordo) Then
                Dim rif As SerItem = Nothing
                ' With zero or several items rif stays Nothing, and TypeOf Nothing is False.
                If rifBordo.itemsDiRiferimento.Count = 1 Then
                    rif = rifBordo.itemsDiRiferimento.Item(0)
                End If
                If TypeOf rif Is Telaio Then
                    Return True
                End If
            End If
            Return False
        End Function

    End Class


    ''' <summary>
    ''' Straight edge; every geometric query builds the line through the start vertex and the next
    ''' vertex at call time, so moving a vertex changes the edge at once.
    ''' </summary>
    Public Class TrattoDiBordo_Retto
        Inherits TrattoDiBordo
        Sub New()
        End Sub

        Sub New(ByVal parent As Vertice)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Copies the references through their own getClone so the copy does not share them;
        ''' isTrattoDiTesta and sormonto_o_incastro keep their defaults.
        ''' </summary>
        Public Overrides Function getClone(ByVal parent As Vertice)
            Dim nuovo As New TrattoDiBordo_Retto
            nuovo._parentVertice = parent
            ' Distance 0 from the line means the point is on the edge's own line, measured from
            ' its start along the direction to the next vertex.
            If Not IsNothing(_riferimentiDelTrattoDiBordo) Then
                nuovo.setRiferimentiDelBordo(_riferimentiDelTrattoDiBordo.getClone)
            End If
            Return nuovo

        End Function

        ''' <summary>
        ''' Needs the vertex to be attached to a Bordo, because the end point comes from the
        ''' parent's next vertex.
        ''' </summary>
        Public Overrides Function getPuntoSulBordo(ByVal distanaDalVertice As Decimal) As myPoint
            Try
                Dim pInizio As myPoint = Me._parentVertice.punto
                Dim pFine As myPoint = Me._parentVertice.getVerticeSuccessivo.punto
                If IsNothing(pFine) Then
                    Throw New Exception("Errore in 'getPuntoSulBordo()'")
                End If
                Return Retta.getRettaPassantePerDuePunti(pInizio, pFine).getPunto_by_DistanzaDaOrigine_e_DistanzaDallaRetta(distanaDalVertice, 0)

            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same line as getRettaPassante, offset perpendicularly by
        ''' distanzaLungoPerpendicolareAlBordo; the sign convention for that offset is the one used
        ''' by Retta.
        ''' </summary>
        Public Overrides Function getPunto_by_DistanzaDaOrigine_e_DistanzaDalBordo(distanzaDalVerticeLungoIlBordo As Decimal, distanzaLungoPerpendicolareAlBordo As Decimal) As myPoint
            Try
                Return getRettaPassante().getPunto_by_DistanzaDaOrigine_e_DistanzaDallaRetta(distanzaDalVerticeLungoIlBordo, distanzaLungoPerpendicolareAlBordo)
            Catch ex As Exception
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' Line through this edge's start vertex and the next vertex of the parent Bordo.
        ''' </summary>
        Friend Function getRettaPassante() As Retta
            Dim pInizio As myPoint = Me._parentVertice.punto
            Dim pFine As myPoint = Me._parentVertice.getVerticeSuccessivo.punto
            If IsNothing(pFine) Then
                Throw New Exception("Errore in 'getPuntoSulBordo()'")
            End If
            Return Retta.getRettaPassantePerDuePunti(pInizio, pFine)
        End Function

    End Class
    ''' <summary>
    ''' Circular edge given by a centre, a real start point and a direction; the radius is always
    ''' the distance between those two points.
    ''' </summary>
    Public Class TrattoDiBordo_Arco
        Inherits TrattoDiBordo

        ''' <summary>
        ''' Kept separate from the vertex point, and not moved by the rotation and translation
        ''' methods of Bordo, which change vertex points only.
        ''' </summary>
        Friend puntoCentroReale As myPoint
        Public puntoInizioReale As myPoint
        Public direzioneDiPercorrenza As DirezioneDiPercorrenzaENUM
        Sub New()
        End Sub

        ''' <summary>
        ''' Sets the three values as given; the end comes from the next vertex, so the next vertex
        ''' should lie at the same radius.
        ''' </summary>
        Public Sub setBordoArcoRegolare_by_CentroEPunto(ByVal puntoInizioReale As myPoint, ByVal puntoCentroReale As myPoint, ByVal direzioneDiPercorrenza As DirezioneDiPercorrenzaENUM)
            Me.puntoInizioReale = puntoInizioReale
            Me.puntoCentroReale = puntoCentroReale
            Me.direzioneDiPercorrenza = direzioneDiPercorrenza
        End Sub
        ''' <summary>
        ''' Segmental arc from its chord and rise: base 1000 and freccia 250 give radius 625, and
        ''' centre (x0+500, y0-375) for start (x0,y0). freccia must be nonzero, and the end is
        ''' assumed at the same height as the start.
        ''' </summary>
        Public Sub setBordoArcoRibassato_by_PuntiEstremi(ByVal puntoInizio As myPoint, ByVal puntoFinale As myPoint, ByVal freccia As Decimal, ByVal direzioneDiPercorrenza As DirezioneDiPercorrenzaENUM)
            Me.puntoInizioReale = puntoInizio
            Dim base As Decimal = puntoFinale.X - puntoInizio.X
            ' Radius from chord and rise: R = f/2 + b²/(8f), here 125 + 1000000/2000 = 625; a
            ' negative base still works because it is squared.
            Dim vDiConcavita As Decimal = freccia / 2 + ((base * base) / (8 * freccia))
            ' The centre sits below the midpoint of the chord by R - f, so its Y is start Y + f -
            ' R.
            Me.puntoCentroReale = New myPoint((Me.puntoInizioReale.X + puntoFinale.X) / 2, Me.puntoInizioReale.Y + freccia - vDiConcavita)
            Me.direzioneDiPercorrenza = direzioneDiPercorrenza
        End Sub

        ''' <summary>
        ''' Distance from centre to real start; e.g. centre (500,-375) and start (0,0) give 625.
        ''' </summary>
        Public Function getRaggio() As Decimal
            Return getDistanza(Me.puntoCentroReale.X, Me.puntoCentroReale.Y, Me.puntoInizioReale.X, Me.puntoInizioReale.Y)
        End Function

        ''' <summary>
        ''' Deep copy of both points and of the references, with the new vertex as parent.
        ''' </summary>
        Public Overrides Function getClone(ByVal parent As Vertice)
            Dim n As New TrattoDiBordo_Arco With {.puntoCentroReale = New myPoint(Me.puntoCentroReale.X, Me.puntoCentroReale.Y), _
                                                  .puntoInizioReale = New myPoint(Me.puntoInizioReale), _
                                                  .direzioneDiPercorrenza = Me.direzioneDiPercorrenza}
            n.setRiferimentiDelBordo(Me._riferimentiDelTrattoDiBordo.getClone)
            n._parentVertice = parent
            Return n
        End Function
        Public Overrides Function getPuntoSulBordo(ByVal distanza As Decimal) As myPoint
            Throw New Exception("Errore in 'getPuntoSulBordo': Funzione non ancora implementata per i tratti di bordo ad arco.")
        End Function
        Public Overrides Function getPunto_by_DistanzaDaOrigine_e_DistanzaDalBordo(distanzaDalverticeLungoIlBordo As Decimal, distanzaLungoPerpendicolareAlBordo As Decimal) As myPoint
            Throw New Exception("Errore in 'getPuntoByDistanza': Funzione non ancora implementata per i tratti di bordo ad arco.")

        End Function

        ''' <summary>
        ''' Point on the upper half of the circle at the given X; Nothing when X is more than one
        ''' radius from the centre. For example, centre (500,-375), radius 625 and X = 0 give Y =
        ''' -375 + 375 = 0.
        ''' </summary>
        Public Function getPuntoSulBordo_by_X(ByVal coordX As Decimal) As myPoint
            Dim deltaX, deltaY2 As Decimal
            deltaX = coordX - Me.puntoCentroReale.X
            deltaY2 = getRaggio() * getRaggio() - (deltaX * deltaX)
            ' A negative value means no real square root, so the X lies outside the circle.
            If deltaY2 < 0 Then
                Return Nothing
            Else
                ' Only the positive root is used, so this always returns the upper intersection.
                Return New myPoint With {.X = coordX, .Y = Me.puntoCentroReale.Y + Math.Sqrt(deltaY2)}
            End If
        End Function
        ''' <summary>
        ''' Top of the full circle straight above the centre, whether or not the arc's own ends
        ''' reach that far.
        ''' </summary>
        Public Function getPuntoApice() As myPoint
            Return New myPoint With {.X = puntoCentroReale.X, .Y = puntoCentroReale.Y + getRaggio()}
        End Function

    End Class

#End Region

End Class
