''' <summary>
''' The start: does the part of the two hosts that load the library, on the sample in data/.
''' Arguments: catalogue ID, article, model, then any further macro commands (default: CAT1 FIN F1).
''' </summary>
Module Program

    ''' <summary>A point inside the glass of every sample model.</summary>
    Private Const CLICK_X As Integer = 300, CLICK_Y As Integer = 300

    ''' <summary>
    ''' Returns 0 when every step completes and 1 when any step throws. The positional arguments
    ''' fall back one by one, so with no arguments the run uses CAT1, FIN and F1.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' The data folder is resolved next to the executable, not from the working directory.
        Dim dati As String = IO.Path.Combine(AppContext.BaseDirectory, "data")
        Dim catalogo As String = If(args.Length > 0, args(0), "CAT1")
        Dim articolo As String = If(args.Length > 1, args(1), "FIN")
        Dim modello As String = If(args.Length > 2, args(2), "F1")
        Try
            ' The web front end, through the Shared façade.
            GestorePWApp.AddJSCatalogo(IO.File.ReadAllText(IO.Path.Combine(dati, "catalogo.json")))
            GestorePWApp.SetTables(IO.File.ReadAllText(IO.Path.Combine(dati, "tabelle.json")))
            Stampa("Articoli", GestorePWApp.GetListaArticoli_as_JSON())
            Stampa("Modelli di " & articolo, GestorePWApp.GetListaModelli_as_JSON(catalogo, articolo))
            Stampa("Tabella PANNELLI", GestorePWApp.GetTableSerialized("PANNELLI"))
            ' The catalogue and tables are loaded first. Then the product is instanced from
            ' catalogue, article and model.
            GestorePWApp.IstanziaNuovoProdottoDaModello(catalogo, articolo, modello)
            ' Every argument after the third is applied to that product in order. With three or
            ' fewer arguments, none is applied.
            For Each mc As String In args.Skip(3)
                GestorePWApp.ApplicaMC_x_Modifica(mc)
            Next
            Stampa("Tinta", GestorePWApp.SetProperty("TINTA", "NOCE") & " (RAL9010: " & GestorePWApp.GetPropertyDesc("TINTA", "RAL9010") & ")")
            ' The same macro script is later passed to the desktop host, so both hosts start from
            ' this product.
            Dim script As String = GestorePWApp.getMacrocomandi()
            Stampa("Macro-comandi", script)
            Stampa("PIM", GestorePWApp.GetPIMSerialized())
            ' The returned value is not used. The sash group and light printed next are read after
            ' this call with the same point.
            GestorePWApp.getPIMSerialized_con_OggettoSelezionato(CLICK_X, CLICK_Y)
            Stampa("Selezione in " & CLICK_X & "," & CLICK_Y, "gruppo ante " & GestorePWApp.GetGruppoAnteInGestione() & ", luce " & GestorePWApp.GetLuceTelaioInGestione())

            ' The desktop host, with its data service and the DDX bridge to the CAD/CAM host.
            Dim gestore As New GestoreStrutturaSerramento(New DataManager_HOST(IO.File.ReadAllText(IO.Path.Combine(dati, "host_settings.txt"))))
            gestore.impostaStrutturaSerramento(script)
            Dim ser As StrutturaSerramento = gestore.getStrutturaSerramento()
            Stampa("Struttura del host", gestore.getMC_from_Struttura())
            Stampa("Selezione del host", gestore.GetPIMSerramento(New List(Of String), CLICK_X, CLICK_Y).ItemSelezionato_ID)
            ' A light without a sash group gives Nothing here, and then the base lookup is
            ' skipped.
            Dim gruppo As GruppoAnte = ser.getLuce1().getGruppoAnte()
            If gruppo IsNot Nothing Then
                ' Sashes are indexed from 1. "INF" picks the add-on on the bottom side of the
                ' first sash's frame.
                Dim zoccolo As Affiancato = gruppo.getAnta(1).getTelaio().getAffiancato_by_Pos("INF")
                Stampa("Sezione ottimizzata", zoccolo.getID() & " = " & zoccolo.getSezione() & " (" & gestore.getDataManager().getSerExpression(zoccolo.getDMPropertyName("PR_SEZIONE")) & ")")
            End If
            Dim generatore As New BridgeDDX_PowerWin_CommandGenerator()
            Dim ddx = generatore.getDDXCommands_x_PowerWinAPI(ser, "POS1", 1)
            Stampa("Comandi DDX", ddx.CommandString)
            Stampa("Mappatura DDX", String.Join(vbCrLf, ddx.MappingAgileToDDX.Select(Function(kvp) kvp.Key & " -> " & kvp.Value)))
            Stampa("Righe LOG", generatore.getComandiDDX_x_FileLOG(gestore, modello & ".pow", 1, "POS1", 1))

            ' Trim drops surrounding whitespace, such as a trailing newline, from the file before
            ' it is parsed.
            Dim risultato As New DDX_StrutturaSerramento(IO.File.ReadAllText(IO.Path.Combine(dati, "ddx_result.txt")).Trim())
            ' The mapping produced when the commands were generated is passed together with the
            ' result, so the result's items can be matched back to the structure.
            gestore.setDDX_StrutturaSerramento(risultato, ddx.MappingAgileToDDX)
            Stampa("Risultato DDX", risultato.getStringaStruttura_ConNomiDdxID())
            ' This command runs after the result is set. The cover listed next is then filtered
            ' with VIS=TELAIETTO.
            gestore.impostaStrutturaSerramento("TELAIO1.addTelaiettoCover(COV1)")
            Stampa("Cover dal risultato DDX", Newtonsoft.Json.JsonConvert.SerializeObject(gestore.GetPIMSerramento(New List(Of String) From {"VIS=TELAIETTO"})))
            Dim taglio = ser.elaboraLavorazioneManuale(New Lavorazione With {.serItem = ser.getSubItemByID("TELAIO1__MNT_SX"),
                .Faccia_CodiceAnagLav = "#TESTA_SUP", .profonditaLavorazine = 12, .posizioneCaricamento = "BEST"})
            Stampa("Taglio di testa", taglio.getSerItemID() & " fase " & taglio.FaseConSubfase & ", angolo " & taglio.CDL_AngoloRispettoAllaPerpendicolare)
            Stampa("Uw", ser.getUw().ToString())
            Stampa("Abbattimento acustico", ser.getLuce1().getAbbattimentoAcustico())

            ' The web front end's buttons and reset, on its product.
            GestorePWApp.ImpostaLuceTelaio_ConLuceVuota()
            Stampa("Luce svuotata", GestorePWApp.getMacrocomandi())
            ' The macro commands are printed before and after the reset, so the two outputs can be
            ' compared.
            GestorePWApp.ResetAll()
            Stampa("Dopo il reset", GestorePWApp.getMacrocomandi())
            Return 0
        Catch ex As Exception
            ' Only the message is written, without the stack trace.
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Each block gets a "== " title line followed by its text.
    ''' </summary>
    Private Sub Stampa(titolo As String, testo As String)
        Console.WriteLine("== " & titolo)
        Console.WriteLine(testo)
    End Sub

End Module
