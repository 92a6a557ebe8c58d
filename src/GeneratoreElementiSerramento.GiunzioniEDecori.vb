' Builds the drawable elements for frame joints, border outlines, panel decorations and trim
' strips around an opening. Each Elemento is a list of draw commands (lines, arcs, rectangles,
' path begin/close) and is appended to the panel's listaElementiPerIlDisegno or handed to other
' generators. Line and slat decorations share one pipeline: GetPuntiDelBordo flattens a border
' element into a closed point list, getListaCoppiaPunti_x_LineeIntersezione sweeps parallel lines
' across the panel extents, and getCoppiaPuntiSulBordo clips each line to that polygon. The
' movable-slat variants first draw the fixed slats and then add grey rectangles for the bars. The
' frame-joint routine picks a joint type and returns the outer point, inner point and border
' reference that define the cut.
Imports System.Drawing

Partial Public Class GeneratoreElementiSerramento

    ''' <summary>
    ''' restituisce i punti da utilizzare in fase di giunzione fra due segmenti
    ''' </summary>
    Private Function getPuntiGiunzionePerElementoRettangolare(ByVal cornice As Cornice, ByVal indexElementoDaGenerare As Integer, ByVal giunzioneIndex As Integer, ByVal optGiunzioneDaCalcolare As OpzioneGiunzioneDaCalcolare) As Giunzione

        ' Returns the cut at vertex giunzioneIndex for the side indexElementoDaGenerare. The joint
        ' type comes from the option: forced diagonal, the frame's real joint, or otherwise the
        ' frame's visible joint. An arc on either side of the joint overrides whatever type was
        ' chosen.
        Dim oGiunzione As New Giunzione
        Dim tipoGiunzione As SerramentoTYPE.TipoGiunzioneBasePerCalcoli = Nothing
        ' A side counts as vertical when its start vertex and next vertex share X within isEqual
        ' tolerance. The two joint lookups below receive this flag.
        Dim bVerticale As Boolean = isEqual(cornice.bordoEsterno.getVertice(indexElementoDaGenerare).punto.X, cornice.bordoEsterno.getVerticeSuccessivo(indexElementoDaGenerare).punto.X)
        cornice.getSezioneDelLato(indexElementoDaGenerare)

        If optGiunzioneDaCalcolare = OpzioneGiunzioneDaCalcolare.GiunzioneDiagonale Then
            tipoGiunzione = SerramentoTYPE.TipoGiunzioneBasePerCalcoli.Diagonale
        ElseIf optGiunzioneDaCalcolare = OpzioneGiunzioneDaCalcolare.GiunzioneReale Then
            tipoGiunzione = cornice.getTipoGiunzioneRealeSullaTesta(indexElementoDaGenerare, giunzioneIndex, bVerticale)
        Else
            tipoGiunzione = cornice.getTipoGiunzioneVisibileSullaTesta(indexElementoDaGenerare, giunzioneIndex, bVerticale)
        End If

        Dim bGiunzioneConArco As Boolean = False
        Dim puntiIntersezione As PuntiIntersezioneElementi
        ' The previous vertex's tratto is the side ending at the joint, and the joint vertex's
        ' tratto is the side leaving it. This picks arc-line, line-arc or line-line intersection,
        ' and an arc on either side marks the joint as curved.
        If TypeOf cornice.bordoEsterno.getVerticePrecedente(giunzioneIndex).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco Then
            puntiIntersezione = getPuntiIntersezioneArcoRetta(cornice, giunzioneIndex)
            bGiunzioneConArco = True
        ElseIf TypeOf cornice.bordoEsterno.getVertice(giunzioneIndex).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco Then
            puntiIntersezione = getPuntiIntersezioneRettaArco(cornice, giunzioneIndex)
            bGiunzioneConArco = True
        Else
            puntiIntersezione = getPuntiIntersezioneRettaRetta(cornice, giunzioneIndex)
        End If

        ' Any curved joint is forced to BordoEsterno, even when the diagonal option was requested,
        ' because only that case uses the intersection points for arcs.
        If bGiunzioneConArco Then
            tipoGiunzione = SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
        End If

        ' Diagonale, BordoEsterno and IncastroControprofilo are the only accepted types, and any
        ' other value raises an exception. Whenever an arc is involved, the border reference is
        ' left empty instead of being copied from the neighbouring side.
        Select Case tipoGiunzione
            Case SerramentoTYPE.TipoGiunzioneBasePerCalcoli.Diagonale
                ' The cut goes from the outer-border vertex to the inner-border vertex with the
                ' same index, so both borders must keep matching vertex numbering.
                oGiunzione.puntoEsterno = cornice.bordoEsterno.getVertice(giunzioneIndex).punto
                oGiunzione.puntoInterno = cornice.bordoInterno.getVertice(giunzioneIndex).punto
                oGiunzione.riferimentoPerBordoDiGiunzione = New Bordo.RiferimentiDelTrattoDiBordo()

            Case SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
                oGiunzione.puntoEsterno = puntiIntersezione.puntoEsterno
                ' When giunzioneIndex equals the element index, the joint is at the element's
                ' start vertex, where the element is the outgoing side and the neighbour is the
                ' previous side. Otherwise the joint is at the end vertex, and the neighbour is
                ' the following side.
                If giunzioneIndex = indexElementoDaGenerare Then
                    oGiunzione.puntoInterno = puntiIntersezione.puntoEsternoProlungamentoElementoUscente
                    If bGiunzioneConArco Then
                        oGiunzione.riferimentoPerBordoDiGiunzione = New Bordo.RiferimentiDelTrattoDiBordo()
                    Else
                        oGiunzione.riferimentoPerBordoDiGiunzione = cornice.bordoEsterno.getVerticePrecedente(indexElementoDaGenerare).TrattoDiBordo.getRiferimentoDelBordo()
                    End If
                Else
                    oGiunzione.puntoInterno = puntiIntersezione.puntoEsternoProlungamentoElementoEntrante
                    If bGiunzioneConArco Then
                        oGiunzione.riferimentoPerBordoDiGiunzione = New Bordo.RiferimentiDelTrattoDiBordo()
                    Else
                        oGiunzione.riferimentoPerBordoDiGiunzione = cornice.bordoEsterno.getVerticeSuccessivo(indexElementoDaGenerare).TrattoDiBordo.getRiferimentoDelBordo()
                    End If
                End If

            Case SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
                ' This case mirrors BordoEsterno. The inner intersection point stays fixed, the
                ' outer point moves to a prolongation with entrante and uscente swapped, and the
                ' reference comes from the inner border.
                oGiunzione.puntoInterno = puntiIntersezione.puntoInterno
                If giunzioneIndex = indexElementoDaGenerare Then
                    oGiunzione.puntoEsterno = puntiIntersezione.puntoEsternoProlungamentoElementoEntrante
                    If bGiunzioneConArco Then
                        oGiunzione.riferimentoPerBordoDiGiunzione = New Bordo.RiferimentiDelTrattoDiBordo()
                    Else
                        oGiunzione.riferimentoPerBordoDiGiunzione = cornice.bordoInterno.getVerticePrecedente(indexElementoDaGenerare).TrattoDiBordo.getRiferimentoDelBordo()
                    End If
                Else
                    oGiunzione.puntoEsterno = puntiIntersezione.puntoEsternoProlungamentoElementoUscente
                    If bGiunzioneConArco Then
                        oGiunzione.riferimentoPerBordoDiGiunzione = New Bordo.RiferimentiDelTrattoDiBordo()
                    Else
                        oGiunzione.riferimentoPerBordoDiGiunzione = cornice.bordoInterno.getVerticeSuccessivo(indexElementoDaGenerare).TrattoDiBordo.getRiferimentoDelBordo()
                    End If
                End If

            Case Else
                Throw New Exception("Tipo giunzione non riconosciuto!")
        End Select

        Return oGiunzione

    End Function

    ''' <summary>
    ''' genera un elemento il cui percorso grafico segue il bordo indicato
    ''' </summary>
    ''' <param name="optVisualizzaSoloSeEvidenziato">serve per nascondere elementi privi di utilità ma utilizzati in speciali condizioni, per agevolare la lettura degli elementi a video o in stampa</param>
    Friend Shared Function generaElementoDefinitoDaiBordi(ByVal bordoEsterno As Bordo, Optional ByVal optVisualizzaSoloSeEvidenziato As Boolean = False) As Elemento

        ' Makes a closed path from a border: a begin command, one command per vertex from that
        ' vertex to its successor, then a close command. Despite the loop comment, any vertex
        ' count works, and each arc side becomes an arc command.
        Dim el As New Elemento
        el.bordo = bordoEsterno
        el.bDisegnaSoloSeElementoEvidenziato = optVisualizzaSoloSeEvidenziato

        Dim oBegin As New Elemento.CommandDrawBeginGraphicPath(el)
        el.addDrawCommand(oBegin)

        For Index As Integer = 0 To bordoEsterno.getNumeroDiVertici() - 1  'genero un percorso grafico rettangolare

            If TypeOf bordoEsterno.getVertice(Index).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco Then
                Dim ElPerGiunzione As New Elemento.commandDrawArco(el)
                Dim Arco = DirectCast(bordoEsterno.getVertice(Index).TrattoDiBordo, Bordo.TrattoDiBordo_Arco)
                ' The arc takes its real start, centre and direction from the tratto, but its end
                ' is set to the next vertex so that consecutive commands meet exactly. The points
                ' list holds only the start and end.
                ElPerGiunzione.setBordoArcoRegolare_by_CentroEPunto(Arco.puntoInizioReale, Arco.puntoCentroReale, Arco.direzioneDiPercorrenza)
                ElPerGiunzione.puntoFineReale = bordoEsterno.getVerticeSuccessivo(Index).punto
                ElPerGiunzione.points.Add(ElPerGiunzione.puntoInizioReale)
                ElPerGiunzione.points.Add(ElPerGiunzione.puntoFineReale)
                el.addDrawCommand(ElPerGiunzione)
            Else
                Dim ElPerGiunzione As Elemento.CommandDraw = New Elemento.commandDrawLine(el)
                ElPerGiunzione.points.Add(bordoEsterno.getVertice(Index).punto)  'cornice affiancata
                ElPerGiunzione.points.Add(bordoEsterno.getVerticeSuccessivo(Index).punto) 'cornice affiancante
                el.addDrawCommand(ElPerGiunzione)
            End If

        Next

        Dim oEnd As New Elemento.CommandDrawClosenGraphicPath(el)
        el.addDrawCommand(oEnd)

        Return el

    End Function


    ''' <summary>
    ''' Draws the X decoration as two lines, inner-border vertex 0 to 2 and vertex 1 to 3. These are
    ''' the diagonals of a four-vertex panel, and the inner border needs at least four vertices.
    ''' </summary>
    Private Sub generaDecoro_x_BugnaX(ByVal pannello As Pannello)
        Dim el As New Elemento
        el.SetColoreSfondo_FromStr(pannello.getColore())
        el.Descrizione = "Bugnatura X"
        el.rifSerramentoItem = pannello
        el.ForeColor = getColorePerDecori_as_Argb(pannello.getColore())
        el.PenWidth = 2
        el.ElementType = "DE"
        pannello.listaElementiPerIlDisegno.Add(el)

        Dim oCommand As New Elemento.commandDrawLine(el)
        oCommand.points.Add(pannello.getBordoInterno().getVertice(0).punto)
        oCommand.points.Add(pannello.getBordoInterno().getVertice(2).punto)
        el.addDrawCommand(oCommand)

        oCommand = New Elemento.commandDrawLine(el)
        oCommand.points.Add(pannello.getBordoInterno().getVertice(1).punto)
        oCommand.points.Add(pannello.getBordoInterno().getVertice(3).punto)
        el.addDrawCommand(oCommand)

    End Sub
    Private Sub generaDecoro_x_BugnaDiam(ByVal pannello As Pannello)

        'copio i punti del bordo interno del pannello in un bordo utile per generare dei commandDraw di tipo Line
        Dim Cornice As New Cornice(Nothing)
        ' The panel's inner border becomes the outer border of a temporary frame with no parent.
        ' Its sides are only used to build the bevel line commands.
        Cornice.bordoEsterno = pannello.getBordoInterno
        For index = 0 To Cornice.getNumeroDiVertici - 1
            ' Every side gets the same section of 50. generaBordoInterno_da_BordoEserno_e_Sezioni
            ' then derives the inner border from those sections, and
            ' aggiungiDrawCommand_x_BordoBugna reads that border side by side.
            Cornice.setSezioneDelLato_PerElementoInterno(index, 50)
        Next

        Cornice.generaBordoInterno_da_BordoEserno_e_Sezioni()

        Dim el As New Elemento
        el.rifSerramentoItem = pannello
        el.Descrizione = "Bugna Diamantata"
        el.ForeColor = getColorePerDecori_as_Argb(pannello.getColore())
        el.PenWidth = 2
        el.ElementType = "DE"
        pannello.listaElementiPerIlDisegno.Add(el)

        'aggiungo Drawcommand per ogni lato della bugna
        For index = 0 To Cornice.getNumeroDiVertici - 1
            aggiungiDrawCommand_x_BordoBugna(el, Cornice, index)
        Next

    End Sub
    ''' <summary>
    ''' Fixed horizontal lines are the generic line decoration at 0 degrees.
    ''' </summary>
    Private Sub generaDecoroPannello_LineeOrizzontaliFisse(ByVal pannello As Pannello, ByVal ElementoBordo As Elemento)
        generaDecoroPannello_LineeDiagonali(pannello, 0, ElementoBordo)
    End Sub
    ''' <summary>
    ''' Vertical slats are the generic line decoration at 90 degrees.
    ''' </summary>
    Private Sub generaDecoroPannello_SteccheVerticaliFisse(ByVal pannello As Pannello, ElementoBordo As Elemento)
        generaDecoroPannello_LineeDiagonali(pannello, 90, ElementoBordo)
    End Sub
    ''' <summary>
    ''' Without an angle, the line decoration defaults to 45 degrees.
    ''' </summary>
    Private Sub generaDecoroPannello_LineeDiagonali(ByVal pannello As Pannello, ByVal ElementoBordo As Elemento)
        generaDecoroPannello_LineeDiagonali(pannello, 45, ElementoBordo)
    End Sub

    Private Sub generaDecoroPannello_LineeDiagonali(ByVal pannello As Pannello, ByVal angolo_gradi As Decimal, ByVal ElementoBordo As Elemento)

        ' The clipping polygon comes from the drawn border element, while the sweep range comes
        ' from the extents of the panel's outer border.
        Dim PuntiDelBordo() As myPoint = GetPuntiDelBordo(ElementoBordo)

        Dim estremi As Estremi = pannello.getBordoEsterno.getEstremi_ConAnalisiDeiBordi()
        Dim passoStecche As Decimal? = pannello.getStecche_Passo()
        ' A panel without a pitch uses 70, and a negative first-slat height is replaced by the
        ' pitch.
        If passoStecche Is Nothing Then passoStecche = 70
        Dim HPrimoElemento As Decimal = pannello.getHDellaPrimaStecca(passoStecche)
        If HPrimoElemento < 0 Then HPrimoElemento = passoStecche

        ' With fill off, no extra closing line is added near the top for horizontal lines.
        Dim optVisualizzaLineaMenteOriizontale As Boolean = False
        Dim ListaDiPuntiDaCollegare As List(Of CoppiaPunti) = getListaCoppiaPunti_x_LineeIntersezione(angolo_gradi, HPrimoElemento, passoStecche, PuntiDelBordo, estremi, optVisualizzaLineaMenteOriizontale)

        Dim el As New Elemento
        el.Descrizione = "Decoro pannello con linee"
        el.rifSerramentoItem = pannello
        el.ElementType = "DE"
        el.ForeColor = getColorePerDecori_as_Argb(pannello.getColore())
        pannello.listaElementiPerIlDisegno.Add(el)

        For Each oCoppiaPunti As CoppiaPunti In ListaDiPuntiDaCollegare
            Dim oCommand As New Elemento.commandDrawLine(el)
            oCommand.points.Add(oCoppiaPunti.p1)
            oCommand.points.Add(oCoppiaPunti.p2)
            el.addDrawCommand(oCommand)
        Next

    End Sub
    ''' <summary>
    ''' Flattens the non-auxiliary commands of a border element into a closed polygon. An arc
    ''' contributes its real points. A line contributes only its first point, because its end is the
    ''' start of the next command.
    ''' </summary>
    Private Function GetPuntiDelBordo(ByVal ElementoBordo As Elemento) As myPoint()
        Dim lista() As myPoint = Nothing
        For i = 0 To ElementoBordo.getDrawCommandsNumber - 1  'riporto la fustella originale (escludendo elementi ausiliari)
            Dim oCommand As Elemento.CommandDraw = DirectCast(ElementoBordo.getDrawCommand(i), Elemento.CommandDraw)
            If Not oCommand.IsDrawingCommandDiSupporto() Then
                If TypeOf oCommand Is Elemento.commandDrawArco Then
                    DirectCast(oCommand, Elemento.commandDrawArco).AddRealPointsToList(lista)
                Else
                    addPointToArray_WhenDifferentFormLastPoint(lista, oCommand.points(0))
                End If
            End If
        Next
        ' Repeating the first point closes the polygon, so getCoppiaPuntiSulBordo also tests the
        ' last side. At least one non-auxiliary command is required.
        addPointToArray_WhenDifferentFormLastPoint(lista, lista(0))
        Return lista
    End Function

    ''' <summary>
    ''' Sweeps parallel lines at angolo_gradi across the extents and returns their clipped segments.
    ''' Below 90 degrees the lines pass through the left edge (X = XMin) and step up in Y; above 0
    ''' degrees they pass through the bottom edge (Y = YMin) and step along X. At 45 degrees both
    ''' sweeps run, covering the panel from two sides.
    ''' </summary>
    Private Function getListaCoppiaPunti_x_LineeIntersezione(ByVal angolo_gradi As Decimal, ByVal HPrimoElemento As Decimal, ByVal passo As Decimal, ByVal PuntiDelBordo() As myPoint, ByVal estremi As Estremi, ByVal bOpzioneFill As Boolean) As List(Of CoppiaPunti)
        Dim Lista As New List(Of CoppiaPunti)

        Dim PuntoStart As New myPoint()
        PuntoStart.X = estremi.XMin
        PuntoStart.Y = estremi.YMin
        Dim PuntoInizio As New myPoint

        ' A zero pitch would never advance the loops below, so it falls back to 70.
        If passo = 0 Then passo = 70

        If angolo_gradi < 90 Then
            Dim angolo_retta As Decimal = Decimal.Add(angolo_gradi, 90) * CalcoliSuAngoli.convert_DA_GRADI_a_RADIANTI
            Dim z As Decimal = CalcoliSuAngoli.convert_DA_GRADI_a_RADIANTI * angolo_gradi
            Dim deltaY As Decimal = passo * Math.Sin(angolo_retta)

            PuntoInizio.X = PuntoStart.X
            PuntoInizio.Y = PuntoStart.Y
            Do While True
                ' The first line starts one pitch above YMin. For example, with Y from 0 to 200
                ' and pitch 70, lines run at Y 70 and 140, and Y 210 ends the loop. A line that
                ' misses the polygon also ends this sweep.
                PuntoInizio.Y += passo
                If PuntoInizio.Y > estremi.YMax Then Exit Do
                Dim Retta = New Retta() With {.puntoPassanteDiOrigine = PuntoInizio, .angoloAlfa_radianti = z}
                Dim coppiaPunti As CoppiaPunti = Me.getCoppiaPuntiSulBordo(Retta, PuntiDelBordo)
                If IsNothing(coppiaPunti) Then Exit Do
                Lista.Add(coppiaPunti)
            Loop

            If angolo_gradi = 0 Then
                If bOpzioneFill Then
                    Dim LastY As Decimal
                    If Lista.Count > 0 Then LastY = Lista(Lista.Count - 1).p1.Y
                    Dim test As Decimal = estremi.YMax - LastY
                    If test > Decimal.Divide(passo, 5) Then
                        PuntoInizio.Y = estremi.YMax - 4
                        Dim Retta = New Retta() With {.puntoPassanteDiOrigine = PuntoInizio, .angoloAlfa_radianti = z}
                        Dim coppiaPunti As CoppiaPunti = Me.getCoppiaPuntiSulBordo(Retta, PuntiDelBordo)
                        If Not IsNothing(coppiaPunti) Then
                            Lista.Add(coppiaPunti)
                        End If
                    End If
                End If
            End If
        End If

        If angolo_gradi > 0 Then
            Dim angolo_retta As Decimal = (angolo_gradi - 90) * CalcoliSuAngoli.convert_DA_GRADI_a_RADIANTI
            Dim z As Decimal = CalcoliSuAngoli.convert_DA_GRADI_a_RADIANTI * angolo_gradi
            Dim deltaY As Decimal = passo * Math.Cos(angolo_retta)

            PuntoInizio.X = PuntoStart.X
            PuntoInizio.Y = PuntoStart.Y
            ' This sweep starts at XMin itself and only skips lines that miss the polygon. It
            ' stops once X passes XMax; for example, X from 0 to 300 with pitch 70 gives X 0, 70,
            ' 140, 210 and 280.
            Do While True
                Dim Retta = New Retta() With {.puntoPassanteDiOrigine = PuntoInizio, .angoloAlfa_radianti = z}
                Dim coppiaPunti As CoppiaPunti = Me.getCoppiaPuntiSulBordo(Retta, PuntiDelBordo)
                If Not IsNothing(coppiaPunti) Then
                    Lista.Add(coppiaPunti)
                End If

                PuntoInizio.X += passo
                If PuntoInizio.X > estremi.XMax Then Exit Do
            Loop
        End If

        Return Lista
    End Function
    ''' <summary>
    ''' Intersects the infinite line with each polygon side, skipping zero-length sides and sides
    ''' parallel to the line. Only hits that lie on the segment count.
    ''' </summary>
    Private Function getCoppiaPuntiSulBordo(ByVal Retta As Retta, ByVal PuntiDelBordo() As myPoint) As CoppiaPunti
        Dim coppiaPunti As New CoppiaPunti()
        For j = 0 To PuntiDelBordo.Length - 2
            Dim s As myPoint = PuntiDelBordo(j)
            Dim e As myPoint = PuntiDelBordo(j + 1)
            If isEqual(s.X, e.X) AndAlso isEqual(s.Y, e.Y) Then Continue For
            Dim RettaLatoCorniceEsterna As Retta = Retta.getRettaPassantePerDuePunti(s, e)
            If isAngoliParalleli_Radianti(RettaLatoCorniceEsterna.angoloAlfa_radianti, Retta.angoloAlfa_radianti) Then Continue For  'evito calcoli inutili

            Dim puntoIntersezione As myPoint = getPuntoIntersezioneFraRette(Retta, RettaLatoCorniceEsterna)
            If isPuntoSuSegmento(puntoIntersezione, s, e) = False Then Continue For

            ' The first hit becomes p1. A second hit at the same point, as when the line passes
            ' through a vertex shared by two sides, is ignored. The first distinct hit becomes p2
            ' and ends the search.
            If coppiaPunti.p1 Is Nothing Then
                coppiaPunti.p1 = puntoIntersezione
            Else
                If isEqual(coppiaPunti.p1.X, puntoIntersezione.X) AndAlso isEqual(coppiaPunti.p1.Y, puntoIntersezione.Y) Then
                Else
                    coppiaPunti.p2 = puntoIntersezione
                    Return coppiaPunti
                End If
            End If
        Next

        ' Fewer than two distinct hits gives Nothing. On a non-convex border only the first two
        ' hits are ever used.
        Return Nothing
    End Function

    ''' <summary>
    ''' Draws horizontal slats with fill on, so the top band also gets a slat. For each clipped
    ''' line, two slanted lines join the previous slat's height (YMin at first) at points set
    ''' extraPoint inward to the ends of this line.
    ''' </summary>
    Private Sub generaDecoroPannello_SteccheOrizzontaliFisse(ByVal pannello As Pannello, ElementoBordo As Elemento)

        Dim estremi As Estremi = pannello.getBordoEsterno.getEstremi_ConAnalisiDeiBordi()
        Dim passoStecche As Decimal? = pannello.getStecche_Passo()
        Dim Numero As Integer? = pannello.getStecche_Numero()
        If passoStecche Is Nothing Then passoStecche = 70
        Dim HPrimoElemento As Decimal = pannello.getHDellaPrimaStecca(passoStecche)
        If HPrimoElemento < 0 Then HPrimoElemento = passoStecche

        If (Numero Is Nothing OrElse Numero = 0) AndAlso passoStecche.Value <> 0 Then Numero = CInt(pannello.getHMAX() / passoStecche)

        Dim el As New Elemento
        el.Descrizione = "Stecche Fisse"
        el.rifSerramentoItem = pannello
        el.ElementType = "DE"
        el.ForeColor = getColorePerDecori_as_Argb(pannello.getColore())
        pannello.listaElementiPerIlDisegno.Add(el)

        Dim Yrif As Decimal = estremi.YMin
        Dim YIniNuovaStecca As Decimal = estremi.YMin

        'aggiungo eventualmente i sottoelementi per rappresentare Binario o lunotto
        Dim extraPoint As Decimal = pannello.getIncastroPannello() * 3
        ' extraPoint is three times the panel's incastro with a floor of 40. For example, an
        ' incastro of 10 gives 30, which is raised to 40.
        If extraPoint < 40 Then extraPoint = 40

        Dim PuntiDelBordo() As myPoint = GetPuntiDelBordo(ElementoBordo)
        Dim optVisualizzaLineaMenteOriizontale As Boolean = True
        Dim ListaStecchePerOrizzontali = getListaCoppiaPunti_x_LineeIntersezione(0, HPrimoElemento, passoStecche, PuntiDelBordo, estremi, optVisualizzaLineaMenteOriizontale)

        For Each oCoppiaPunti As CoppiaPunti In ListaStecchePerOrizzontali
            Yrif = oCoppiaPunti.p1.Y

            Dim oCommand As Elemento.CommandDraw = New Elemento.commandDrawLine(el)
            oCommand.points.Add(oCoppiaPunti.p1)
            oCommand.points.Add(oCoppiaPunti.p2)
            el.addDrawCommand(oCommand)

            oCommand = New Elemento.commandDrawLine(el)
            ' Example: for a slat from (0,70) to (300,70) with extraPoint 40, the slanted lines
            ' run from (40,YMin) to (0,70) and from (260,YMin) to (300,70). The next slat starts
            ' from Y 70.
            oCommand.points.Add(New myPoint(oCoppiaPunti.p1.X + extraPoint, YIniNuovaStecca))
            oCommand.points.Add(New myPoint(oCoppiaPunti.p1.X, Yrif))
            el.addDrawCommand(oCommand)

            oCommand = New Elemento.commandDrawLine(el)
            oCommand.points.Add(New myPoint(oCoppiaPunti.p2.X - extraPoint, YIniNuovaStecca))
            oCommand.points.Add(New myPoint(oCoppiaPunti.p2.X, Yrif))
            el.addDrawCommand(oCommand)

            YIniNuovaStecca = Yrif
        Next

    End Sub

    Private Sub generaPannello_SteccheOrizzontaliMobili(ByVal pannello As Pannello, ElementoBordo As Elemento)

        ' The fixed slats come first, and then the bars are added as a separate element.
        generaDecoroPannello_SteccheOrizzontaliFisse(pannello, ElementoBordo)

        Dim estremi As Estremi = pannello.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato()

        ' The bar width is the gap between the parent's left vertex and the panel's left vertex
        ' plus 15, rounded by CInt, with a minimum of 10. For example, parent XMin 20 and panel
        ' XMin 0 give 35.
        Dim larghezza As Integer = CInt(pannello.getParent().getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().XMin - estremi.XMin + 15)
        If larghezza < 10 Then larghezza = 10

        'aggiungo eventualmente i sottoelementi per rappresentare Binario o lunotto
        Dim el As New Elemento
        pannello.listaElementiPerIlDisegno.Add(el)
        el.SetColoreBordo_FromStr("RGB: 0,0,0")
        el.SetColoreSfondo_FromStr("RGB:100,100,100")
        el.Descrizione = "BARRE_GRIGLIATO"
        ' The bar element is placed one drawing level above the panel.
        el.livelloPerDisegno = pannello.getLivelloPerDisegno() + 1
        el.ElementType = "AC"

        Dim oCommand2 As New Elemento.commandDrawRectangle(el)
        oCommand2.points.Add(New myPoint(estremi.XMin, estremi.YMin))
        ' The left bar runs up to YMax_a_SX, and the right bar below runs up to YMax_a_DX, so each
        ' follows the height of its own side.
        oCommand2.points.Add(New myPoint(estremi.XMin + larghezza, estremi.YMax_a_SX))
        el.addDrawCommand(oCommand2)

        oCommand2 = New Elemento.commandDrawRectangle(el)
        oCommand2.points.Add(New myPoint(estremi.XMax, estremi.YMin))
        oCommand2.points.Add(New myPoint(estremi.XMax - larghezza, estremi.YMax_a_DX))
        el.addDrawCommand(oCommand2)

    End Sub

    Private Sub generaPannello_SteccheOrizzontaliMobili_AstaCentrale(ByVal pannello As Pannello, ByVal ElementoBordo As Elemento)

        generaDecoroPannello_SteccheOrizzontaliFisse(pannello, ElementoBordo)

        ' Unlike the side-bar variant, the extents here take curved sides into account. The single
        ' bar spans the full height from YMin to YMax.
        Dim estremi As Estremi = pannello.getBordoEsterno.getEstremi_ConAnalisiDeiBordi()

        Dim larghezza As Integer = CInt(pannello.getParent().getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().XMin - estremi.XMin + 15)
        If larghezza < 10 Then larghezza = 10

        'aggiungo eventualmente i sottoelementi per rappresentare Binario o lunotto
        Dim el As New Elemento
        pannello.listaElementiPerIlDisegno.Add(el)
        el.SetColoreBordo_FromStr("RGB: 0,0,0")
        el.ElementType = "AC"
        el.SetColoreSfondo_FromStr("RGB:100,100,100")
        el.Descrizione = "BARRE_GRIGLIATO"
        el.livelloPerDisegno = pannello.getLivelloPerDisegno() + 1

        'coordinate barre
        Dim XMin As Integer = CInt((estremi.XMax + estremi.XMin) / 2 - larghezza / 2)
        Dim XMax As Integer = XMin + larghezza

        Dim oCommand2 As New Elemento.commandDrawRectangle(el)
        oCommand2.points.Add(New myPoint(XMin, estremi.YMin))
        oCommand2.points.Add(New myPoint(XMax, estremi.YMax))
        el.addDrawCommand(oCommand2)

    End Sub
    ''' <summary>
    ''' genero gli elementi che rappresentano i fili coprilfil presenti sulla luce (per tutte le ante del telaio)
    ''' </summary>
    Private Sub generaBordoPerFilettiFermaPannello(ByVal LuceInternaVisibile As Luce)

        ' The strip width is 15 on every side. The opening's inner border becomes the frame's
        ' inner border, and the outer border is derived from it through the sections.
        Dim sezione As Decimal = 15
        Dim bordo As Bordo = LuceInternaVisibile.getBordoInterno
        Dim cornice As New Cornice(Nothing)
        cornice.bordoInterno = bordo
        For i = 0 To bordo.getNumeroDiVertici - 1
            cornice.setSezioneDelLato_PerElementoEsterno(i, sezione)
        Next
        cornice.bordoEsterno = cornice.getBordoRidimensionato_By_Sezioni(bordo)

        Dim coloreCoprifilo As String = LuceInternaVisibile.getParentTelaio().getColore()

        ' With no line colour given, the elements below get a black border, and their pen width
        ' keeps its default.
        Dim optColoreLinea As String = Nothing

        Me.generaElementiPerFilettiFermaPannello(cornice, LuceInternaVisibile, coloreCoprifilo, optColoreLinea, Nothing)

    End Sub

    ''' <summary>
    ''' genero gli elementi che rappresentano i fili coprifilo
    ''' </summary>
    Private Sub generaElementiPerFilettiFermaPannello(ByVal corniceReale As Cornice, ByVal rifSerramentoItem As SerItem, ByVal opzColoreRiempimento As String, ByVal opzColoreLinea As String, ByVal opzSpessoreLinea As Integer?)

        ' Builds one element per vertex of corniceReale, and the arc or straight generator fills
        ' that element.
        NOTE_CoprilifilDellaLuce()

        'genero elementi grafici per i coprifili
        For i As Integer = 0 To corniceReale.getNumeroDiVertici() - 1

            Dim el As New Elemento
            el.Descrizione = "Filetto"
            el.ObjPart = "BR"
            el.rifSerramentoItem = rifSerramentoItem
            ' Level 900 and sub-order 999 put the strips at the top of the drawing order.
            el.livelloPerDisegno = 900
            el.subOrdinamento = 999

            If String.IsNullOrEmpty(opzColoreLinea) Then
                el.SetColoreBordo_FromStr("RGB: 0,0,0")
            Else
                el.SetColoreBordo_FromStr(opzColoreLinea)
            End If

            ' The pen width is set only when a value is given; otherwise the Elemento default
            ' applies.
            If opzSpessoreLinea IsNot Nothing Then el.PenWidth = opzSpessoreLinea

            el.SetColoreSfondo_FromStr(opzColoreRiempimento)


            NOTE_CoprilifilDellaLuce()
            If TypeOf corniceReale.bordoEsterno.getVertice(i).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco Then
                el.Descrizione &= " ARCO"
                Me.generaElementoAdArco_x_Telaio(corniceReale, i, rifSerramentoItem, el)
            Else
                el.Descrizione &= " Componente " & i.ToString
                Dim str = el.Descrizione
                ' The same frame is passed as both the adjacent and the reference frame.
                Me.impostaAffiancato_e_GeneraElementoRettangolare_x_TrattoDiBordo(corniceReale, corniceReale, i, rifSerramentoItem, el)
            End If

        Next


    End Sub
    ''' <summary>
    ''' restituisce il punto precedente in una lista di punti
    ''' </summary>
    Public Function getPuntoPrecedente(ByVal punti As List(Of Point), ByVal indice As Integer) As Point

        ' The lookup is cyclic: index 0 wraps to the last point, so with four points index 0 gives
        ' point 3. An empty list raises an exception.
        Dim pA As Point
        If indice = 0 Then
            pA = punti(punti.Count() - 1)
        Else
            pA = punti(indice - 1)
        End If
        Return pA
    End Function
    ''' <summary>
    ''' restituisce il punto successivo in una lista di punti
    ''' </summary>
    Public Function getPuntoSuccessivo(ByVal punti As List(Of Point), ByVal indice As Integer) As Point
        ' The last index wraps to the first point, so with four points index 3 gives point 0.
        Dim pB As Point
        If indice = punti.Count - 1 Then
            pB = punti(0)
        Else
            pB = punti(indice + 1)
        End If
        Return pB
    End Function
End Class
