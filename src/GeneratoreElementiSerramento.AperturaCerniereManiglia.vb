' Builds the drawing elements for panels, lights and sashes of a frame. Each generator creates an
' Elemento, sets its drawing level, colours and description, adds rectangle or arc draw commands
' built from the item's border vertices or extremes, and appends it to that item's
' listaElementiPerIlDisegno. For a sash, gesticeAperturaAnta reads the opening mode and the
' special options once and passes them to three generators in turn: opening mode, handle, then
' hinges. Hinge corners come from calcolaPuntiRiferimentoPerCerniere and the handle shape from
' calcolaPuntoRiferimentoPerManiglia. Both generators give their element type "AC".
Option Explicit On

Imports System.Collections.Generic

Partial Public Class GeneratoreElementiSerramento

    ''' <summary>
    ''' Walks the option codes in order and reacts only to "F", which adds a hole element. Other
    ''' codes are ignored. A list with "F" twice adds two identical hole elements to the panel.
    ''' </summary>
    Private Sub GestisciOpzioniDisegno_x_Pannello(Pan As Pannello, ByVal ListaOpzioniDis As List(Of String))

        Pannello.NOTE_OpzioniPerDisegnoPannello()
        For Each optD In ListaOpzioniDis

            If optD = "F" Then
                GestisciOpzioniDisegno_x_Foro(Pan)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Draws a circular hole as a single arc command on a new element at level 999. The element
    ''' keeps a reference to the panel, takes its stroke colour from the panel colour, and is filled
    ''' with the frame's void colour.
    ''' </summary>
    Private Sub GestisciOpzioniDisegno_x_Foro(Pan As Pannello)

        Dim daDisegnare As Elemento = New Elemento With {.rifSerramentoItem = Pan, .livelloPerDisegno = 999}
        daDisegnare.ForeColor = getColorePerDecori_as_Argb(Pan.getColore())
        daDisegnare.PenWidth = 2
        daDisegnare.SetColoreSfondo_FromStr(Pan.getSerramento().getColorePerVuoto())
        daDisegnare.Descrizione = "Foro nel pannello"

        ' Uses the vertex extremes with arcs ignored, so on an arched panel the hole is placed
        ' from the straight-edge bounding box and not from the curve.
        Dim estremiBordo As Estremi = Pan.getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato()
        Dim distCenX = 110
        Dim distCenY = 80
        ' The centre is horizontally midway and 80 + 110 = 190 above YMin, and the radius is
        ' distCenX. The circle therefore spans YMin+80 to YMin+300. For example, extremes X 0..600
        ' with YMin 0 give centre (300, 190) and radius 110.
        Dim centro As myPoint = New myPoint() With {.X = (estremiBordo.XMin + estremiBordo.XMax) / 2, .Y = estremiBordo.YMin + distCenY + distCenX}
        Dim cmdDrawCerchio = New Elemento.commandDrawArco(daDisegnare)
        cmdDrawCerchio.setBordoCerchio_by_Centro(centro, distCenX)
        daDisegnare.addDrawCommand(cmdDrawCerchio)

        Pan.listaElementiPerIlDisegno.Add(daDisegnare)
    End Sub

    ''' <summary>
    ''' Fills the light's inner border with the frame's void colour at level -999, so nothing is
    ''' added when the light has no inner border. Being Shared, it uses no generator state.
    ''' </summary>
    Friend Shared Sub GestisciRiempimentoLuce_con_Vuoto(ByVal objLuce As Luce)
        If IsNothing(objLuce.getBordoInterno()) Then
            Exit Sub
        End If

        ' The element's outline is built directly from the inner border's shape. The description
        ' then embeds the light's ID so the fill can be identified.
        Dim daDisegnare As Elemento = generaElementoDefinitoDaiBordi(objLuce.getBordoInterno(), False)
        daDisegnare.livelloPerDisegno = -999
        objLuce.listaElementiPerIlDisegno.Add(daDisegnare)
        daDisegnare.rifSerramentoItem = objLuce
        daDisegnare.Descrizione = "luce " & objLuce.getID() & " (vuota)"
        daDisegnare.SetColoreSfondo_FromStr(objLuce.getSerramento().getColorePerVuoto())
    End Sub

    'aggiunto gestione di apertura e manigliona
    Private Sub gesticeAperturaAnta(ByVal objAnta As Anta)

        ' A sash with no opening mode gets no opening, handle or hinge drawing at all. Later
        ' generators still re-check the mode because they can be called on their own.
        Dim modApertura As SerramentoTYPE.TipoApertura = objAnta.getModoApertura()
        If IsNothing(modApertura) Then
            Exit Sub
        End If

        ' The options dictionary may be Nothing. The handle and hinge generators check for this
        ' before reading options from it.
        Dim dictOpzioniSpec As Dictionary(Of String, String) = objAnta.getOpzioniSpecialiApertura()
        Me.generaModoAperturaPerAnta(objAnta, modApertura, dictOpzioniSpec)
        Me.generaManigliaPerAnta(objAnta, modApertura, dictOpzioniSpec)
        Me.generaCernierePerAnta(objAnta, modApertura, dictOpzioniSpec)
    End Sub

    ''' <summary>
    ''' Adds two hinge rectangles to the sash. It skips sashes whose options request hidden hinges,
    ''' sashes with no mode, fixed sashes and sliding sashes.
    ''' </summary>
    Private Sub generaCernierePerAnta(objAnta As Anta, ByVal modApertura As SerramentoTYPE.TipoApertura, dictOpzioniSpec As Dictionary(Of String, String))


        ' Reading the hidden-hinges option only when the dictionary exists keeps a sash without
        ' special options on the normal hinge path.
        If Not IsNothing(dictOpzioniSpec) Then
            If Anta.hasOpzioneApertura_CerniereNascoste(dictOpzioniSpec) Then
                Exit Sub
            End If
        End If

        If IsNothing(modApertura) Then
            Exit Sub
        End If

        If modApertura = SerramentoTYPE.TipoApertura.AperturaFisso Then
            Exit Sub
        End If

        If modApertura.IsAperturaScorrevole Then
            'le scorrevoli hanno cerniere nascoste.
            Exit Sub
        End If

        Dim daDisegnare As Elemento = New Elemento
        ' One level above the sash, so the hinges belong to the layer just over the sash that
        ' carries them.
        daDisegnare.livelloPerDisegno = objAnta.getLivelloPerDisegno() + 1
        daDisegnare.SetColoreSfondo_FromStr("RGB:100,100,100")
        daDisegnare.Descrizione = "CERNIERE"
        daDisegnare.ElementType = "AC"

        Dim sopra0 As myPoint = New myPoint()
        Dim sopra1 As myPoint = New myPoint()
        Dim sotto0 As myPoint = New myPoint()
        Dim sotto1 As myPoint = New myPoint()
        Dim rettSopra = New Elemento.commandDrawRectangle(daDisegnare)
        Dim rettSotto = New Elemento.commandDrawRectangle(daDisegnare)
        Dim sez = objAnta.telaio.getSezione()
        Dim ottaLargCer = 70
        Dim SportoX As Integer = 15
        ' Always returns two points. Index 0 feeds the upper hinge (sopra) and index 1 the lower
        ' one (sotto), so the indexing below cannot go out of range.
        Dim puntiRifCern As List(Of myPoint) = Me.calcolaPuntiRiferimentoPerCerniere(objAnta, modApertura)
        ' Hinges are SportoX = 15 deep and ottaLargCer = 70 long. Left-hinged modes put them left
        ' of the reference points and right-hinged modes to the right. The upper hinge grows
        ' toward lower Y and the lower one toward higher Y. Tilt hinges lie along X, 70 long and
        ' 15 toward lower Y, or toward higher Y for VASR. For example, a left reference point
        ' (0, 1000) gives upper corners (0, 1000) and (-15, 930). Modes not listed leave all four
        ' corners as constructed.
        Select Case modApertura
            Case SerramentoTYPE.TipoApertura.AperturaSX, SerramentoTYPE.TipoApertura.AperturaSX_a_Spingere, SerramentoTYPE.TipoApertura.AperturaDKS, SerramentoTYPE.TipoApertura.AperturaIncernierataSX
                sopra0 = puntiRifCern(0).GetClone()

                sopra1.X = puntiRifCern(0).X - SportoX
                sopra1.Y = puntiRifCern(0).Y - ottaLargCer

                sotto0 = puntiRifCern(1).GetClone()
                sotto1.X = puntiRifCern(1).X - SportoX
                sotto1.Y = puntiRifCern(1).Y + ottaLargCer

            Case SerramentoTYPE.TipoApertura.AperturaDX, SerramentoTYPE.TipoApertura.AperturaDX_a_Spingere, SerramentoTYPE.TipoApertura.AperturaDKD, SerramentoTYPE.TipoApertura.AperturaIncernierataDX
                sopra0 = puntiRifCern(0)
                sopra1.X = puntiRifCern(0).X + SportoX
                sopra1.Y = puntiRifCern(0).Y - ottaLargCer

                sotto0 = puntiRifCern(1)
                sotto1.X = puntiRifCern(1).X + SportoX
                sotto1.Y = puntiRifCern(1).Y + ottaLargCer

            Case SerramentoTYPE.TipoApertura.AperturaVAS, SerramentoTYPE.TipoApertura.AperturaVAS_DX, SerramentoTYPE.TipoApertura.AperturaVAS_SX
                sopra0 = puntiRifCern(0)
                sopra1.X = puntiRifCern(0).X + ottaLargCer
                sopra1.Y = puntiRifCern(0).Y - SportoX

                sotto0 = puntiRifCern(1)
                sotto1.X = puntiRifCern(1).X + ottaLargCer
                sotto1.Y = puntiRifCern(1).Y - SportoX

            Case SerramentoTYPE.TipoApertura.AperturaVASR
                sopra0 = puntiRifCern(0)
                sopra1.X = puntiRifCern(0).X + ottaLargCer
                sopra1.Y = puntiRifCern(0).Y + SportoX

                sotto0 = puntiRifCern(1)
                sotto1.X = puntiRifCern(1).X + ottaLargCer
                sotto1.Y = puntiRifCern(1).Y + SportoX

        End Select

        ' Each rectangle is defined by two opposite corners, the reference corner and the offset
        ' corner computed above.
        rettSopra.points.Add(sopra0)
        rettSopra.points.Add(sopra1)

        rettSotto.points.Add(sotto0)
        rettSotto.points.Add(sotto1)

        daDisegnare.addDrawCommand(rettSopra)
        daDisegnare.addDrawCommand(rettSotto)

        objAnta.listaElementiPerIlDisegno.Add(daDisegnare)
    End Sub

    ''' <summary>
    ''' Picks the hinge anchors from the sash's inner border vertices. Right-hinged modes use
    ''' vertices 2 and 3, and left-hinged modes use vertices 1 and 0. The tilt modes use points
    ''' along the edge, offset in X. A mode not listed returns two default-constructed points.
    ''' </summary>
    Private Function calcolaPuntiRiferimentoPerCerniere(objAnta As Anta, ByVal modApertura As SerramentoTYPE.TipoApertura) As List(Of myPoint)

        Dim listaRif As List(Of myPoint) = New List(Of myPoint)
        Dim pRifCerniera1 As New myPoint()
        Dim pRifCerniera2 As New myPoint()

        Dim sL As Decimal = Math.Abs(objAnta.getBordoInterno().getVertice(0).punto.Y - objAnta.getBordoInterno().getVertice(1).punto.Y)
        Dim sZ As Decimal = Math.Abs(objAnta.getBordoInterno().getVertice(1).punto.X - objAnta.getBordoInterno().getVertice(2).punto.X)

        ' dis stays 0 for side-hinged modes, so the +dis and -dis below leave the anchors exactly
        ' on the vertices.
        Dim dis As Integer = 0
        Select Case modApertura
            Case SerramentoTYPE.TipoApertura.AperturaDX, SerramentoTYPE.TipoApertura.AperturaDX_a_Spingere, SerramentoTYPE.TipoApertura.AperturaDKD, SerramentoTYPE.TipoApertura.AperturaIncernierataDX

                pRifCerniera1.Y = objAnta.getBordoInterno().getVertice(2).punto.Y - dis
                pRifCerniera1.X = objAnta.getBordoInterno().getVertice(2).punto.X

                pRifCerniera2.Y = objAnta.getBordoInterno().getVertice(3).punto.Y + dis
                pRifCerniera2.X = objAnta.getBordoInterno().getVertice(3).punto.X

            Case SerramentoTYPE.TipoApertura.AperturaSX, SerramentoTYPE.TipoApertura.AperturaSX_a_Spingere, SerramentoTYPE.TipoApertura.AperturaDKS, SerramentoTYPE.TipoApertura.AperturaIncernierataSX
                pRifCerniera1.Y = objAnta.getBordoInterno().getVertice(1).punto.Y - dis
                pRifCerniera1.X = objAnta.getBordoInterno().getVertice(1).punto.X

                pRifCerniera2.Y = objAnta.getBordoInterno().getVertice(0).punto.Y + dis
                pRifCerniera2.X = objAnta.getBordoInterno().getVertice(0).punto.X

            ' The first anchor sits 70 in from vertex 0 and the second 140 in from vertex 3.
            ' Because the caller extends each hinge +70 in X, both hinges end 70 from their
            ' corner. For example, vertex 0 at X 0 and vertex 3 at X 800 give hinges over X
            ' 70..140 and 660..730.
            Case SerramentoTYPE.TipoApertura.AperturaVAS, SerramentoTYPE.TipoApertura.AperturaVAS_DX, SerramentoTYPE.TipoApertura.AperturaVAS_SX
                dis = 70
                pRifCerniera1.Y = objAnta.getBordoInterno().getVertice(0).punto.Y
                pRifCerniera1.X = objAnta.getBordoInterno().getVertice(0).punto.X + dis

                pRifCerniera2.Y = objAnta.getBordoInterno().getVertice(3).punto.Y
                pRifCerniera2.X = objAnta.getBordoInterno().getVertice(3).punto.X - 2 * dis
            ' Same X spacing as the other tilt modes, but both anchors take vertex 1's Y. The
            ' hinges then sit on the edge through vertex 1, and the caller grows them toward
            ' higher Y.
            Case SerramentoTYPE.TipoApertura.AperturaVASR
                dis = 70
                pRifCerniera1.Y = objAnta.getBordoInterno().getVertice(1).punto.Y
                pRifCerniera1.X = objAnta.getBordoInterno().getVertice(0).punto.X + dis

                pRifCerniera2.Y = objAnta.getBordoInterno().getVertice(1).punto.Y
                pRifCerniera2.X = objAnta.getBordoInterno().getVertice(3).punto.X - 2 * dis
        End Select

        listaRif.Add(pRifCerniera1)
        listaRif.Add(pRifCerniera2)

        Return listaRif
    End Function


    ''' <summary>
    ''' Adds a handle element at level 999 whose shape depends on the sash's handle drawing type: a
    ''' panic bar, an espagnolette rod with grip, a horizontal lever, or, for any other type, the
    ''' default lever.
    ''' </summary>
    Private Sub generaManigliaPerAnta(objAnta As Anta, ByVal modApertura As SerramentoTYPE.TipoApertura, dictOpzioniSpec As Dictionary(Of String, String))

        SerramentoTYPE.TipoDisegnoManiglia.NOTE_TipoDisegnoManiglia()
        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()

        Dim tipoManigliaPrevista As String = Nothing
        ' An explicit handle type of "N" suppresses the handle. Without an explicit type, the
        ' handle also needs both a handle side and an opening mode. When an explicit type other
        ' than "N" is given, neither is required.
        If Not IsNothing(dictOpzioniSpec) Then
            tipoManigliaPrevista = Anta.getOpzioneApertura_TipoManiglia(dictOpzioniSpec)
        End If
        If Not IsNothing(tipoManigliaPrevista) Then
            If tipoManigliaPrevista = "N" Then
                Exit Sub
            End If
        Else
            If (IsNothing(objAnta.getLatoManiglia()) Or IsNothing(modApertura)) AndAlso IsNothing(tipoManigliaPrevista) Then Exit Sub
        End If

        ' The panic-bar variant gets a reddish fill and its own description. All others share the
        ' grey used by the hinges.
        Dim daDisegnare As Elemento = New Elemento
        daDisegnare.livelloPerDisegno = 999
        daDisegnare.ElementType = "AC"
        If objAnta.getTipoDisegnoManiglia() = SerramentoTYPE.TipoDisegnoManiglia.Antipanico Then
            daDisegnare.Descrizione = "MANIGLIONE ANTIPANICO"
            daDisegnare.SetColoreSfondo_FromStr("RGB:255,100,100")
        Else
            daDisegnare.SetColoreSfondo_FromStr("RGB:100,100,100")
            daDisegnare.Descrizione = "MANIGLIA"
        End If

        Dim sez = objAnta.telaio.getSezione()

        Dim puntoRifManiglia As myPoint = New myPoint
        ' The handle's grip and lever coordinates are relative to this point. The panic bar uses
        ' only its Y, and the espagnolette grip uses only its Y.
        puntoRifManiglia = Me.calcolaPuntoRiferimentoPerManiglia(objAnta)

        Dim pi0 As myPoint = New myPoint()
        Dim pi1 As myPoint = New myPoint()
        Dim p0 As myPoint = New myPoint()
        Dim p1 As myPoint = New myPoint()
        Dim ps0_sx As myPoint = New myPoint()
        Dim ps1_sx As myPoint = New myPoint()
        Dim ps0 As myPoint = New myPoint()
        Dim ps1 As myPoint = New myPoint()
        Dim larr As Integer = 50
        Dim pdx0 As myPoint = New myPoint()
        Dim pdx1 As myPoint = New myPoint()
        Dim pa0 As myPoint = New myPoint()
        Dim pa1 As myPoint = New myPoint()

        Me.AAA_NoteDisegnoAffiancatiAggiuntiConSormonto()

        SerramentoTYPE.TipoDisegnoManiglia.NOTE_TipoDisegnoManiglia()
        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()


        ' The panic bar spans the outer border 30 in from each side and is 50 tall, centred on the
        ' reference Y. It has a 30-wide block at each end. For example, X 0..1000 and reference Y
        ' 1000 give bar (970,975)-(30,1025), right block (970,975)-(940,1025) and left block
        ' (30,975)-(60,1025).
        If objAnta.getTipoDisegnoManiglia() = SerramentoTYPE.TipoDisegnoManiglia.Antipanico Then
            Dim bord As Bordo = objAnta.getBordoEsterno()
            ps0.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMax - 30
            ps0.Y = puntoRifManiglia.Y - larr / 2

            ps1.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMin + 30
            ps1.Y = puntoRifManiglia.Y + larr / 2

            pdx0.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMax - 30
            pdx0.Y = puntoRifManiglia.Y - larr / 2

            pdx1.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMax - 60
            pdx1.Y = puntoRifManiglia.Y + larr / 2

            pa0.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMin + 30
            pa0.Y = puntoRifManiglia.Y - larr / 2

            pa1.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMin + 60
            pa1.Y = puntoRifManiglia.Y + larr / 2
        Else
            ' The espagnolette rod is a 10-wide strip centred half a frame section in from the
            ' handle-side outer edge. It runs from YMin up to that side's YMax. For example, XMax
            ' 1000 with section 80 on the right gives X 955..965. A top or bottom handle side
            ' leaves the rod corners as constructed.
            If objAnta.getTipoDisegnoManiglia() = SerramentoTYPE.TipoDisegnoManiglia.Spagnoletta Then
                Select Case objAnta.getLatoManiglia()
                    Case SerramentoTYPE.LatoManiglia.ManigliaDestra

                        Dim bord As Bordo = objAnta.getBordoEsterno()
                        ps0_sx.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMax - objAnta.telaio.getSezione() / 2 - 5
                        ps0_sx.Y = bord.getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_DX

                        ps1_sx.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMax - objAnta.telaio.getSezione() / 2 + 5
                        ps1_sx.Y = bord.getEstremiDeiVertici_IgnoraBordoArcuato().YMin

                    Case SerramentoTYPE.LatoManiglia.ManigliaSinistra

                        Dim bord As Bordo = objAnta.getBordoEsterno()
                        ps0_sx.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMin + objAnta.telaio.getSezione() / 2 - 5
                        ps0_sx.Y = bord.getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_SX

                        ps1_sx.X = bord.getEstremiDeiVertici_IgnoraBordoArcuato().XMin + objAnta.telaio.getSezione() / 2 + 5
                        ps1_sx.Y = bord.getEstremiDeiVertici_IgnoraBordoArcuato().YMin

                End Select

                ' The grip is 30 wide and 40 tall. It is centred horizontally on the rod and
                ' vertically on the handle reference point.
                pi0.X = (ps0_sx.X + ps1_sx.X) / 2 - 15.0
                pi0.Y = puntoRifManiglia.Y - 20.0

                pi1.X = (ps0_sx.X + ps1_sx.X) / 2 + 15.0
                pi1.Y = puntoRifManiglia.Y + 20.0
            Else
                ' Around the reference point there is a 30 by 40 grip plus a 20-tall lever 110
                ' long. The lever extends 100 to the left for a right-side handle and 100 to the
                ' right otherwise. For example, reference (950, 1000) on the right gives a lever
                ' from (850, 990) to (960, 1010).
                If objAnta.getTipoDisegnoManiglia() = SerramentoTYPE.TipoDisegnoManiglia.Maniglia_Orizzontale Then
                    Select Case objAnta.getLatoManiglia()
                        Case SerramentoTYPE.LatoManiglia.ManigliaDestra
                            pi0.X = puntoRifManiglia.X - 15.0
                            pi0.Y = puntoRifManiglia.Y - 20.0

                            pi1.X = puntoRifManiglia.X + 15.0
                            pi1.Y = puntoRifManiglia.Y + 20.0

                            p0.X = puntoRifManiglia.X - 100
                            p0.Y = puntoRifManiglia.Y - 10.0

                            p1.X = puntoRifManiglia.X + 10.0
                            p1.Y = puntoRifManiglia.Y + 10.0
                        Case SerramentoTYPE.LatoManiglia.ManigliaSinistra
                            pi0.X = puntoRifManiglia.X - 15.0
                            pi0.Y = puntoRifManiglia.Y - 20.0

                            pi1.X = puntoRifManiglia.X + 15.0
                            pi1.Y = puntoRifManiglia.Y + 20.0

                            p0.X = puntoRifManiglia.X - 10.0
                            p0.Y = puntoRifManiglia.Y - 10.0

                            p1.X = puntoRifManiglia.X + 100
                            p1.Y = puntoRifManiglia.Y + 10.0
                        Case SerramentoTYPE.LatoManiglia.ManigliaSopra, SerramentoTYPE.LatoManiglia.ManigliaSotto

                            pi0.X = puntoRifManiglia.X - 15.0
                            pi0.Y = puntoRifManiglia.Y - 20.0

                            pi1.X = puntoRifManiglia.X + 15.0
                            pi1.Y = puntoRifManiglia.Y + 20.0

                            p0.X = puntoRifManiglia.X - 10.0
                            p0.Y = puntoRifManiglia.Y - 10.0

                            p1.X = puntoRifManiglia.X + 100
                            p1.Y = puntoRifManiglia.Y + 10.0
                    End Select
                Else
                    ' Default handle: the same 30 by 40 grip, with a lever 20 wide reaching 100
                    ' toward lower Y for left or right sides. For top or bottom sides the lever
                    ' reaches 100 toward lower X instead.
                    Select Case objAnta.getLatoManiglia()
                        Case SerramentoTYPE.LatoManiglia.ManigliaDestra
                            pi0.X = puntoRifManiglia.X - 15.0
                            pi0.Y = puntoRifManiglia.Y - 20.0

                            pi1.X = puntoRifManiglia.X + 15.0
                            pi1.Y = puntoRifManiglia.Y + 20.0

                            p0.X = puntoRifManiglia.X - 10.0
                            p0.Y = puntoRifManiglia.Y - 100

                            p1.X = puntoRifManiglia.X + 10.0
                            p1.Y = puntoRifManiglia.Y + 10.0

                        Case SerramentoTYPE.LatoManiglia.ManigliaSinistra
                            pi0.X = puntoRifManiglia.X - 15.0
                            pi0.Y = puntoRifManiglia.Y - 20.0

                            pi1.X = puntoRifManiglia.X + 15.0
                            pi1.Y = puntoRifManiglia.Y + 20.0

                            p0.X = puntoRifManiglia.X - 10.0
                            p0.Y = puntoRifManiglia.Y - 100

                            p1.X = puntoRifManiglia.X + 10.0
                            p1.Y = puntoRifManiglia.Y + 10.0
                        Case SerramentoTYPE.LatoManiglia.ManigliaSopra, SerramentoTYPE.LatoManiglia.ManigliaSotto
                            pi0.X = puntoRifManiglia.X - 15.0
                            pi0.Y = puntoRifManiglia.Y - 20.0

                            pi1.X = puntoRifManiglia.X + 15.0
                            pi1.Y = puntoRifManiglia.Y + 20.0

                            p0.X = puntoRifManiglia.X - 100
                            p0.Y = puntoRifManiglia.Y - 10.0

                            p1.X = puntoRifManiglia.X + 10.0
                            p1.Y = puntoRifManiglia.Y + 10.0
                    End Select
                End If
            End If
        End If

        ' Every command uses ObjectID 2. The base shape (panic bar or grip) goes on layer 2, and
        ' the end blocks, rod or lever go on layer 3. Only the panic-bar commands set their own
        ' BackColor, red for the bar and dark grey for the blocks.
        If objAnta.getTipoDisegnoManiglia() = SerramentoTYPE.TipoDisegnoManiglia.Antipanico Then

            Dim sotto = New Elemento.commandDrawRectangle(daDisegnare)

            sotto.ObjectID = 2
            sotto.LayerIndex = 2
            sotto.points.Add(ps0)
            sotto.points.Add(ps1)
            sotto.BackColor = Drawing.Color.Red.ToArgb()
            daDisegnare.addDrawCommand(sotto)

            Dim sopraDx = New Elemento.commandDrawRectangle(daDisegnare)
            sopraDx.ObjectID = 2
            sopraDx.LayerIndex = 3
            sopraDx.points.Add(pdx0)
            sopraDx.points.Add(pdx1)
            sopraDx.BackColor = Drawing.Color.DarkGray.ToArgb()
            daDisegnare.addDrawCommand(sopraDx)

            Dim sopraSx = New Elemento.commandDrawRectangle(daDisegnare)
            sopraSx.ObjectID = 2
            sopraSx.LayerIndex = 3
            sopraSx.points.Add(pa0)
            sopraSx.points.Add(pa1)
            sopraSx.BackColor = Drawing.Color.DarkGray.ToArgb()
            daDisegnare.addDrawCommand(sopraSx)

        Else
            Dim sotto = New Elemento.commandDrawRectangle(daDisegnare)

            sotto.ObjectID = 2
            sotto.LayerIndex = 2
            sotto.points.Add(pi0)
            sotto.points.Add(pi1)
            daDisegnare.addDrawCommand(sotto)

            ' The espagnolette draws the rod on layer 3. Every other non-panic type draws the
            ' lever rectangle p0/p1 there.
            If objAnta.getTipoDisegnoManiglia() = SerramentoTYPE.TipoDisegnoManiglia.Spagnoletta Then
                Dim sopra = New Elemento.commandDrawRectangle(daDisegnare)
                sopra.ObjectID = 2
                sopra.LayerIndex = 3
                sopra.points.Add(ps0_sx)
                sopra.points.Add(ps1_sx)
                daDisegnare.addDrawCommand(sopra)
            Else
                Dim sopra = New Elemento.commandDrawRectangle(daDisegnare)
                sopra.ObjectID = 2
                sopra.LayerIndex = 3
                sopra.points.Add(p0)
                sopra.points.Add(p1)
                daDisegnare.addDrawCommand(sopra)
            End If


        End If

        ' The handle element is appended after the opening-mode element and before the hinge
        ' element, following the call order in gesticeAperturaAnta.
        objAnta.listaElementiPerIlDisegno.Add(daDisegnare)


    End Sub




End Class
