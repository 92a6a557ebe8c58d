''' <summary>The web front end's jobs (W1-W10) through the Shared façade GestorePWApp.</summary>
<Collection("GestorePWApp")>
Public Class GestorePWAppTests

    ''' <summary>
    ''' Two sashes in a 1400 x 1500 frame, with no opening set. The same script serves as catalogue
    ''' model F2 and, in W3, directly as a JS model.
    ''' </summary>
    Private Shared ReadOnly TwoSashWindow As String = Pim.Script(
        "SER.TIPO=F", "SER.TIPO_MISURA=ET", "SER.L=1400", "SER.H_SX=1500", "SER.H_DX=1500",
        "SER.addTelaio(TELAIO1)", "TELAIO1.SEZIONE=70", "TELAIO1.getLuce1().ID=LUCE1",
        "LUCE1.addGruppoAnte(GA1)", "GA1.NUMERO_ANTE=2")

    ''' <summary>
    ''' There are two articles: FIN with models F1 and F2, and DEMO with D1. D1's macro MACRO:DEMO1
    ''' builds the ten-light demo product checked in W3.
    ''' </summary>
    Private Shared ReadOnly Catalogue As String = New JObject(
        New JProperty("JSAzienda", New JObject(New JProperty("JSUID", "AZ1"))),
        New JProperty("JSCatalogoID", "CAT1"),
        New JProperty("JSArticoli", New JArray(
            New JObject(New JProperty("JSCodice", "FIN"), New JProperty("JSDescrizione", "Finestra"),
                New JProperty("JSModelli", New JArray(
                    New JObject(New JProperty("JSModCodice", "F1"), New JProperty("JSModDesc", "Una anta"), New JProperty("JSModMacroCmd", Pim.OneSashWindow)),
                    New JObject(New JProperty("JSModCodice", "F2"), New JProperty("JSModDesc", "Due ante"), New JProperty("JSModMacroCmd", TwoSashWindow))))),
            New JObject(New JProperty("JSCodice", "DEMO"), New JProperty("JSDescrizione", "Demo"),
                New JProperty("JSModelli", New JArray(
                    New JObject(New JProperty("JSModCodice", "D1"), New JProperty("JSModDesc", "Demo 1"), New JProperty("JSModMacroCmd", "MACRO:DEMO1")))))))).ToString()

    ''' <summary>
    ''' The JSON uses single quotes, which Newtonsoft reads. NOCE's colour -13408615 is 0xFF336699,
    ''' which W7 expects in the script as #RGB: 51,102,153. AR expands to the opening DKD in W4, and
    ''' VET is the only panel the W8 buttons can use.
    ''' </summary>
    Private Const Tables As String = "[" &
        "{'JSTabName':'TIPO_TELAIO','JSTableRows':[{'JSTabRowCodice':'3L','JSTabRowDesc':'Tre lati'},{'JSTabRowCodice':'4L','JSTabRowDesc':'Quattro lati'}]}," &
        "{'JSTabName':'TINTE','JSTableRows':[{'JSTabRowCodice':'NOCE','JSTabRowDesc':'Noce','JSTabRowColore':-13408615},{'JSTabRowCodice':'RAL9010','JSTabRowDesc':'Bianco','JSTabRowColore':-1}]}," &
        "{'JSTabName':'SISTEMI_APERTURA','JSTableRows':[{'JSTabRowCodice':'AR','JSTabRowDesc':'Anta ribalta','JSTabRowSistAp':'DKD'}]}," &
        "{'JSTabName':'PANNELLI','JSTableRows':[{'JSTabRowCodice':'VET','JSTabRowDesc':'Vetro'}]}]"

    ''' <summary>
    ''' GestorePWApp is Shared, so each test starts from a reset with the same catalogue and tables.
    ''' The shared Collection attribute keeps the three test classes from running in parallel on
    ''' that state.
    ''' </summary>
    Public Sub New()
        GestorePWApp.ResetAll()
        GestorePWApp.AddJSCatalogo(Catalogue)
        GestorePWApp.SetTables(Tables)
    End Sub

    <Fact>
    Public Sub W1_ListsArticlesAndOnlyTheModelsOfTheGivenArticle()
        Dim articles = JArray.Parse(GestorePWApp.GetListaArticoli_as_JSON())
        Assert.Equal({"FIN", "DEMO"}, articles.Select(Function(a) a.Value(Of String)("JSArtCodice")))
        Assert.Equal("AZ1", articles(0).Value(Of String)("JSAziendaUID"))

        Dim models = JArray.Parse(GestorePWApp.GetListaModelli_as_JSON("CAT1", "FIN"))
        Assert.Equal({"F1", "F2"}, models.Select(Function(m) m.Value(Of String)("JSModCodice")))
        ' With no article code, the models of every article come back: 2 + 1 = 3.
        Assert.Equal(3, JArray.Parse(GestorePWApp.GetListaModelli_as_JSON("CAT1", Nothing)).Count)
    End Sub

    <Fact>
    Public Sub W2_ReadsTablesAndRowsByName()
        ' An unknown row or table gives Nothing instead of failing.
        Assert.Equal("Noce", GestorePWApp.GetTableRow("TINTE", "NOCE").JSTabRowDesc)
        Assert.Null(GestorePWApp.GetTableRow("TINTE", "ROSSO"))
        Assert.Null(GestorePWApp.GetTable("SERIE"))
        Assert.Equal(2, JObject.Parse(GestorePWApp.GetTableSerialized("TIPO_TELAIO"))("JSTableRows").Count)
    End Sub

    <Fact>
    Public Sub W3_BuildsTwoSideBySideSashesFromAModel()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F2")
        Dim pimJson = GestorePWApp.GetPIMSerialized()

        ' The second sash's outline starts at the cut and spans the full height.
        Dim second = Pim.Points(pimJson, "2._LUCE_EST")
        Assert.Equal(752.5F, second.Min(Function(p) p.X))
        Assert.Equal(1295.0F, second.Max(Function(p) p.X))
        Assert.Equal(1395.0F, second.Max(Function(p) p.Y))
        Assert.Contains("GA1.NUMERO_ANTE=2", GestorePWApp.getMacrocomandi())
    End Sub

    <Fact>
    Public Sub W3_BuildsFromAJSModelAndFromTheDemoScript()
        GestorePWApp.IstanziaNuovoProdottoDaJSModello(New JObject(New JProperty("JSModMacroCmd", TwoSashWindow)).ToString())
        Assert.Contains("GA1.NUMERO_ANTE=2", GestorePWApp.getMacrocomandi())

        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "DEMO", "D1")
        Dim pimJson = GestorePWApp.GetPIMSerialized()
        ' The demo macro yields lights LUCE_DDX_1 to LUCE_DDX_10 and a divider MNT1 whose distinct
        ' X values are 600 and 670, a member 70 wide.
        For i = 1 To 10
            Assert.NotEmpty(Pim.Points(pimJson, "LUCE_DDX_" & i))
        Next
        Assert.Equal({600.0F, 670.0F}, Pim.Points(pimJson, "MNT1").Select(Function(p) p.X).Distinct().OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub W4_OpeningSystemIsExpandedAndBothCodesAreKept()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F1")
        ' Setting the opening system writes both the code AR and the opening DKD taken from its
        ' table row.
        GestorePWApp.ApplicaMC_x_Modifica("GA1.SISTEMA_APERTURA=AR")
        Dim script = GestorePWApp.getMacrocomandi()
        Assert.Contains("GA1.SISTEMA_APERTURA=AR", script)
        Assert.Contains("GA1.APERTURA_ANTE=DKD", script)

        ' A later change is applied to the same product and redraws it, so the right post moves to
        ' 1200.
        GestorePWApp.ApplicaMC_x_Modifica("SER.L=1200")
        Assert.Equal(1200.0F, Pim.Points(GestorePWApp.GetPIMSerialized(), "TELAIO1__MNT_DX").Max(Function(p) p.X))
    End Sub

    <Fact>
    Public Sub W6_ClickSelectsTheGlassAndNamesItsSashGroupAndOpening()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F1")
        ' Besides selecting VET1, the click sets the sash group and frame light in hand, which the
        ' two getters below read.
        Dim pim = JObject.Parse(GestorePWApp.getPIMSerialized_con_OggettoSelezionato(500, 700))
        Assert.Equal("VET1", pim.Value(Of String)("ItemSelezionato_ID"))
        Assert.NotEmpty(pim("PIMElementsHL"))
        Assert.Equal("GA1", GestorePWApp.GetGruppoAnteInGestione())
        Assert.Equal("LUCE1", GestorePWApp.GetLuceTelaioInGestione())
    End Sub

    <Fact>
    Public Sub W6_ClickOnACornerSelectsNothingWithoutFailing()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F1")
        ' A click on the outer corner leaves the selected ID null or empty and throws nothing.
        Dim pim = JObject.Parse(GestorePWApp.getPIMSerialized_con_OggettoSelezionato(0, 0))
        Assert.True(String.IsNullOrEmpty(pim.Value(Of String)("ItemSelezionato_ID")))
    End Sub

    <Fact>
    Public Sub W7_PropertiesChangeTheProductAndDescribeAnyValue()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F1")
        ' SetProperty answers with the description of the chosen row.
        Assert.Equal("Noce", GestorePWApp.SetProperty("TINTA", "NOCE"))
        Assert.Equal("Tre lati", GestorePWApp.SetProperty("TIPO_TELAIO", "3L"))
        Dim script = GestorePWApp.getMacrocomandi()
        Assert.Contains("SER.COLORE=#RGB: 51,102,153", script)
        Assert.Contains("SER.TIPO=P", script)

        Assert.Equal("Bianco", GestorePWApp.GetPropertyDesc("TINTA", "RAL9010"))
        ' COLORE has no table here, so the code itself is returned as the description.
        Assert.Equal("X", GestorePWApp.GetPropertyDesc("COLORE", "X"))
    End Sub

    <Fact>
    Public Sub W8_ButtonsEmptyGlazeOrFillTheSelectedOpening()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F1")
        ' The click selects the glass, and with it the light LUCE1 that the buttons below act on.
        GestorePWApp.getPIMSerialized_con_OggettoSelezionato(500, 700)

        GestorePWApp.ImpostaLuceTelaio_ConLuceVuota()
        Assert.DoesNotContain("addGruppoAnte", GestorePWApp.getMacrocomandi())

        GestorePWApp.ImpostaLuceTelaio_ConPannello()
        ' The backreference requires the CODICE_PANNELLO line to follow its add line with the same
        ' generated ID.
        Assert.Matches("LUCE1\.addPannello\((\d+)\)\r\n\1\.CODICE_PANNELLO=VET", GestorePWApp.getMacrocomandi())

        GestorePWApp.ImpostaLuceTelaio_ConGrpAnteSTD()
        Dim script = GestorePWApp.getMacrocomandi()
        Assert.Matches("LUCE1\.addGruppoAnte\(\d+\)", script)
        Assert.Contains(".CODICE_PANNELLO=VET", script)
        ' The standard sash group replaces the panel and glazes its sash with VET.
        Assert.DoesNotContain("LUCE1.addPannello", script)
    End Sub

    <Fact>
    Public Sub W9_ReadBackScriptRebuildsTheSameProduct()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F2")
        GestorePWApp.ApplicaMC_x_Modifica("GA1.SISTEMA_APERTURA=AR")
        GestorePWApp.ApplicaMC_x_Modifica("TELAIO1.SPESSORE=72")
        ' Rebuilding from the read-back script must give the same script and the same serialized
        ' drawing, character for character.
        Dim script = GestorePWApp.getMacrocomandi()
        Assert.Contains("TELAIO1.SPESSORE=72", script)
        Dim pimJson = GestorePWApp.GetPIMSerialized()

        GestorePWApp.IstanziaProdottoDaMC(script)
        Assert.Equal(script, GestorePWApp.getMacrocomandi())
        Assert.Equal(pimJson, GestorePWApp.GetPIMSerialized())
    End Sub

    <Fact>
    Public Sub W10_ResetLeavesAnEmptyProductAndNoCatalogue()
        GestorePWApp.IstanziaNuovoProdottoDaModello("CAT1", "FIN", "F1")
        GestorePWApp.ResetProdottoInGestione()
        ' After a product reset, the root line getSerramento().ID=SER leads the script. The
        ' catalogue survives until ResetAll, which empties the article list.
        Assert.Equal("getSerramento().ID=SER", GestorePWApp.getMacrocomandi().Split(vbCrLf)(0))
        Assert.DoesNotContain("TELAIO1", GestorePWApp.getMacrocomandi())

        GestorePWApp.ResetAll()
        Assert.Equal("[]", GestorePWApp.GetListaArticoli_as_JSON())
    End Sub

    <Fact>
    Public Sub SashOwnOpeningGivesItsHandle()
        GestorePWApp.IstanziaProdottoDaMC(Pim.OneSashWindow)
        ' The one-sash window's sash has its own opening, so the drawing must hold at least one
        ' element described as MANIGLIA.
        Dim maniglie = JObject.Parse(GestorePWApp.GetPIMSerialized())("PIMElements").
            Where(Function(e) e.Value(Of String)("ElDesc") = "MANIGLIA")
        Assert.NotEmpty(maniglie)
    End Sub

    <Fact>
    Public Sub SashAddressedFromTheProductWithoutFrame()
        ' With addTelaioFittizio, the sash is addressed from SER as getAnta(1). It must be read
        ' back with its opening, and SER.COMPOSIZIONE_SN must be kept.
        GestorePWApp.IstanziaProdottoDaMC(Pim.Script(
            "SER.TIPO=F", "SER.L=1000", "SER.H_SX=1400", "SER.H_DX=1400", "SER.addTelaioFittizio(TELAIO1)",
            "TELAIO1.getLuce1().addGruppoAnte(GA1)", "SER.getAnta(1).MODO_APERTURA=SX", "SER.COMPOSIZIONE_SN=S"))
        Dim script = GestorePWApp.getMacrocomandi()
        Assert.Contains(".MODO_APERTURA=SX", script)
        Assert.Contains("SER.COMPOSIZIONE_SN=S", script)

        ' Loading another product must drop COMPOSIZIONE_SN instead of carrying it over.
        GestorePWApp.IstanziaProdottoDaMC(Pim.OneSashWindow)
        Assert.DoesNotContain("COMPOSIZIONE_SN", GestorePWApp.getMacrocomandi())
    End Sub

End Class
