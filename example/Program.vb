''' <summary>
''' The start: does the part of the two hosts that load the library, on the sample in data/.
''' Arguments: catalogue ID, article, model, then any further macro commands (default: CAT1 FIN F1).
''' </summary>
Module Program

    Function Main(args As String()) As Integer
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
            GestorePWApp.IstanziaNuovoProdottoDaModello(catalogo, articolo, modello)
            For Each mc As String In args.Skip(3)
                GestorePWApp.ApplicaMC_x_Modifica(mc)
            Next
            Dim script As String = GestorePWApp.getMacrocomandi()
            Stampa("Macro-comandi", script)
            Stampa("PIM", GestorePWApp.GetPIMSerialized())

            ' The desktop host, with its data service and the DDX bridge to the CAD/CAM host.
            Dim gestore As New GestoreStrutturaSerramento(New DataManager_HOST(IO.File.ReadAllText(IO.Path.Combine(dati, "host_settings.txt"))))
            gestore.impostaStrutturaSerramento(script)
            Dim ser As StrutturaSerramento = gestore.getStrutturaSerramento()
            Dim generatore As New BridgeDDX_PowerWin_CommandGenerator()
            Dim ddx = generatore.getDDXCommands_x_PowerWinAPI(ser, "POS1", 1)
            Stampa("Comandi DDX", ddx.CommandString)
            Stampa("Mappatura DDX", String.Join(vbCrLf, ddx.MappingAgileToDDX.Select(Function(kvp) kvp.Key & " -> " & kvp.Value)))
            Stampa("Righe LOG", generatore.getComandiDDX_x_FileLOG(gestore, modello & ".pow", 1, "POS1", 1))

            Dim risultato As New DDX_StrutturaSerramento(IO.File.ReadAllText(IO.Path.Combine(dati, "ddx_result.txt")).Trim())
            gestore.setDDX_StrutturaSerramento(risultato, ddx.MappingAgileToDDX)
            Stampa("Risultato DDX", risultato.getStringaStruttura_ConNomiDdxID())
            Stampa("Uw", ser.getUw().ToString())
            Stampa("Abbattimento acustico", ser.getLuce1().getAbbattimentoAcustico())
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    Private Sub Stampa(titolo As String, testo As String)
        Console.WriteLine("== " & titolo)
        Console.WriteLine(testo)
    End Sub

End Module
