Partial Public Class GeneratoreElementiSerramento


#Region "Bordi Luce Nominali"

    ''' <summary>
    ''' Y = 0 is the bottom, so the vertices run clockwise: bottom-left, top-left, top-right,
    ''' bottom-right. Side i goes from vertex i to the next one, and its frame side name is set at
    ''' vertex i: 0 left, 1 top, 2 right, 3 bottom.
    ''' </summary>
    Public Function getBordoTelaio_x_Trapezio(ser As StrutturaSerramento) As Bordo
        Dim RET As New Bordo(ser)

        Dim H_SX As Decimal = ser.getH_SX
        Dim H_DX As Decimal = ser.getH_DX
        Dim L As Decimal = ser.getL

        ' One height may be zero, which gives a triangle. For example, H_SX = 0 makes P1 and P2
        ' coincide, so side 0 has zero length.
        If L <= 0 OrElse H_SX < 0 OrElse H_DX < 0 OrElse (H_SX = 0 And H_DX = 0) Then
            Throw New Exception("Errore: L e H (H_SX o H_DX) devono avere valori maggiori di zero!")
        End If

        'IN SENSO ORARIO
        '  P1 ________ P4
        '    |        |
        '    |        |
        '  P2 ________ P3

        Dim P1 As Bordo.Vertice = RET.getNewVertice
        P1.punto = New myPoint

        P1.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P1.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(0))

        P1.punto.X = 0
        P1.punto.Y = 0
        RET.addVertice(P1)

        Dim P2 As Bordo.Vertice = RET.getNewVertice
        P2.punto = New myPoint

        P2.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P2.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(1))

        P2.punto.X = 0
        P2.punto.Y = H_SX
        RET.addVertice(P2)

        Dim P3 As Bordo.Vertice = RET.getNewVertice
        P3.punto = New myPoint

        P3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P3.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(2))

        P3.punto.X = L
        P3.punto.Y = H_DX
        RET.addVertice(P3)

        Dim P4 As Bordo.Vertice = RET.getNewVertice
        P4.punto = New myPoint

        P4.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P4.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(3))

        P4.punto.X = L
        P4.punto.Y = 0
        RET.addVertice(P4)

        Return RET
    End Function

    ''' <summary>
    ''' The arc replaces the top side, which starts at P2. Both upper corners sit at H_SX, so the
    ''' springing line is level whatever H_DX is.
    ''' </summary>
    Private Function getBordo_x_SerramentoFormaArco(ser As StrutturaSerramento, tipoArco As tipoArcoENUM) As Bordo
        Dim RET As New Bordo(ser)

        Dim strHSX As String = ser.getH_SX
        ' CInt rounds to a whole number, so a fractional height is not kept. Halves go to the even
        ' neighbour.
        Dim H_SX As Decimal = CInt(strHSX)

        Dim strHDX As String = ser.getH_DX
        Dim H_DX As Decimal = If(String.IsNullOrEmpty(strHDX), 0, CInt(strHDX))

        Dim L As Decimal = ser.getL

        'IN SENSO ORARIO
        '  P1 ________ Puc ________ P4
        '    |        |  /*\ |       |
        '    |        | /*|*\|       |
        '    |       /*\   |        |
        '    |      /* | *\|        |
        '  P2 ------- Pc ---------- P3

        Dim P1 As Bordo.Vertice = RET.getNewVertice
        P1.punto = New myPoint

        P1.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P1.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(0))

        P1.punto.X = 0
        P1.punto.Y = 0
        RET.addVertice(P1)

        Dim P2 As Bordo.Vertice = RET.getNewVertice
        P2.punto = New myPoint

        Dim tdb1 As Bordo.TrattoDiBordo_Arco = New Bordo.TrattoDiBordo_Arco

        P2.TrattoDiBordo = tdb1
        P2.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(1))

        P2.punto.X = 0
        P2.punto.Y = H_SX
        RET.addVertice(P2)

        Dim P3 As Bordo.Vertice = RET.getNewVertice
        P3.punto = New myPoint

        P3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P3.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(2))

        P3.punto.X = L
        P3.punto.Y = H_SX
        RET.addVertice(P3)

        Dim P4 As Bordo.Vertice = RET.getNewVertice
        P4.punto = New myPoint

        P4.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P4.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(3))

        P4.punto.X = L
        P4.punto.Y = 0
        RET.addVertice(P4)

        ' Midpoint of the springing line. For example, L = 1000 and H_SX = 1500 give Pc = (500,
        ' 1500).
        Dim Pc As myPoint = New myPoint((P2.punto.X + P3.punto.X) / 2, P2.punto.Y)

        If tipoArco = tipoArcoENUM.Regolare Then
            ' A centre at Pc and a start at P2 give radius L/2, and P3 lies opposite P2. With L =
            ' 1000 the arc rises 500 above the springing line.
            tdb1.setBordoArcoRegolare_by_CentroEPunto(P2.punto, Pc, utility.DirezioneDiPercorrenzaENUM.SensoOrario)
        Else
            Dim FRECCIA As Decimal = ser.getFRECCIA
            ' A lowered arc through P2 and P3, whose rise is FRECCIA instead of the full
            ' half-width.
            tdb1.setBordoArcoRibassato_by_PuntiEstremi(P2.punto, P3.punto, FRECCIA, utility.DirezioneDiPercorrenzaENUM.SensoOrario)
        End If

        Return RET
    End Function

    ''' <summary>
    ''' Five vertices: the top is split at a mid-width apex into two segments, and both carry frame
    ''' side name 1.
    ''' </summary>
    Private Function getBordo_x_SerramentoFormaLatoSuperioreSagomato(ser As StrutturaSerramento)
        Dim RET As New Bordo(ser)

        Dim H_SX As Decimal = ser.getH_SX
        Dim H_DX As Decimal = ser.getH_DX
        Dim L As Decimal = ser.getL

        If L <= 0 OrElse H_SX < 0 OrElse H_DX < 0 OrElse (H_SX = 0 And H_DX = 0) Then
            Throw New Exception("Errore: L e H (H_SX o H_DX) devono avere valori maggiori di zero!")
        End If

        'IN SENSO ORARIO

        Dim P1 As Bordo.Vertice = RET.getNewVertice
        P1.punto = New myPoint

        P1.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P1.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(0))

        P1.punto.X = 0
        P1.punto.Y = 0
        RET.addVertice(P1)

        Dim P2 As Bordo.Vertice = RET.getNewVertice
        P2.punto = New myPoint

        P2.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P2.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(1))

        P2.punto.X = 0
        P2.punto.Y = H_SX
        RET.addVertice(P2)

        Dim P3 As Bordo.Vertice = RET.getNewVertice
        P3.punto = New myPoint

        P3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P3.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(1))

        ' The apex sits at half the width. For example, L = 1200 gives X = 600.
        P3.punto.X = L / 2
        P3.punto.Y = H_DX + 200
        RET.addVertice(P3)

        ' P3 is reused for the next vertex. The apex vertex is already added, so reassigning the
        ' variable does not remove it.
        P3 = RET.getNewVertice
        P3.punto = New myPoint

        P3.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P3.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(2))

        P3.punto.X = L
        P3.punto.Y = H_DX
        RET.addVertice(P3)

        Dim P4 As Bordo.Vertice = RET.getNewVertice
        P4.punto = New myPoint

        P4.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        P4.TrattoDiBordo.setRiferimentiDelBordo(ser.getTelaio, ser.getTelaio.getNomeLocaleDelTrattoDiBordo_by_Index(3))

        P4.punto.X = L
        P4.punto.Y = 0
        RET.addVertice(P4)

        Return RET
    End Function


    'In questa gestione se la MISURA e DI ESTERNO ANTA si sottrae ai punti del bordo lo sormonto del rispettivo lato.
    'Il GIOCO tra reale e nominale, in altezza e in larghezza, è unico e poi viene ripartito in esterno anta del GruppoAnte
    'tramite i riferimenti sui bordi degli elementi dell'intestazione Kit e soprattutto della battuta Kit.
    Public Function getBordoEsternoReale_x_GruppoAnte(ByVal bordoLuceNominale As Bordo, ByVal gruppoAnte As GruppoAnte) As Bordo
        Dim RET As Bordo
        GestioneAlzantiScorrevoli.NOTE_Struttura_e_Dimensionamento()

        ' Only the window's own frame with EsternoAnte measures takes the nominal border as it is.
        ' The result is a clone, not the nominal border itself.
        If _serPrincipale.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.EsternoAnte AndAlso gruppoAnte.getParentTelaio.isTelaioDelSerramento() Then
            'Nel caso delle misure specificate a EsternoAnte, il bordo luce nominale è già impostato come Esterno reale.
            RET = bordoLuceNominale.getClone
        Else
            'Nel caso delle misure specificate a MezzoTelaio o Interno anta, calcolo il bordo luce reale togliendo ad ogni 
            'lato il suo sormonto specifico.
            GruppoAnte.NOTA_GestioneSormonti()
            ' The extremes are taken once, before the loop, so every side is classified against
            ' the same box.
            Dim estremiBordoNominale As Estremi = bordoLuceNominale.getEstremiDeiVertici_IgnoraBordoArcuato()

            'Creo una cornice temporanea solo per gestire le sezioni sui lati e poter usare la funzione
            Dim corniceTemp_con_SezioneLati As Cornice = New Cornice(gruppoAnte)

            For i As Integer = 0 To bordoLuceNominale.getNumeroDiVertici() - 1

                Dim P1 As myPoint = bordoLuceNominale.getVertice(i).punto
                Dim P2 As myPoint = bordoLuceNominale.getVerticeSuccessivo(i).punto

                Dim sormonto As Decimal = getSormontoDelLato_x_GruppoAnte(gruppoAnte, P1, P2, estremiBordoNominale)

                ' Section i holds the overlap of the side from vertex i to the next vertex.
                corniceTemp_con_SezioneLati.setSezioneDelLato_PerElementoEsterno(i, sormonto)
            Next

            'Utilizzo la cornice per ottenere il bordo REALE dall'NOMINALE applicando le sezioni dei lati
            RET = corniceTemp_con_SezioneLati.getBordoRidimensionato_By_Sezioni(bordoLuceNominale.getClone)
        End If

        Return RET
    End Function
    ''' <summary>
    ''' Classifies the side from P1 to P2 against the polygon's extremes. Only X equality counts as
    ''' vertical, so a sloped top side of a trapezoid is handled as a horizontal one.
    ''' </summary>
    Private Function getSormontoDelLato_x_GruppoAnte(ByVal gruppoAnteCorrente As GruppoAnte, ByVal myPoint1 As myPoint, ByVal myPoint2 As myPoint, ByVal estremiDelPoligono As Estremi) As Decimal
        Dim sormontoDaCalcolare As Decimal

        If utility.isEqual(myPoint1.X, myPoint2.X) Then
            'Verticale
            If utility.isEqual(myPoint1.X, estremiDelPoligono.XMin.Value) Then
                'Lato SINISTRO
                sormontoDaCalcolare = gruppoAnteCorrente.getSormontoSX
            Else
                'Lato DESTRO
                'NB: In PLASTICA l'ho GESTITO SOLO PER 2 ANTE A BATTENTE PROPORZIONALMENTE (Non può esisterer uno destro e uno sinistro diversi)
                sormontoDaCalcolare = gruppoAnteCorrente.getSormontoDX
            End If
        Else
            'Orizzontale
            If myPoint1.Y > estremiDelPoligono.YMax_a_SX OrElse
                utility.isEqual(myPoint1.Y, estremiDelPoligono.YMax_a_SX.Value) OrElse
                myPoint2.Y > estremiDelPoligono.YMax_a_SX OrElse
                utility.isEqual(myPoint2.Y, estremiDelPoligono.YMax_a_SX.Value) Then
                'Lato Orizzontale SUPERIORE a SX
                sormontoDaCalcolare = gruppoAnteCorrente.getSormontoSUP
                '-------------------------------------------------------------------------------------------------------------------------
            ElseIf myPoint1.Y > estremiDelPoligono.YMax_a_DX OrElse
            utility.isEqual(myPoint1.Y, estremiDelPoligono.YMax_a_DX.Value) OrElse
            myPoint2.Y > estremiDelPoligono.YMax_a_DX OrElse
            utility.isEqual(myPoint2.Y, estremiDelPoligono.YMax_a_DX.Value) Then
                'Lato Orizzontale SUPERIORE a DX
                sormontoDaCalcolare = gruppoAnteCorrente.getSormontoSUP
                '-------------------------------------------------------------------------------------------------------------------------
            ElseIf utility.isEqual(estremiDelPoligono.YMin.Value, 0) Then
                'Lato Orizzontale INFERIORE --> VALUTO L'ARIA SOTTOPORTA
                If (gruppoAnteCorrente.isAttivaGestioneAriaSottoporta = True) Then
                    ' The under-door air gap is negated so it works opposite to an overlap. For
                    ' example, a gap of 8 becomes a section of -8.
                    sormontoDaCalcolare = -(gruppoAnteCorrente.getAriaSottoporta())
                Else
                    sormontoDaCalcolare = gruppoAnteCorrente.getSormontoINF
                End If
            Else
                'Lato Orizzontale INFERIORE ma non da terra
                sormontoDaCalcolare = gruppoAnteCorrente.getSormontoINF
            End If
        End If

        Return sormontoDaCalcolare
    End Function

#End Region

#Region "Strutture Elementi Serramento"

    ''' <summary>
    ''' The nominal border for intersections is set before the outer and inner borders are computed
    ''' from it.
    ''' </summary>
    Public Sub setBordo_x_Pannello(bordoLuceNominale As Bordo, pannello As Pannello)
        pannello.setBordoNominalePerIntersezioni(bordoLuceNominale)

        Dim cornicePannello_con_Incastri As Cornice = New Cornice(pannello)

        Dim incastro_x_Pannello = pannello.getIncastroPannello

        For i As Integer = 0 To bordoLuceNominale.getNumeroDiVertici - 1
            Dim incastro As Decimal

            ' Sides that bear on the outer border get no inset.
            If bordoLuceNominale.getVertice(i).TrattoDiBordo.IncideSuBordoEsterno Then
                incastro = 0
            Else
                ' Bottom and top sides have their own insets. Every other position uses the
                ' general panel inset.
                Select Case bordoLuceNominale.getPosizione_by_IndiceDelLato(i)
                    Case "INF"
                        incastro = pannello.getIncastroPannello_LatoINF
                    Case "SUP"
                        incastro = pannello.getIncastroPannello_LatoSUP
                    Case Else
                        incastro = incastro_x_Pannello
                End Select
            End If

            cornicePannello_con_Incastri.setSezioneDelLato_PerElementoEsterno(i, incastro)
        Next

        ' A clone of the nominal border is resized, so the one passed in keeps its vertices.
        pannello.setBordoEsternoEdInterno(cornicePannello_con_Incastri.getBordoRidimensionato_By_Sezioni(bordoLuceNominale.getClone()))
    End Sub


    Private Sub impostaStrutturaPerTelaioStandard(telaioDaImpostare As Telaio)
        ' Drawing elements are cleared on every call, so repeated calls do not pile up elements.
        telaioDaImpostare.listaElementiPerIlDisegno.Clear()

        If _serPrincipale.forma = SerramentoTYPE.FormaSerramento.LatoSuperioreSagomato Then
            impostaStrutturaPerTelaioStandard_ConFormaSpeciale(telaioDaImpostare)
            Return
        End If

        Dim lstAffiancati As List(Of Affiancato) = New List(Of Affiancato)

        'ESTRAGGO la LUCE X Telai Standard
        Dim luceTelaioStandard As Luce = telaioDaImpostare.getLuceBordoEsterno_x_PerTelaiPersonalizzati

        'VERTICALI
        Dim AffiancatoSX As Affiancato = luceTelaioStandard.getAffiancatoInterno_by_Pos("SX")
        ' An existing member at the position is reused and only a missing one is created. Repeated
        ' calls therefore do not duplicate members.
        If utility.IsNothing(AffiancatoSX) Then
            ' Member names join the frame ID with a fixed suffix per position, for example ID &
            ' "__MNT_SX".
            AffiancatoSX = luceTelaioStandard.addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoInterno, telaioDaImpostare.getID & "__MNT_SX", "SX")
        End If
        lstAffiancati.Add(AffiancatoSX)

        'ORIZZONTALI
        Dim AffiancatoSUP As Affiancato = luceTelaioStandard.getAffiancatoInterno_by_Pos("SUP")
        If utility.IsNothing(AffiancatoSUP) Then
            AffiancatoSUP = luceTelaioStandard.addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoInterno, telaioDaImpostare.getID & "__TRAV_SUP", "SUP")
        End If
        lstAffiancati.Add(AffiancatoSUP)

        'VERTICALI
        Dim AffiancatoDX As Affiancato = luceTelaioStandard.getAffiancatoInterno_by_Pos("DX")
        If utility.IsNothing(AffiancatoDX) Then
            AffiancatoDX = luceTelaioStandard.addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoInterno, telaioDaImpostare.getID & "__MNT_DX", "DX")
        End If
        lstAffiancati.Add(AffiancatoDX)


        'In caso di TELAIO di una FINESTRA ad UNA ANTA, GESTISCO ANCHE IL BORDO INFERIORE.

        If telaioDaImpostare.isTelaioDiUnAnta() OrElse telaioDaImpostare.isCoverTelaioDiUnAnta OrElse (telaioDaImpostare.isTelaioDelSerramento() OrElse telaioDaImpostare.isCoverTelaioDelSerramento()) AndAlso _serPrincipale.tipo = SerramentoTYPE.TipoSerramento.Finestra Then
            Dim AffiancatoINF As Affiancato = luceTelaioStandard.getAffiancatoInterno_by_Pos("INF")
            If utility.IsNothing(AffiancatoINF) Then
                AffiancatoINF = luceTelaioStandard.addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoInterno, telaioDaImpostare.getID & "__TRAV_INF", "INF")
            End If
            lstAffiancati.Add(AffiancatoINF)
        End If

        ' The list order is left, top, right, then bottom when present. This list replaces the
        ' current members of the opening.
        luceTelaioStandard.setListaAffiancati(lstAffiancati)

    End Sub
    ''' <summary>
    ''' Members here are keyed by vertex index instead of by SX, SUP, DX or INF.
    ''' </summary>
    Private Sub impostaStrutturaPerTelaioStandard_ConFormaSpeciale(telaioDaImpostare As Telaio)

        Dim lstAffiancati As List(Of Affiancato) = New List(Of Affiancato)

        'ESTRAGGO la LUCE X Telai Standard
        Dim luceTelaioStandard As Luce = telaioDaImpostare.getLuceBordoEsterno_x_PerTelaiPersonalizzati

        Dim affiancatoCorrente As Affiancato

        For i As Integer = 0 To luceTelaioStandard.getBordoEsterno.getNumeroDiVertici - 1
            ' The Integer index becomes its string form, for example 2 gives "2", which is used as
            ' the position and in the name.
            Dim posAffiancato As String = i
            affiancatoCorrente = luceTelaioStandard.getAffiancatoInterno_by_Pos(posAffiancato)
            If utility.IsNothing(affiancatoCorrente) Then
                Dim nomeAffiancato As String = telaioDaImpostare.getID() & "__" & posAffiancato
                affiancatoCorrente = luceTelaioStandard.addAffiancato(SerramentoTYPE.TipoAffiancato.AffiancatoInterno, nomeAffiancato, posAffiancato)
            End If

            lstAffiancati.Add(affiancatoCorrente)
        Next

        luceTelaioStandard.setListaAffiancati(lstAffiancati)
    End Sub

    ''' <summary>
    ''' Quadrilateral from the joint at the vertex and the joint at the next vertex.
    ''' </summary>
    Private Sub aggiungiDrawCommand_x_BordoBugna(elementoBugna As Elemento, corniceBugna As Cornice, verticeIndex As Integer)
        '  RIFERIMENTI:  iLF=Indice Lato Finale   /   iVF=Indice Vertice Finale
        '   _____________________iVF____________________
        '  |                                            |
        '  |                                            |
        '  |                                            |
        '  ----------------------iLF---------------------
        '
        Dim drawPoligon As Elemento.commandDrawPolygon = New Elemento.commandDrawPolygon(elementoBugna)
        elementoBugna.addDrawCommand(drawPoligon)

        Dim gp As Giunzione = getPuntiGiunzionePerElementoRettangolare(corniceBugna, verticeIndex, verticeIndex, OpzioneGiunzioneDaCalcolare.GiunzioneReale)
        Dim gs As Giunzione = getPuntiGiunzionePerElementoRettangolare(corniceBugna, verticeIndex, corniceBugna.getIndiceSuccessivo(verticeIndex), OpzioneGiunzioneDaCalcolare.GiunzioneReale)

        ' The order is outer start, outer end, inner end, inner start, so the polygon follows the
        ' outline without crossing itself.
        drawPoligon.points.Add(gp.puntoEsterno)
        drawPoligon.points.Add(gs.puntoEsterno)
        drawPoligon.points.Add(gs.puntoInterno)
        drawPoligon.points.Add(gp.puntoInterno)
    End Sub

    Private Sub NOTE_CoprilifilDellaLuce()
    End Sub

    ''' <summary>
    ''' Builds a closed path for an arched member: outer arc, closing line at the end, inner arc
    ''' back, closing line at the start.
    ''' </summary>
    Private Sub generaElementoAdArco_x_Telaio(corniceArco As Cornice, latoIndex As Integer, SerItemDiRiferimento As SerItem, ElementoBase_ToClone As Elemento)
        NOTE_CoprilifilDellaLuce()

        Dim elementoArco As Elemento = ElementoBase_ToClone.GetClone
        SerItemDiRiferimento.listaElementiPerIlDisegno.Add(elementoArco)

        elementoArco.ObjPart = "BV"

        Dim indexLato As Integer = latoIndex

        Dim TDB_iD As Bordo.TrattoDiBordo_Arco = corniceArco.bordoEsterno.getVertice(indexLato).TrattoDiBordo

        '------------------------------------------------------------------------------------------------------------------
        '   TAGLIO DI RIFERIMENTO DELL'ARCO E LINEA DI CHIUSURA TRA ESTERNO E INTERNO SIA IN ALTO (DI RIF) SIA IN BASSO
        '------------------------------------------------------------------------------------------------------------------

        'Setto il BordoARCO RIFERIMENTO (ESTERNO)
        '----------------------------------------
        Dim elementoDrawGraphicPath As Elemento.CommandDrawBeginGraphicPath = New Elemento.CommandDrawBeginGraphicPath(elementoArco)
        ' The path opens before any arc or line is added and closes last. The close command must
        ' stay after every segment.
        elementoArco.addDrawCommand(elementoDrawGraphicPath)

        Dim elementoDrawArco As Elemento.commandDrawArco = New Elemento.commandDrawArco(elementoArco)

        elementoDrawArco.setBordoArcoRegolare_by_CentroEPunto(TDB_iD.puntoInizioReale, TDB_iD.puntoCentroReale, TDB_iD.direzioneDiPercorrenza)
        ' The start and end are taken from the outer border vertices, and the direction is forced
        ' clockwise after the arc is set.
        elementoDrawArco.puntoFineReale = corniceArco.bordoEsterno.getVerticeSuccessivo(indexLato).punto
        elementoDrawArco.puntoInizioReale = corniceArco.bordoEsterno.getVertice(indexLato).punto
        elementoDrawArco.direzioneDiPercorrenza = utility.DirezioneDiPercorrenzaENUM.SensoOrario

        elementoDrawArco.points.Add(elementoDrawArco.puntoInizioReale)
        elementoDrawArco.points.Add(elementoDrawArco.puntoFineReale)
        elementoArco.addDrawCommand(elementoDrawArco)

        elementoArco.bordo = New Bordo(_serPrincipale)
        Dim V1_OUT As Bordo.Vertice = elementoArco.bordo.getNewVertice
        V1_OUT.punto = New myPoint
        Dim TDB_1_OUT As Bordo.TrattoDiBordo_Arco = TDB_iD.getClone(V1_OUT)
        TDB_1_OUT.setBordoArcoRegolare_by_CentroEPunto(TDB_iD.puntoInizioReale, TDB_iD.puntoCentroReale, TDB_iD.direzioneDiPercorrenza)
        V1_OUT.TrattoDiBordo = TDB_1_OUT

        V1_OUT.punto.X = elementoDrawArco.puntoInizioReale.X
        V1_OUT.punto.Y = elementoDrawArco.puntoInizioReale.Y
        elementoArco.bordo.addVertice(V1_OUT)


        'Disegno la LINEA BASE TRA la CORNICE ESTERNA e INTERNA
        '------------------------------------------------------
        Dim drawLine As Elemento.commandDrawLine = New Elemento.commandDrawLine(elementoArco)
        ' The line joins the outer and inner borders at the end vertex of the arched side.
        drawLine.points.Add(corniceArco.bordoEsterno.getVerticeSuccessivo(indexLato).punto)
        drawLine.points.Add(corniceArco.bordoInterno.getVerticeSuccessivo(indexLato).punto)
        elementoArco.addDrawCommand(drawLine)

        'Aggiungo un Punto con FORMA RETTA in quanto non riporto qui l'info dell'ARCO per evitare elementi inutili.
        V1_OUT = elementoArco.bordo.getNewVertice
        V1_OUT.punto = New myPoint
        V1_OUT.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto

        V1_OUT.punto.X = corniceArco.bordoEsterno.getVerticeSuccessivo(indexLato).punto.X
        V1_OUT.punto.Y = corniceArco.bordoEsterno.getVerticeSuccessivo(indexLato).punto.Y
        elementoArco.bordo.addVertice(V1_OUT)


        ' _____ ESTERNO __________ ALTO _______________
        '|                                             |
        '|                                             |
        '|____ INTERNO __________ ALTO____ ARCO RIF ___|

        'Setto il BordoARCO RIFERIMENTO (INTERNO) del TAGLIO VISIBILE (con trasaprente) platea la rimanete parte del TAGLIO DI RIFERIMENTO
        '----------------------------------------------------------------------------------------
        elementoDrawArco = New Elemento.commandDrawArco(elementoArco)

        ' The inner arc shares the outer arc's centre and runs backwards, from the inner end
        ' vertex to the inner start vertex. That is why its direction is anticlockwise.
        elementoDrawArco.setBordoArcoRegolare_by_CentroEPunto(corniceArco.bordoInterno.getVerticeSuccessivo(indexLato).punto, TDB_iD.puntoCentroReale, TDB_iD.direzioneDiPercorrenza)
        elementoDrawArco.puntoFineReale = corniceArco.bordoInterno.getVertice(indexLato).punto
        elementoDrawArco.direzioneDiPercorrenza = utility.DirezioneDiPercorrenzaENUM.SensoAntiorario

        elementoDrawArco.points.Add(elementoDrawArco.puntoInizioReale)
        elementoDrawArco.points.Add(elementoDrawArco.puntoFineReale)
        elementoArco.addDrawCommand(elementoDrawArco)

        V1_OUT = elementoArco.bordo.getNewVertice
        V1_OUT.punto = New myPoint
        TDB_1_OUT = TDB_iD.getClone(V1_OUT)
        TDB_1_OUT.setBordoArcoRegolare_by_CentroEPunto(elementoDrawArco.puntoInizioReale, TDB_iD.puntoCentroReale, elementoDrawArco.direzioneDiPercorrenza)
        V1_OUT.TrattoDiBordo = TDB_1_OUT

        V1_OUT.punto.X = elementoDrawArco.puntoInizioReale.X
        V1_OUT.punto.Y = elementoDrawArco.puntoInizioReale.Y
        elementoArco.bordo.addVertice(V1_OUT)


        'Disegno la LINEA BASE TRA la CORNICE INTERNA e ESTERNA
        '------------------------------------------------------
        drawLine = New Elemento.commandDrawLine(elementoArco)
        drawLine.points.Add(corniceArco.bordoInterno.getVertice(indexLato).punto)
        drawLine.points.Add(corniceArco.bordoEsterno.getVertice(indexLato).punto)

        elementoArco.addDrawCommand(drawLine)

        'Aggiungo un Punto con FORMA RETTA in quanto non riporto qui l'info dell'ARCO per evitare elementi inutili.
        V1_OUT = elementoArco.bordo.getNewVertice
        V1_OUT.punto = New myPoint
        V1_OUT.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto

        V1_OUT.punto.X = corniceArco.bordoInterno.getVertice(indexLato).punto.X
        V1_OUT.punto.Y = corniceArco.bordoInterno.getVertice(indexLato).punto.Y
        elementoArco.bordo.addVertice(V1_OUT)


        'Chiudo il BordoGraphicPath
        If Not (utility.IsNothing(SerItemDiRiferimento)) Then
            If TypeOf (SerItemDiRiferimento) Is Affiancato Then
                ' Only a side member takes this closed border as its own outer and inner border.
                SerItemDiRiferimento.setBordoEsternoEdInterno(elementoArco.bordo)
            End If
        End If
        Dim elementoDrawClosePath As Elemento.CommandDrawClosenGraphicPath = New Elemento.CommandDrawClosenGraphicPath(elementoArco)
        elementoArco.addDrawCommand(elementoDrawClosePath)
    End Sub


    Private Sub impostaAffiancato_e_GeneraElementoRettangolare_x_TrattoDiBordo(corniceReale As Cornice, corniceNominale As Cornice, latoIndex As Integer, SerItemElaborato As SerItem, ElementoBase_ToClone As Elemento)
        ' A side with zero section produces no element.
        If corniceReale.getSezioneDelLato(latoIndex) = 0 Then
            Exit Sub
        End If

        Dim elementoAffiancato As Elemento = GetNuovoElementoGrafico_x_SerItem(SerItemElaborato)
        elementoAffiancato = ElementoBase_ToClone.GetClone
        SerItemElaborato.listaElementiPerIlDisegno.Add(elementoAffiancato)

        ' BR when the real and nominal frames are the same by Equals, otherwise BV.
        If corniceReale.Equals(corniceNominale) Then
            elementoAffiancato.ObjPart = "BR"
        Else
            elementoAffiancato.ObjPart = "BV"
        End If

        'BordoReale Giunzioni per gli affiancati
        '---------------------------------------
        Dim bordoReale_x_Giunzione As Bordo = New Bordo(_serPrincipale)

        Dim gp As Giunzione = getPuntiGiunzionePerElementoRettangolare(corniceReale, latoIndex, latoIndex, OpzioneGiunzioneDaCalcolare.GiunzioneReale)
        Dim gs As Giunzione = getPuntiGiunzionePerElementoRettangolare(corniceReale, latoIndex, corniceReale.getIndiceSuccessivo(latoIndex), OpzioneGiunzioneDaCalcolare.GiunzioneReale)
        impostaBordo_by_Giunzioni(bordoReale_x_Giunzione, corniceReale, latoIndex, gp, gs)

        'BordoNominale Giunzioni per il calcolo delle superfici, del coefficiente Uw ed il fissaggio (Serve lo specifico angolo di inclinazione del vetro).
        '-----------------------------------------------------------------------------------------------------------------------------------------------
        Dim bordoNominale_x_UW_Fissaggio As Bordo = New Bordo(_serPrincipale)
        If Not utility.IsNothing(corniceNominale) Then
            'Alla cornice nominale gli passo una sezione virtuale che mi fa coincidere il bordoNominale Giunzioni per il calcolo delle superfici, 
            'del coefficiente Uw ed il fissaggio (Serve lo specifico angolo di inclinazione del vetro) con la Giunzione DIAGONALE.
            'Gli angoli come quelli delle giunzioni diagonali che creano incoerenze con quelli reali sono da gestire sul BORDO NOMINALE.
            'Sul bordo nominale va calcolato l'angolo specifico di ogni giunzione nel suo punto interno che si basa, non sulle giunzioni esterne reali, 
            'ma sul prolungamento delle rette dei due lati adiacenti alla giunzione (_giunzione|_latoCorrente+1).
            'Si potrebbe gestire la giunzione nominale anche solo sull'INTERNO del bordo nominale, ma per coerenza con il resto dei "Bordi" creati 
            'lavoro su un Bordo.

            Dim gpNominale As Giunzione = getPuntiGiunzionePerElementoRettangolare(corniceNominale, latoIndex, latoIndex, OpzioneGiunzioneDaCalcolare.GiunzioneDiagonale)
            ' Diagonal joints on the nominal frame give the member outline used for surfaces, Uw
            ' and fixing.
            Dim gsNominale As Giunzione = getPuntiGiunzionePerElementoRettangolare(corniceNominale, latoIndex, corniceReale.getIndiceSuccessivo(latoIndex), OpzioneGiunzioneDaCalcolare.GiunzioneDiagonale)
            impostaBordo_by_Giunzioni(bordoNominale_x_UW_Fissaggio, corniceReale, latoIndex, gpNominale, gsNominale)
        End If

        NOTE_CoprilifilDellaLuce()
        'SE IL SERITEM DA SPLITTARE E' L'AFFIANCATO DEVO AGGIORNARE E PASSARE IL BORDO TAGLIATO ALTRIMENTI DELLE FUNZIONE (setBordoEsternoEdInterno) NON SONO IN GRADO DI CREARE LE SUB SECTION CORRETTAMENTE.
        If Not (utility.IsNothing(SerItemElaborato)) Then
            If TypeOf (SerItemElaborato) Is Affiancato Then
                SerItem.NOTA_GestioneIntersezioni()
                'SETTO il Bordo NOMINALE x GESTIRE LE INTERSEZIONI.
                SerItemElaborato.setBordoNominalePerIntersezioni(bordoReale_x_Giunzione)

                'SERVE AD AGGIORNARE IL BORDO ESTERNO per impostare il bordo ESTERNO da CUI NASCONO AFFIANCATI.
                SerItemElaborato.setBordoEsternoEdInterno(getBordoEstesoPerIncastro_SeNecessario(SerItemElaborato, bordoReale_x_Giunzione))

                'PER IL CALCOLO DELLE SUPERFICI, DEL COEFFICIENTE Uw ED IL FISSAGGIO (Serve lo specifico angolo di inclinazione del vetro).
                'IN QUESTO CASO BASTA COME BORDO NOMINALE QUELLO DA CALCOLARE E NON COME NEL CASO UNO IN CUI LO ESTENDO PER IL TEORICO.
                SerItemElaborato.setBordoPerCalcoloUw(bordoNominale_x_UW_Fissaggio)

                ' The element takes the member's updated outer border, not the border of the
                ' joints.
                elementoAffiancato.bordo = SerItemElaborato.getBordoEsterno()
            End If
        End If

        'La gestione dei SORMONTI
        '-------------------------
        '- Col NOMINALE TOLGO. Quando l'affiancato è tagliato dal confinante CON sormonto SALVO posizione CONFINANTE 
        '                      (Ognuno toglie metà del sormonto)
        '- Col NOMINALE NON TOLGO. Quando l'affiancato copre il confinate SENZA sormonto SALVO posizione CONFINANTE 

        AAA_NoteDisegnoAffiancatiAggiuntiConSormonto()

        ' The drawn polygon uses visible joints on the nominal frame. These are separate from the
        ' real joints used for the member border.
        gp = getPuntiGiunzionePerElementoRettangolare(corniceNominale, latoIndex, latoIndex, OpzioneGiunzioneDaCalcolare.GiunzioneVisibile)
        gs = getPuntiGiunzionePerElementoRettangolare(corniceNominale, latoIndex, corniceReale.getIndiceSuccessivo(latoIndex), OpzioneGiunzioneDaCalcolare.GiunzioneVisibile)

        Dim commandPoligon As Elemento.commandDrawPolygon = New Elemento.commandDrawPolygon(elementoAffiancato)
        elementoAffiancato.addDrawCommand(commandPoligon)
        ' Points are cloned before they are added to the polygon.
        commandPoligon.points.Add(gp.puntoEsterno.GetClone)
        commandPoligon.points.Add(gs.puntoEsterno.GetClone)
        commandPoligon.points.Add(gs.puntoInterno.GetClone)
        commandPoligon.points.Add(gp.puntoInterno.GetClone)


        'NEL CASO IL TRATTO DI BORDO SIA DEL TELAIO E NON DEL SERRAMENTO AGGIUNGO UN ELEMENTO AL GRUPPO AFFIANCATO CHE COPRE LA PARTE DEL SERRAMENTO
        If Not (corniceNominale.Equals(corniceReale)) AndAlso Not (utility.IsNothing(SerItemElaborato)) AndAlso (TypeOf (SerItemElaborato) Is Affiancato) Then
            Dim elementoBordoSerramento As Elemento = ElementoBase_ToClone.GetClone()
            SerItemElaborato.listaElementiPerIlDisegno.Add(elementoBordoSerramento)
            elementoBordoSerramento.ObjPart = "BR"

            'Imposto gli elementi come da aggiungere solo sui vetri elevati nel disegno.
            elementoBordoSerramento.bDisegnaSoloSeElementoEvidenziato = True


            commandPoligon = New Elemento.commandDrawPolygon(elementoBordoSerramento)
            ' Needs at least four vertices on the member's outer border. Only the first four are
            ' used.
            commandPoligon.points.Add(SerItemElaborato.getBordoEsterno().getVertice(0).punto.GetClone)
            commandPoligon.points.Add(SerItemElaborato.getBordoEsterno().getVertice(1).punto.GetClone)
            commandPoligon.points.Add(SerItemElaborato.getBordoEsterno().getVertice(2).punto.GetClone)
            commandPoligon.points.Add(SerItemElaborato.getBordoEsterno().getVertice(3).punto.GetClone)

            elementoBordoSerramento.addDrawCommand(commandPoligon)
        End If
    End Sub
    ''' <summary>
    ''' Four vertices: outer current, outer next, inner next, inner current. Side 0 is outer, 1 is
    ''' the head at the next joint, 2 is inner, and 3 is the head at the current joint.
    ''' </summary>
    Private Sub impostaBordo_by_Giunzioni(bordoDaImpostare As Bordo, corniceDiRiferimento As Cornice, latoIndex As Integer, gCorrente As Giunzione, gSuccessiva As Giunzione)
        Dim V1_OUT As Bordo.Vertice = bordoDaImpostare.getNewVertice
        V1_OUT.punto = gCorrente.puntoEsterno.GetClone
        V1_OUT.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        V1_OUT.TrattoDiBordo.setRiferimentiDelBordo(corniceDiRiferimento.bordoEsterno.getVertice(latoIndex).TrattoDiBordo.getRiferimentoDelBordo())
        ' Only the outer side carries the overlap or inset of the frame side.
        V1_OUT.TrattoDiBordo.sormonto_o_incastro = corniceDiRiferimento.bordoEsterno.getVertice(latoIndex).TrattoDiBordo.sormonto_o_incastro
        bordoDaImpostare.addVertice(V1_OUT)

        V1_OUT = bordoDaImpostare.getNewVertice
        V1_OUT.punto = gSuccessiva.puntoEsterno.GetClone
        V1_OUT.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        V1_OUT.TrattoDiBordo.setRiferimentiDelBordo(gSuccessiva.riferimentoPerBordoDiGiunzione)
        ' The isTrattoDiTesta flag is what the inset extension reads to find head sides.
        V1_OUT.TrattoDiBordo.isTrattoDiTesta = True
        bordoDaImpostare.addVertice(V1_OUT)

        V1_OUT = bordoDaImpostare.getNewVertice
        V1_OUT.punto = gSuccessiva.puntoInterno.GetClone
        V1_OUT.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        V1_OUT.TrattoDiBordo.setRiferimentiDelBordo(corniceDiRiferimento.bordoInterno.getVertice(latoIndex).TrattoDiBordo.getRiferimentoDelBordo())
        bordoDaImpostare.addVertice(V1_OUT)

        V1_OUT = bordoDaImpostare.getNewVertice
        V1_OUT.punto = gCorrente.puntoInterno.GetClone
        V1_OUT.TrattoDiBordo = New Bordo.TrattoDiBordo_Retto
        V1_OUT.TrattoDiBordo.setRiferimentiDelBordo(gCorrente.riferimentoPerBordoDiGiunzione)
        V1_OUT.TrattoDiBordo.isTrattoDiTesta = True
        bordoDaImpostare.addVertice(V1_OUT)
    End Sub
    ''' <summary>
    ''' Builds one section per side of the border: zero on non-head sides, and a sill rise or a
    ''' per-position inset on head sides.
    ''' </summary>
    Private Function getBordoEstesoPerIncastro_SeNecessario(serItemElaborato As SerItem, bordoNominale As Bordo) As Bordo
        'Gestione anche per i serramenti senza telaio
        '----------------------------------
        Dim corniceEsternaRidotta_TEMP As Cornice = New Cornice(Nothing)


        developer.AAA_DaSistemareSubito() 'C'è il problema che il valore era GLOBALE e viene impostato e valorizzato in PROFILO_SOLIDO.
        Dim RIALZO As Decimal = serItemElaborato.getParentTelaio.getParametroCostruttivo_DEC("PAR_RIALZO_PER_SOGLIA")

        For i As Integer = 0 To bordoNominale.getNumeroDiVertici() - 1
            With bordoNominale.getVertice(i)
                With .TrattoDiBordo

                    Dim riferimentoDelBordo As Bordo.RiferimentiDelTrattoDiBordo = .getRiferimentoDelBordo
                    Dim incastro_Attuale As Decimal = 0

                    ' Only head sides with a reference are considered. All others keep a section
                    ' of 0.
                    If .isTrattoDiTesta AndAlso Not utility.IsNothing(riferimentoDelBordo) Then
                        Dim serItemDiRiferimento As SerItem = Nothing

                        If riferimentoDelBordo.itemsDiRiferimento.Count = 1 Then
                            serItemDiRiferimento = riferimentoDelBordo.itemsDiRiferimento(0)
                        End If

                        ' With zero or several referenced items the reference stays Nothing, and
                        ' TypeOf Nothing Is Telaio is False. Such head sides therefore take the
                        ' per-position inset from the else branch, the same as a frameless item.
                        If TypeOf (serItemDiRiferimento) Is Telaio Then
                            If serItemDiRiferimento.Equals(serItemElaborato.getSerramento.getTelaio) AndAlso serItemElaborato.getSerramento.tipo = SerramentoTYPE.TipoSerramento.Porta AndAlso utility.isEqual(bordoNominale.getVertice(i).punto.Y, 0) Then
                                ' A door's bottom head side on the window frame at Y = 0 gets the
                                ' sill rise as a negative section. For example, a rise of 20 gives
                                ' a section of -20, which works in the opposite direction to a
                                ' positive inset.
                                incastro_Attuale = -RIALZO
                            End If
                        Else
                            'Caso SENZA TELAIO, AD ESEMPIO LE PORTE BLINDATE
                            Dim LatoPos As String = bordoNominale.getPosizione_by_IndiceDelLato(i)
                            incastro_Attuale = serItemElaborato.getIncastro_by_LatoPos(LatoPos)

                        End If
                    End If

                    corniceEsternaRidotta_TEMP.setSezioneDelLato_PerElementoEsterno(i, incastro_Attuale)
                End With
            End With
        Next

        Return corniceEsternaRidotta_TEMP.getBordoRidimensionato_By_Sezioni(bordoNominale)
    End Function
#End Region
End Class
