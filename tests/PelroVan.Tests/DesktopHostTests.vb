''' <summary>The desktop host's jobs (D1-D9): GestoreStrutturaSerramento with the host's data service and the DDX bridge.</summary>
<Collection("GestorePWApp")>
Public Class DesktopHostTests

    ''' <summary>
    ''' Each line becomes both a setting and a property of DataManager_HOST. The DDX_Get...() lines
    ''' are what evaluateExpression answers for those script calls, so the bridge sees configuration
    ''' 11_VENT_E9, handle height 1050 for GA1 and the LOG and MAC codes. COMMESSA and CLIENTE feed
    ''' the log and ini lines in D4, and the &amp;SER and &amp;VET1 values feed Uw in D8 and
    ''' acoustic insulation in D9.
    ''' </summary>
    Private Const Settings As String =
        "COMMESSA=ORD-1" & vbLf & "CLIENTE=Rossi" & vbLf & "DDX_GetCFG()=11_VENT_E9" & vbLf &
        "DDX_GetLOG()=LOG_E9" & vbLf & "DDX_GetMAC()=MAC_E9" & vbLf &
        "DDX_GetHManiglia_x_GruppoAnte(""GA1"")=1050" & vbLf &
        "&SER.PR_UF=1.3" & vbLf & "&VET1.PR_UG=1.1" & vbLf & "&VET1.PR_PSI=0.06" & vbLf &
        "&SER.PR_CLASSE_PERM_ARIA=4" & vbLf & "&SER.PR_NUMERO_GUARNIZIONI=2" & vbLf &
        "&VET1.PR_IGU_RW=34" & vbLf & "&VET1.PR_IGU_RW_CTR=30"

    ''' <summary>
    ''' A 1000 x 1400 rectangular frame with section 70 and diagonal joints. Its single light is
    ''' named LUCE1 so that the other scripts can hang their content on it.
    ''' </summary>
    Private Shared ReadOnly Frame As String() = {
        "SER.TIPO=F", "SER.FORMA=RT", "SER.TIPO_MISURA=ET", "SER.L=1000", "SER.H_SX=1400", "SER.H_DX=1400",
        "SER.addTelaio(TELAIO1)", "TELAIO1.SEZIONE=70", "TELAIO1.TIPO_GIUNZIONE=DIAG", "TELAIO1.getLuce1().ID=LUCE1"}

    ''' <summary>
    ''' Adds to Frame one right-opening sash group GA1, whose sash light holds glass VET1 with panel
    ''' code VET.
    ''' </summary>
    Private Shared ReadOnly OneSash As String() = Frame.Concat({
        "LUCE1.addGruppoAnte(GA1)", "GA1.getAnta(1).MODO_APERTURA=DX", "GA1.getAnta(1).getTelaio().TIPO_GIUNZIONE=DIAG",
        "GA1.getAnta(1).getTelaio().getLuce1().addVetro(VET1)", "VET1.CODICE_PANNELLO=VET"}).ToArray()

    ''' <summary>
    ''' A result tree in the form that D5 and D6 parse: #NAME opens a section, *NAME opens an
    ''' element, and the rest are KEY:VALUE pairs separated by commas. The frame's light starts at
    ''' 60,60 and spans 880 x 1280, so the cover in D6 runs from 60 to 940 across and from 60 to
    ''' 1340 up.
    ''' </summary>
    Private Const RisultatoHost As String =
        "#TELAIO:*TELAIO:F:RETTANGOLARE,L:1000,H:1400,*LUCE_P:X:60,Y:60,L:880,S_SX:1280,S_DX:1280," &
        "*MONTANTE1:SZ:60,L:1400,*LAV1:R:TRAVERSO1,SIDE:SUP,X:30,Y:1370,SZ:60,*TRAVERSO1:SZ:60,L:1000," &
        "#ANTA1:*ANTA1:F:RETTANGOLARE,L:930,H:1330,*MONTANTE2:SZ:70,L:1330,*T_MONTANTE2:R:MONTANTE2,L:200,"

    ''' <summary>
    ''' Each call gets a fresh data service, so the settings of one host never reach another. The
    ''' script lines go through Pim.Script before impostaStrutturaSerramento builds the structure.
    ''' </summary>
    Private Shared Function Host(settingsText As String, ParamArray script As String()) As GestoreStrutturaSerramento
        Dim gestore As New GestoreStrutturaSerramento(New DataManager_HOST(settingsText))
        gestore.impostaStrutturaSerramento(Pim.Script(script))
        Return gestore
    End Function

    ''' <summary>
    ''' A section whose body holds anything but quoted pairs does not match and is left out, and a
    ''' section name seen twice makes ToDictionary throw. For example,
    ''' {"TELAIO",{{"Larghezza","1000"},{"Altezza","1400"}}} gives TELAIO -&gt;
    ''' Larghezza=1000;Altezza=1400;, which is why the assertions end every pair with a semicolon.
    ''' </summary>
    Private Shared Function Sections(ddx As String) As Dictionary(Of String, String)
        ' {{"NAME",{{"KEY","VALUE"},...}},...} -> NAME -> "KEY=VALUE;..."
        Return Text.RegularExpressions.Regex.Matches(ddx, "\{""([^""]+)"",\{((?:\{""[^""]*"",""[^""]*""\},?)*)\}\}").
            ToDictionary(Function(m) m.Groups(1).Value,
                         Function(m) Text.RegularExpressions.Regex.Replace(m.Groups(2).Value, "\{""([^""]*)"",""([^""]*)""\},?", "$1=$2;"))
    End Function

    <Fact>
    Public Sub D1_BuildsReadsBackAndDrawsWithSelection()
        Dim gestore = Host(Settings, OneSash)
        Dim script = gestore.getMC_from_Struttura()
        ' The script read back from the structure addresses the sash as ANTA(1) rather than
        ' getAnta(1). Rebuilding from that script must give the same script again.
        Assert.Contains("GA1.ANTA(1).MODO_APERTURA=DX", script)
        Assert.Equal(script, Host(Settings, script).getMC_from_Struttura())

        ' A click at 500,700 falls inside the glass, so the drawing comes back with VET1 selected.
        Dim disegno = gestore.GetPIMSerramento(New List(Of String), 500, 700)
        Assert.Equal("VET1", disegno.ItemSelezionato_ID)
        Assert.Equal(1000.0F, Pim.Points(Newtonsoft.Json.JsonConvert.SerializeObject(disegno), "TELAIO1__MNT_DX").Max(Function(p) p.X))

        ' &LUCE1.PR_NOME holds a literal expression, so its value is the name itself, and that
        ' name must appear as the Text of a draw command.
        Dim nomi = JObject.Parse(Newtonsoft.Json.JsonConvert.SerializeObject(Host(Settings & vbLf & "&LUCE1.PR_NOME=Soggiorno", Frame).GetPIMSerramento(New List(Of String))))
        Assert.Contains("Soggiorno", nomi("PIMElements").SelectMany(Function(e) e("DrawCmds")).Select(Function(d) d.Value(Of String)("Text")))

        ' An empty node code after a named one gets no overlap of its own.
        Dim nodi As New DataManager_HOST(Settings & vbLf & "&GA1.PR_NODI_V=A;" & vbLf & "#GRP_ANTE.PAR_BATTUTA_NODO_V_A=12")
        ' The construction parameter for node A gives 12. The overlaps are written back as a
        ' property, joined by semicolons in node order.
        Call New GestoreStrutturaSerramento(nodi).impostaStrutturaSerramento(Pim.Script(OneSash))
        Assert.Equal("12;0", nodi.getSerValoreSTR("&GA1.PR_BATTUTE_NV"))
    End Sub

    <Fact>
    Public Sub D2_OptimisedSectionIsWrittenAndItsExpressionKept()
        ' &TRAV1.PR_SEZIONE=#OT starts with #, so the stub stores the expression and leaves the
        ' value empty until the optimiser fills it. The nominal 80 lies within the 60 to 90 range.
        Dim dm As New DataManager_HOST("&SER.PR_OTTIMIZZA=S" & vbLf & "&TRAV1.PR_SEZIONE=#OT" & vbLf &
            "#DIV.PAR_SEZIONE_NOMINALE=80" & vbLf & "#DIV.PAR_SEZIONE_MIN=60" & vbLf & "#DIV.PAR_SEZIONE_MAX=90")
        Dim gestore As New GestoreStrutturaSerramento(dm)
        gestore.impostaStrutturaSerramento(Pim.Script(Frame.Concat({
            "LUCE1.addGruppoAnte(GA1)", "GA1.getAnta(1).getTelaio().getLuce1().ID=LA1", "LA1.addTraverso(TRAV1,UG)",
            "TRAV1.RIFERIMENTO=TBINF", "TRAV1.DISTANZA=500", "TRAV1.getLuceSUP().ID=LA1_SUP", "TRAV1.getLuceINF().ID=LA1_INF",
            "LA1_SUP.addVetro(VET1)", "LA1_INF.addVetro(VET2)"}).ToArray()))

        ' A value of 80 together with an expression that is still #OT can only come from the
        ' value-only setter. setSerValoreDEC, setSerValoreINT and setSerValoreSTR would all
        ' replace the expression as well.
        Assert.Equal(80D, dm.getSerValoreDEC("&TRAV1.PR_SEZIONE"))
        Assert.Equal("#OT", dm.getSerExpression("&TRAV1.PR_SEZIONE"))
        Dim traverso = Pim.Points(Newtonsoft.Json.JsonConvert.SerializeObject(gestore.GetPIMSerramento(New List(Of String))), "TRAV1")
        ' The drawn transom must be exactly as tall as the optimised section, 80.
        Assert.Equal(80.0F, traverso.Max(Function(p) p.Y) - traverso.Min(Function(p) p.Y))
    End Sub

    <Fact>
    Public Sub D3_CommandTextForOneAndTwoSashes()
        Dim gestore = Host(Settings, OneSash)
        Dim result = New BridgeDDX_PowerWin_CommandGenerator().getDDXCommands_x_PowerWinAPI(gestore.getStrutturaSerramento(), "POS1", 1)
        Dim ddx = Sections(result.CommandString)
        ' Configurazione is the answer the stub gives for DDX_GetCFG().
        Assert.Contains("Configurazione=11_VENT_E9;", ddx("GENERALE"))
        Assert.Contains("Larghezza=1000;Altezza=1400;", ddx("TELAIO"))
        Assert.Contains("GRPANTE0", ddx.Keys)
        ' The right-opening sash is written as Verso=2, and Maniglia is the 1050 the host returns
        ' for GA1.
        Assert.Contains("Verso=2;Maniglia=1050;", ddx("ANTA1"))
        ' MappingAgileToDDX links each structure ID to its DDX section; the glass takes its sash's
        ' name as prefix.
        Assert.Equal("TELAIO", result.MappingAgileToDDX("TELAIO1"))
        Assert.Equal("GRPANTE0", result.MappingAgileToDDX("GA1"))
        Assert.Equal("ANTA1_VETRO1", result.MappingAgileToDDX("VET1"))

        gestore = Host(Settings, Frame.Concat({"LUCE1.addGruppoAnte(GA1)", "GA1.NUMERO_ANTE=2", "GA1.APERTURA_ANTE=SX-DX",
            "GA1.getAnta(1).getTelaio().TIPO_GIUNZIONE=DIAG", "GA1.getAnta(2).getTelaio().TIPO_GIUNZIONE=DIAG"}).ToArray())
        result = New BridgeDDX_PowerWin_CommandGenerator().getDDXCommands_x_PowerWinAPI(gestore.getStrutturaSerramento(), "POS1", 1)
        ddx = Sections(result.CommandString)
        Assert.Contains("Gruppi ante=2;", ddx("GENERALE"))
        ' With SX-DX the left sash is written as Verso=3 and the right one as Verso=2. The second
        ' sash is mapped by its read-back address GA1.ANTA(2).
        Assert.Contains("Verso=3;", ddx("ANTA1"))
        Assert.Contains("Verso=2;", ddx("ANTA2"))
        Assert.Equal("ANTA2", result.MappingAgileToDDX("GA1.ANTA(2)"))
    End Sub

    <Fact>
    Public Sub D3_LightsAreOrderedLeftToRight()
        Dim gestore = Host(Settings, Frame.Concat({"LUCE1.addMontante(MNT1,UG)", "MNT1.RIFERIMENTO=TBSX", "MNT1.SEZIONE=80",
            "MNT1.DISTANZA=600", "MNT1.getLuceSX().ID=LUCE_SX", "MNT1.getLuceDX().ID=LUCE_DX"}).ToArray())
        Dim luci = gestore.getStrutturaSerramento().getLuce1().listaSubLuci
        ' The lights are handed in ordered by ID, not by position. The result must still run left
        ' to right, with DDX indexes 1 and 2.
        Dim ordinate = BridgeDDX.getListaLuciOrdinate_by_DDXIndex(luci.OrderByDescending(Function(l) l.ID).ToList())
        Assert.Equal({"LUCE_SX", "LUCE_DX"}, ordinate.Select(Function(l) l.Luce.ID))
        Assert.Equal({1, 2}, ordinate.Select(Function(l) l.DDXIndex))
    End Sub

    <Fact>
    Public Sub D4_LogAndIniLinesCarryTheHostsValues()
        Dim gestore = Host(Settings, OneSash)
        Dim generatore As New BridgeDDX_PowerWin_CommandGenerator()
        ' The log lines are asked of the same generator after it has produced the commands for
        ' this structure.
        generatore.getDDXCommands_x_PowerWinAPI(gestore.getStrutturaSerramento(), "POS1", 1)
        ' The argument 3 becomes the header [Pr_3]. ORD is the COMMESSA setting, LOG and MAC are
        ' the answers of the DDX_Get functions, and WDT is the frame width.
        Dim log = generatore.getComandiDDX_x_FileLOG(gestore, "F1.pow", 3, "POS1", 2).Split(vbCrLf)
        Assert.Equal("[Pr_3]", log(0))
        Assert.Contains("ORD=ORD-1", log)
        Assert.Contains("LOG=LOG_E9", log)
        Assert.Contains("MAC=MAC_E9", log)
        Assert.Contains("WDT=1000", log)

        ' The ini lines carry the CLIENTE setting, and the handle height 1050 keyed by the frame,
        ' light and sash that hold it.
        Dim ini = gestore.getStrutturaSerramento().getComandiDDX("SEZ", 1, "POS1", 1).Split(vbCrLf)
        Assert.Contains("CUST=Rossi", ini)
        Assert.Contains("TEL1_LIGHT1_ANT1_HHA=1050", ini)
    End Sub

    <Fact>
    Public Sub D5_ParsesTheHostsResultTree()
        Dim parsed As New DDX_StrutturaSerramento(RisultatoHost)
        ' L of the main frame comes back as the text 1000, just as it stands in the tree.
        Assert.Equal("1000", parsed.getTelaioPrincipale().getValoreProprieta_ByNome("L"))
        Assert.Equal({"ANTA1"}, parsed.getListaAnte().Select(Function(a) a.ddxID))

        ' LAV1 names the member it crosses with R, its side with SIDE and its axis with X:30. It
        ' is the only machining on MONTANTE1.
        Dim lav = Assert.Single(parsed.getLavorazioni("TELAIO", "MONTANTE1"))
        Assert.Equal("TRAVERSO1", lav.elemIntersecato.nomeDaDDX)
        Assert.Equal(30.0, lav.quotaAsse)
        Assert.Equal("SUP", lav.posizione)

        ' The tronchetto moves under the element it names and stays only there.
        Dim anta = parsed.getAnta("ANTA1")
        ' Element IDs take the section name as prefix, so MONTANTE2 inside ANTA1 becomes
        ' ANTA1_MONTANTE2.
        Assert.Equal({"ANTA1_MONTANTE2"}, anta.listaElementi.Select(Function(e) e.ddxID))
        Assert.Equal("T_MONTANTE2", Assert.Single(anta.listaElementi(0).listaElementi).nomeDaDDX)

        ' A sash's light with no geometry beside it keeps its own position.
        Dim senzaGeom As New DDX_StrutturaSerramento("#ANTA1:*ANTA1:F:RETTANGOLARE,L:930,H:1330,*LUCE_P:X:70,Y:70,L:790,S_SX:1190,S_DX:1190,")
        ' A real structure is passed in, yet the first vertex still comes out at the light's own
        ' X:70 and Y:70 from the tree.
        Dim bordo = senzaGeom.getAnta("ANTA1").getBordoInterno(Host(Settings, OneSash).getStrutturaSerramento())
        Assert.Equal({70D, 70D}, {bordo.getVertice(0).punto.X, bordo.getVertice(0).punto.Y})
    End Sub

    <Fact>
    Public Sub D6_CoverIsDrawnOnTheHostsInnerBorder()
        ' &TELAIO1.PR_COVER=S turns the cover on. The host tree and the ID mapping are set before
        ' the cover is added, and the cover's outline then follows the tree's light instead of the
        ' 70 section.
        Dim gestore = Host(Settings & vbLf & "&TELAIO1.PR_COVER=S", OneSash)
        Dim result = New BridgeDDX_PowerWin_CommandGenerator().getDDXCommands_x_PowerWinAPI(gestore.getStrutturaSerramento(), "POS1", 1)
        gestore.setDDX_StrutturaSerramento(New DDX_StrutturaSerramento(RisultatoHost), result.MappingAgileToDDX)
        gestore.impostaStrutturaSerramento("TELAIO1.addTelaiettoCover(COV1)")

        Dim cover = Pim.Points(Newtonsoft.Json.JsonConvert.SerializeObject(gestore.GetPIMSerramento(New List(Of String) From {"VIS=TELAIETTO"})), "COV1._LUCE_EST")
        Assert.Equal({60.0F, 940.0F}, {cover.Min(Function(p) p.X), cover.Max(Function(p) p.X)})
        Assert.Equal({60.0F, 1340.0F}, {cover.Min(Function(p) p.Y), cover.Max(Function(p) p.Y)})
    End Sub

    <Fact>
    Public Sub D7_MachiningIsPlacedOnTheMemberItFalls()
        Dim ser = Host(Settings, OneSash).getStrutturaSerramento()
        ' The sash piece ANTA.1.A at X 300 lands on the sash's left post, ID 1__MNT_SX, with face
        ' 3, phase #A and X kept at 300.
        Dim ferramenta = ser.elaboraDatiLavorazioneDaFonteEsterna_VerificandoSerItem(New Lavorazione With {
            .sistemaRif = "AGB", .itemParentID = "GA1", .Pezzo = "ANTA.1.A", .X = 300, .Y = 10,
            .Faccia_CodiceFonteEsterna = "FT1", .posizioneCaricamento = "BEST"})
        Assert.Equal("1__MNT_SX", ferramenta.getSerItemID())
        Assert.Equal({"#A", "3", "300"}, {ferramenta.FaseConSubfase, ferramenta.CDL_Faccia.ToString(), ferramenta.CDL_X.ToString()})

        ' A manual head machining on the frame's left post takes its depth of 12 as X. It is
        ' angled -45 from the perpendicular and gets phase #B.
        Dim manuale = ser.elaboraLavorazioneManuale(New Lavorazione With {
            .serItem = ser.getSubItemByID("TELAIO1__MNT_SX"), .Faccia_CodiceAnagLav = "#TESTA_SUP",
            .profonditaLavorazine = 12, .posizioneCaricamento = "BEST"})
        Assert.Equal({"TELAIO1__MNT_SX", "#B", "12", "-45"},
                     {manuale.getSerItemID(), manuale.FaseConSubfase, manuale.CDL_X.ToString(), manuale.CDL_AngoloRispettoAllaPerpendicolare.ToString()})
    End Sub

    <Fact>
    Public Sub D8_UwFromFrameGlassAndSpacer()
        ' The expected value works out as (1.03411 + 0.2376 + 0.59787) / 1.4 = 1.86958 / 1.4 ≈
        ' 1.335414, compared at six decimals.
        Dim ser = Host(Settings, OneSash).getStrutturaSerramento()
        ' Ac 1.4 m²; glass 790 x 1190 mm: 0.9401 m² x 1.1 + 3.96 m x 0.06; frame 0.4599 m² x 1.3.
        Assert.Equal(Math.Round((0.9401D * 1.1D + 3.96D * 0.06D + 0.4599D * 1.3D) / 1.4D, 6), Math.Round(ser.getUw(), 6))
        ' For this hinged window the sliding-window Uw gives -999.
        Assert.Equal(-999D, ser.GetUwDellaScorrevole())

        ' With empty settings no U values reach the stub, and Uw comes back as -999.
        Assert.Equal(-999D, Host("", OneSash).getStrutturaSerramento().getUw())
    End Sub

    <Fact>
    Public Sub D9_AcousticInsulationFromClassSealsAndGlass()
        ' 35 (-1; -4) is Rw followed by C and Ctr. The glass values 34 and 30, class 4 and two
        ' seals all come from the settings.
        Assert.Equal("35 (-1; -4)", Host(Settings, OneSash).getStrutturaSerramento().getLuce1().getAbbattimentoAcustico())
        ' Removing the glass Rw leaves an empty line, which the stub's split drops, and the result
        ' becomes NDP.
        Assert.Equal("NDP", Host(Settings.Replace("&VET1.PR_IGU_RW=34", ""), OneSash).getStrutturaSerramento().getLuce1().getAbbattimentoAcustico())
        ' Glass above the table's top row still needs that row's seals: with one seal it gets the
        ' best row one seal reaches.
        Assert.Equal("35 (-1; -4)", Host(Settings.Replace("GUARNIZIONI=2", "GUARNIZIONI=1").Replace("IGU_RW=34", "IGU_RW=42"), OneSash).getStrutturaSerramento().getLuce1().getAbbattimentoAcustico())

        ' A sliding window is FC2 whatever its class; 3 m² lowers C and Ctr by 1.
        Dim scorrevole = CalcoloAbbattimentoAcustico.GetValore(CalcoloAbbattimentoAcustico.TipoAperturaSerramento.FinestraScorrevole,
            CalcoloAbbattimentoAcustico.ClassePermeabilitaAllAria.Classe3_o_Superiore, 1, 34, 30, 3D)
        ' The reference call shares every input except type, class and area. Rw must match, while
        ' C and Ctr are each one lower.
        Dim battenteFC2 = CalcoloAbbattimentoAcustico.GetValore(CalcoloAbbattimentoAcustico.TipoAperturaSerramento.FinestraFissa_o_Battente,
            CalcoloAbbattimentoAcustico.ClassePermeabilitaAllAria.Classe2, 1, 34, 30, 0D)
        Assert.Equal(battenteFC2.Rw, scorrevole.Rw)
        Assert.Equal({battenteFC2.C - 1, battenteFC2.Ctr - 1}, {scorrevole.C, scorrevole.Ctr})
    End Sub

    <Fact>
    Public Sub DividersOfTheMainFrameAreWrittenWithoutAQuotaType()
        Dim montante = Host(Settings, Frame.Concat({"LUCE1.addMontante(MNT1,UG)", "MNT1.RIFERIMENTO=TBSX", "MNT1.SEZIONE=80",
            "MNT1.DISTANZA=600", "MNT1.getLuceSX().ID=LUCE_SX", "MNT1.getLuceDX().ID=LUCE_DX"}).ToArray())
        Dim ddx = Sections(New BridgeDDX_PowerWin_CommandGenerator().getDDXCommands_x_PowerWinAPI(montante.getStrutturaSerramento(), "POS1", 1).CommandString)
        ' A vertical divider of the main frame is written with MainType=1, Direzione=1, its
        ' section and the absolute distance 600abs, and nothing more.
        Assert.Equal("FreeRgn=1;MainType=1;Direzione=1;Sezione=80;Distanza=600abs;", ddx("TELAIO_MONTANTINO1"))

        Dim traverso = Host(Settings, Frame.Concat({"LUCE1.addTraverso(TRAV1,UG)", "TRAV1.RIFERIMENTO=TBINF", "TRAV1.SEZIONE=70",
            "TRAV1.DISTANZA=800", "TRAV1.getLuceSUP().ID=LUCE_SUP", "TRAV1.getLuceINF().ID=LUCE_INF"}).ToArray())
        ddx = Sections(New BridgeDDX_PowerWin_CommandGenerator().getDDXCommands_x_PowerWinAPI(traverso.getStrutturaSerramento(), "POS1", 1).CommandString)
        ' A horizontal divider is written with MainType=3; only the start of its line is checked.
        Assert.StartsWith("FreeRgn=1;MainType=3;Sezione=70;", ddx("TELAIO_MONTANTINO1"))
    End Sub

    <Fact>
    Public Sub RoundingKeepsOppositeSidesParallelAndCollinearPointsWithoutArea()
        ' A line drawn from right to left must still count as parallel to angle 0.
        Assert.True(utility.isAngoliParalleli_Radianti(0D, utility.getAngoloRettaPassantePerDuePunti_CoordReali(New myPoint(10, 0), New myPoint(0, 0))))
        ' All three points lie on y = 3x, so the area must come out exactly 0.
        Assert.Equal(0D, utility.getAreaTriangolo(New myPoint(0.1D, 0.3D), New myPoint(0.2D, 0.6D), New myPoint(0.7D, 2.1D)))
    End Sub

    <Fact>
    Public Sub TrapezoidSashHasItsOwnHardwareHeightOnEachSide()
        ' The shape becomes TR, with the right side 1600 high against 1400 on the left. Of that
        ' 200 difference, the two hardware heights must differ by more than 150.
        Dim gestore = Host(Settings, OneSash.Select(Function(l) If(l = "SER.FORMA=RT", "SER.FORMA=TR", If(l = "SER.H_DX=1400", "SER.H_DX=1600", l))).ToArray())
        Dim anta = gestore.getStrutturaSerramento().getLuce1().getGruppoAnte().getAnta(1)
        Assert.True(anta.HBB_DX() - anta.HBB_SX() > 150)
    End Sub

End Class
