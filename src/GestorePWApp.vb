''' <summary>
''' Holds, in shared state, the loaded catalogs, the lookup tables and the single product being
''' edited, and turns catalog choices, property settings and button actions into macro-command text
''' applied through _GestSer. Catalogs arrive as JSON through AddJSCatalogo and tables through
''' SetTables, and the listing methods flatten them into row objects serialized back to JSON. A
''' product is started from a catalog model, from a serialized model or from raw macro commands, and
''' each of these first calls ResetProdottoInGestione. getPIMSerialized_con_OggettoSelezionato
''' stores the PIM in _LastPIM, which GetGruppoAnteInGestione and GetLuceTelaioInGestione read to
''' find what the button actions work on. Until it runs, those return Nothing and the actions do
''' nothing.
''' </summary>
Public Class GestorePWApp

#Region "Property & Fields"

    ''' <summary>
    ''' Catalog code chosen by SetCatalogoInUso. Only GetJSCatalogo_x_TEST reads it, and neither
    ''' reset clears it.
    ''' </summary>
    Private Shared _CatalogoInUso As String
    ''' <summary>
    ''' PIM from the last selection query. It is Nothing after a product reset until
    ''' getPIMSerialized_con_OggettoSelezionato runs again.
    ''' </summary>
    Private Shared _LastPIM As ProductInformationModeling

    ''' <summary>
    ''' Catalogs keyed by their own JSCatalogoID.
    ''' </summary>
    Private Shared _DictCataloghi As New Dictionary(Of String, JSData_x_PWA.JSCatalogo)
    Private Shared _DataManager As New DataManager_TEST
    Private Shared _DictProprieta As New Dictionary(Of String, String)
    ''' <summary>
    ''' Shared field initializers run in declaration order, so _DataManager already exists when it
    ''' is passed here. Moving this line above it would pass Nothing.
    ''' </summary>
    Private Shared _GestSer As New GestoreStrutturaSerramento(_DataManager)
    ''' <summary>
    ''' Option list passed to both PIM requests and cleared on product reset.
    ''' </summary>
    Private Shared _Opzioni As New List(Of String)
    ''' <summary>
    ''' Lookup tables searched by GetTable. They survive both resets and are replaced only by
    ''' SetTables.
    ''' </summary>
    Private Shared _Tables As New List(Of JSData_x_PWA.JSTable)

#End Region

    ''' <summary>
    ''' Clears the catalogs and the product in progress. The tables and the chosen catalog code are
    ''' kept.
    ''' </summary>
    Public Shared Sub ResetAll()
        _DictCataloghi.Clear()
        ResetProdottoInGestione()
    End Sub

    ''' <summary>
    ''' Drops everything tied to the current product, including _LastPIM, so the selection-based
    ''' helpers return Nothing until a new PIM is requested.
    ''' </summary>
    Public Shared Sub ResetProdottoInGestione()
        _DictProprieta.Clear()
        _GestSer.ResetAll()
        _DataManager.ResetAll()
        _Opzioni.Clear()

        _LastPIM = Nothing
    End Sub

    Public Shared Function getMacrocomandi() As String
        Return _GestSer.getStrutturaSerramento.getMacroComandi
    End Function

#Region "JSCatalogo"
    Public Shared Sub AddJSCatalogo(JSCatalogoString As String)
        ' Nothing or empty input is ignored. Otherwise Dictionary.Add throws ArgumentException if
        ' a catalog with the same JSCatalogoID is already loaded.
        If Not String.IsNullOrEmpty(JSCatalogoString) Then
            Dim JSCat As JSData_x_PWA.JSCatalogo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JSData_x_PWA.JSCatalogo)(JSCatalogoString)
            _DictCataloghi.Add(JSCat.JSCatalogoID, JSCat)
        End If

    End Sub

#Region "GetAll"
    Public Class JSRowArticoloBase
        Public JSAziendaUID As String

        Public JSCatalogoID As String
        Public JSArtCodice As String
        Public JSArtDesc As String

        Public JSImageFileID As Integer
        Public JSImageReposID As String
        Public JSImageReposFileID As String

    End Class

    ''' <summary>
    ''' Produces one row per article of every loaded catalog, in dictionary enumeration order. A
    ''' catalog whose article list is Nothing contributes no rows.
    ''' </summary>
    Public Shared Function GetListaArticoli_as_JSON() As String
        Dim lista As New List(Of JSRowArticoloBase)

        For Each kvp As KeyValuePair(Of String, JSData_x_PWA.JSCatalogo) In _DictCataloghi
            Dim JSCat As JSData_x_PWA.JSCatalogo = kvp.Value

            If utility.IsNothing(JSCat.JSArticoli) Then
                Continue For
            End If

            For Each art As JSData_x_PWA.JSArticolo In JSCat.JSArticoli
                Dim row As New JSRowArticoloBase
                row.JSAziendaUID = JSCat.JSAzienda.JSUID
                row.JSCatalogoID = JSCat.JSCatalogoID

                row.JSArtCodice = art.JSCodice
                row.JSArtDesc = art.JSDescrizione

                row.JSImageFileID = 0
                row.JSImageReposID = "**TO-DO***"
                row.JSImageReposFileID = "**TO-DO***"

                lista.Add(row)

            Next
        Next
        Return Newtonsoft.Json.JsonConvert.SerializeObject(lista)
    End Function

    Public Class JSRowModelloArt
        Public JSAziendaUID As String

        Public JSCatalogoID As String
        Public JSArtCodice As String
        Public JSArtDesc As String

        Public JSModCodice As String
        Public JSModDesc As String
        Public JSModPIM As String
        Public JSModMacroCmd As String

        ''' <summary>
        ''' Reference to the source model, serialized with the row as a nested object.
        ''' </summary>
        Public JSModART As JSData_x_PWA.JSModelloART

    End Class

    Public Shared Function GetListaModelli_as_JSON(CatalogoID As String, ArticoloCodice As String) As String
        Dim lista As List(Of JSRowModelloArt) = GetListaModelli_as_Rows(CatalogoID, ArticoloCodice)
        Return Newtonsoft.Json.JsonConvert.SerializeObject(lista)
    End Function

    ''' <summary>
    ''' Returns an empty list, never Nothing, when the catalog is unknown or has no articles.
    ''' </summary>
    Public Shared Function GetListaModelli_as_Rows(CatalogoID As String, ArticoloCodice As String) As List(Of JSRowModelloArt)
        Dim lista As New List(Of JSRowModelloArt)

        Dim JSCat As JSData_x_PWA.JSCatalogo = Nothing
        If _DictCataloghi.ContainsKey(CatalogoID) Then
            JSCat = _DictCataloghi(CatalogoID)
        Else
            Return lista
        End If

        If utility.IsNothing(JSCat.JSArticoli) Then
            Return lista
        End If

        For Each art As JSData_x_PWA.JSArticolo In JSCat.JSArticoli
            ' An empty ArticoloCodice disables the filter. ("C1", "") yields one row per model of
            ' every article in C1, while ("C1", "A7") keeps only the models of article A7.
            If Not String.IsNullOrEmpty(ArticoloCodice) AndAlso ArticoloCodice <> art.JSCodice Then Continue For

            For Each mod_art As JSData_x_PWA.JSModelloART In art.JSModelli
                Dim row As New JSRowModelloArt
                row.JSAziendaUID = JSCat.JSAzienda.JSUID
                row.JSCatalogoID = JSCat.JSCatalogoID

                row.JSArtCodice = art.JSCodice
                row.JSArtDesc = art.JSDescrizione

                row.JSModCodice = mod_art.JSModCodice
                row.JSModDesc = mod_art.JSModDesc
                row.JSModPIM = mod_art.JSModPIM
                row.JSModMacroCmd = mod_art.JSModMacroCmd

                row.JSModART = mod_art

                lista.Add(row)
            Next
        Next
        Return (lista)
    End Function

#End Region

#End Region

#Region "CreaNuovoProdotto"

    ''' <summary>
    ''' Rebuilds the product from the macro commands stored on the matching catalog model.
    ''' </summary>
    Public Shared Sub IstanziaNuovoProdottoDaModello(CatalogoID As String, ArticoloCodice As String, ModelloCodice As String)
        ResetProdottoInGestione()

        Dim JSModART As JSRowModelloArt = GetJSModelloArt_da_Catalogo(CatalogoID, ArticoloCodice, ModelloCodice)

        _GestSer.impostaStrutturaSerramento(JSModART.JSModMacroCmd)

    End Sub

    Public Shared Sub SetCatalogoInUso(CatalogoCodice As String)
        _CatalogoInUso = CatalogoCodice
    End Sub
    ''' <summary>
    ''' Returns Nothing when no catalog code is set or that catalog is not loaded.
    ''' </summary>
    Public Shared Function GetJSCatalogo_x_TEST() As JSData_x_PWA.JSCatalogo
        If String.IsNullOrEmpty(_CatalogoInUso) Then
            Return Nothing
        End If

        If _DictCataloghi.ContainsKey(_CatalogoInUso) Then
            Return _DictCataloghi(_CatalogoInUso)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing input leaves the list empty. Otherwise the list is replaced by the deserialized one;
    ''' the JSON literal null leaves it Nothing, which GetTable tolerates.
    ''' </summary>
    Public Shared Sub SetTables(TablesSerializzato As String)
        _Tables.Clear()

        If utility.IsNothing(TablesSerializzato) Then
            Exit Sub
        End If

        _Tables = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of JSData_x_PWA.JSTable))(TablesSerializzato)

    End Sub


    ''' <summary>
    ''' Takes one model serialized as JSON and applies its JSModMacroCmd after the reset.
    ''' </summary>
    Public Shared Sub IstanziaNuovoProdottoDaJSModello(JSModArt_Serialized As String)
        ResetProdottoInGestione()

        Dim JSModART As JSData_x_PWA.JSModelloART = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JSData_x_PWA.JSModelloART)(JSModArt_Serialized)

        _GestSer.impostaStrutturaSerramento(JSModART.JSModMacroCmd)
    End Sub

    ''' <summary>
    ''' Builds the product directly from macro-command text, with no catalog lookup.
    ''' </summary>
    Public Shared Sub IstanziaProdottoDaMC(macroComandi As String)
        ResetProdottoInGestione()

        _GestSer.impostaStrutturaSerramento(macroComandi)
    End Sub

    Public Shared Function GetTableSerialized(TableName As String) As String
        Dim JSTab As JSData_x_PWA.JSTable = GetTable(TableName)
        ' An unknown table name serializes Nothing, which gives the JSON text null.
        Return Newtonsoft.Json.JsonConvert.SerializeObject(JSTab)
    End Function

    ''' <summary>
    ''' Linear search that returns the first table whose JSTabName equals TableName, or Nothing.
    ''' </summary>
    Public Shared Function GetTable(TableName As String) As JSData_x_PWA.JSTable
        If utility.IsNothing(_Tables) OrElse _Tables.Count = 0 Then
            Return Nothing
        End If
        For Each jst As JSData_x_PWA.JSTable In _Tables
            If jst.JSTabName = TableName Then
                Return jst
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first row with the given code in the named table, or Nothing when either the
    ''' table or the row is missing. Every property lookup ends here.
    ''' </summary>
    Public Shared Function GetTableRow(TabName As String, RowCode As String) As JSData_x_PWA.JSTableRow
        Dim Tab As JSData_x_PWA.JSTable = GetTable(TabName)
        If utility.IsNothing(Tab) Then
            Return Nothing
        End If
        For Each jstr As JSData_x_PWA.JSTableRow In Tab.JSTableRows
            If jstr.JSTabRowCodice = RowCode Then
                Return jstr
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Looks only at the first article whose code matches; if none of its models match, it returns
    ''' Nothing without checking later articles. The row it builds leaves JSAziendaUID and JSModART
    ''' unset.
    ''' </summary>
    Private Shared Function GetJSModelloArt_da_Catalogo(CatalogoID As String, ArticoloCodice As String, ModelloCodice As String) As JSRowModelloArt
        Dim JSCat As JSData_x_PWA.JSCatalogo = Nothing
        If _DictCataloghi.ContainsKey(CatalogoID) Then
            JSCat = _DictCataloghi(CatalogoID)
        Else
            Return Nothing
        End If
        If utility.IsNothing(JSCat.JSArticoli) Then
            Return Nothing
        End If

        For Each Art As JSData_x_PWA.JSArticolo In JSCat.JSArticoli
            If ArticoloCodice = Art.JSCodice Then
                For Each mod_art As JSData_x_PWA.JSModelloART In Art.JSModelli
                    If mod_art.JSModCodice = ModelloCodice Then
                        Dim row As New JSRowModelloArt
                        row.JSCatalogoID = JSCat.JSCatalogoID
                        row.JSArtCodice = Art.JSCodice
                        row.JSArtDesc = Art.JSDescrizione

                        row.JSModCodice = mod_art.JSModCodice
                        row.JSModDesc = mod_art.JSModDesc
                        row.JSModPIM = mod_art.JSModPIM
                        row.JSModMacroCmd = mod_art.JSModMacroCmd

                        Return row
                    End If
                Next
                Return Nothing
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the command, and for commands containing APERTURA also applies a derived
    ''' APERTURA_ANTE command for the same group.
    ''' </summary>
    Public Shared Sub ApplicaMC_x_Modifica(MacroCmd As String)
        Try

            _GestSer.impostaStrutturaSerramento(MacroCmd)

            ' For "12.SISTEMA_APERTURA=AR", the group ID is "12" (the text before the first dot)
            ' and the system ID is "AR" (the text after the first equals sign). If row AR of
            ' SISTEMI_APERTURA has a non-empty JSTabRowSistAp value V, "12.APERTURA_ANTE=V" is
            ' applied next. A matching command without a dot makes Substring throw, and the
            ' exception reaches the caller.
            If MacroCmd.Contains("APERTURA") Then
                Dim pos As Integer = MacroCmd.IndexOf(".")
                Dim IDGrpAnte As String = MacroCmd.Substring(0, pos)

                pos = MacroCmd.IndexOf("=")
                Dim IdSistApertura As String = MacroCmd.Substring(pos + 1)
                Dim JSTR As JSData_x_PWA.JSTableRow = GetTableRow("SISTEMI_APERTURA", IdSistApertura)
                If Not utility.IsNothing(JSTR) AndAlso Not String.IsNullOrEmpty(JSTR.JSTabRowSistAp) Then
                    Dim MC As String = IDGrpAnte & ".APERTURA_ANTE=" & JSTR.JSTabRowSistAp
                    ' The derived command also contains APERTURA, but it goes straight to _GestSer
                    ' rather than back through this method, so it cannot trigger another round.
                    _GestSer.impostaStrutturaSerramento(MC)
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Shared Function GetPIMSerialized() As String
        ' Passes the fixed coordinates -999, -999 and, unlike the selection variant, leaves
        ' _LastPIM untouched.
        Return Newtonsoft.Json.JsonConvert.SerializeObject(_GestSer.GetPIMSerramento(_Opzioni, -999, -999))
    End Function

    Public Shared Function getPIMSerialized_con_OggettoSelezionato(selectObject_X As Integer, selectObject_Y As Integer) As String
        ' Stored so that GetGruppoAnteInGestione and GetLuceTelaioInGestione can resolve the
        ' selected item later.
        _LastPIM = _GestSer.GetPIMSerramento_ConHL_x_OggettoSelezionato(_Opzioni, selectObject_X, selectObject_Y)
        Return Newtonsoft.Json.JsonConvert.SerializeObject(_LastPIM)
    End Function

#End Region

#Region "getSetPropriety"

    ''' <summary>
    ''' Records the value, then finds its table row through the stored value. An unmapped property
    ''' or an unknown value returns propVal unchanged and applies nothing. Only when a row exists do
    ''' TIPO_TELAIO and TINTA also change the structure, and then the row description is returned.
    ''' </summary>
    Public Shared Function SetProperty(propName As String, propVal As String) As String
        If _DictProprieta.ContainsKey(propName) Then
            _DictProprieta(propName) = propVal
        Else
            _DictProprieta.Add(propName, propVal)
        End If
        Dim JSTR As JSData_x_PWA.JSTableRow = GetPropertyRow(propName)
        If utility.IsNothing(JSTR) Then
            Return propVal
        End If

        Select Case propName
            Case "TIPO_TELAIO"
                SetTipoTelaio(propVal)

            Case "TINTA"
                SetTinta(JSTR)
        End Select

        Return JSTR.JSTabRowDesc

    End Function

    Public Shared Sub SetTipoTelaio(PropVal As String)
        Dim MacroComando As String
        Select Case PropVal
            ' Each value maps to two macro lines joined by CRLF. For example, 4L gives SER.TIPO=F
            ' followed by TELAIO1.SPESSORE=70, and any value other than 3L or 4L gets the last
            ' pair.
            Case "3L" : MacroComando = "SER.TIPO=P" & vbCrLf & "TELAIO1.SPESSORE=70"
            Case "4L" : MacroComando = "SER.TIPO=F" & vbCrLf & "TELAIO1.SPESSORE=70"
            Case Else : MacroComando = "SER.TIPO=F" & vbCrLf & "TELAIO1.SPESSORE=2"
        End Select

        ApplicaMC_x_Modifica(MacroComando)
    End Sub

    Public Shared Sub SetTinta(Row As JSData_x_PWA.JSTableRow)
        Dim ColRGB As String
        ' A missing row or colour falls back to white. Otherwise the stored integer is read as
        ' ARGB and the alpha byte is dropped, so -16711936 (0xFF00FF00) gives "#RGB: 0,255,0".
        If utility.IsNothing(Row) OrElse Not Row.JSTabRowColore.HasValue Then
            ColRGB = "#RGB: 255,255,255"
        Else
            Dim Col As System.Drawing.Color = System.Drawing.Color.FromArgb(Row.JSTabRowColore.Value)
            ColRGB = "#RGB: " & Col.R.ToString & "," & Col.G.ToString & "," & Col.B.ToString
        End If
        Dim MC As String = "SER.COLORE=" & ColRGB
        ApplicaMC_x_Modifica(MC)
    End Sub

    ''' <summary>
    ''' Looks up the given value directly without storing it. Returns the row description, or the
    ''' value itself when no table or row matches.
    ''' </summary>
    Public Shared Function GetPropertyDesc(propName As String, propVal As String) As String
        Dim JSTR As JSData_x_PWA.JSTableRow = GetPropertyRow(propName, propVal)

        If utility.IsNothing(JSTR) Then
            Return propVal
        End If
        Return JSTR.JSTabRowDesc
    End Function


    ''' <summary>
    ''' Reads the value back from _DictProprieta; a missing or empty value means no row.
    ''' </summary>
    Private Shared Function GetPropertyRow(propName As String) As JSData_x_PWA.JSTableRow
        Dim propVal As String = Nothing

        If _DictProprieta.ContainsKey(propName) Then
            propVal = _DictProprieta(propName)
        End If

        If String.IsNullOrEmpty(propVal) Then
            Return Nothing
        End If

        Return GetPropertyRow(propName, propVal)

    End Function

    ''' <summary>
    ''' Maps a property name to its lookup table. Names not listed here give Nothing, so
    ''' GetPropertyDesc("ALTEZZA", "1200") returns "1200".
    ''' </summary>
    Private Shared Function GetPropertyRow(propName As String, propVal As String) As JSData_x_PWA.JSTableRow
        Dim TabName As String
        Select Case propName
            Case "SERIE" : TabName = "SERIE"
            Case "TIPO_SERRAMENTO" : TabName = "TIPO_SER"
            Case "TIPO_TELAIO" : TabName = "TIPO_TELAIO"
            Case "TINTA" : TabName = "TINTE"

            Case "NUMERO_ANTE" : TabName = "NUMERO_ANTE"
            Case "SISTEMA_APERTURA" : TabName = "SISTEMI_APERTURA"

            Case "CODICE_PANNELLO" : TabName = "PANNELLI"
            Case "TIPO_DISEGNO" : TabName = "PANNELLI_TIPO_DISEGNO"


            Case Else : TabName = ""
        End Select

        If String.IsNullOrEmpty(TabName) Then
            Return Nothing
        End If
        Return GetTableRow(TabName, propVal)
    End Function

    ''' <summary>
    ''' Returns the ID of the selected group ante, or of the nearest group ante above the selected
    ''' item. A missing PIM, selection or ancestor, or a failed cast, yields Nothing.
    ''' </summary>
    Public Shared Function GetGruppoAnteInGestione() As String
        If utility.IsNothing(_LastPIM) Then
            Return Nothing
        End If

        If String.IsNullOrEmpty(_LastPIM.ItemSelezionato_ID) Then
            Return Nothing
        End If

        If _LastPIM.ItemSelezionato_Tipo = "#GRP_ANTE" Then
            Return _LastPIM.ItemSelezionato_ID
        End If

        'Se l'oggetto in gestione è un gruppo Anta
        Try
            ' CType throws when the selected item is not a SerItem, and the catch turns that into
            ' Nothing.
            Dim serGroup_ante As GruppoAnte = CType(_LastPIM.ItemSelezionato, SerItem).getParent("#GRP_ANTE")
            If utility.IsNothing(serGroup_ante) Then
                Return Nothing
            End If

            Return serGroup_ante.getID
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the frame light the button actions work on. That is the selected light itself, the
    ''' parent of a selected main-frame panel, the parent of a selected group ante, or the parent of
    ''' the group ante that contains the selection.
    ''' </summary>
    Public Shared Function GetLuceTelaioInGestione() As String
        If utility.IsNothing(_LastPIM) Then
            Return Nothing
        End If

        If String.IsNullOrEmpty(_LastPIM.ItemSelezionato_ID) Then
            Return Nothing
        End If

        If _LastPIM.ItemSelezionato_Tipo = "#LUCE" Then
            Return _LastPIM.ItemSelezionato_ID
        End If

        Dim serOggetto As SerItem
        Try
            serOggetto = CType(_LastPIM.ItemSelezionato, SerItem)
        Catch ex As Exception
            Return Nothing
        End Try

        If utility.IsNothing(serOggetto) Then
            Return Nothing
        End If

        'Se l'oggetto in gestione è un Pannello o un Divisorio
        If serOggetto.isComponenteDelTelaioPrincipale Then
            ' Within the main frame, only a panel resolves to a light (its parent). A divider or
            ' any other component gives Nothing.
            If serOggetto.getItemTypeCode = "#PANNELLO" Then
                Return serOggetto.getParent.getID
            End If
            If serOggetto.getItemTypeCode = "#DIV" Then
                Return Nothing
            End If
            Return Nothing
        End If

        'Se l'oggetto in gestione è un gruppo Anta
        If serOggetto.getItemTypeCode = "#GRP_ANTE" Then
            Return serOggetto.getParent.getID
        End If

        ' Any other item nested inside a group ante climbs to that group and returns the group's
        ' parent.
        Dim serGroup_ante As GruppoAnte = serOggetto.getParent("#GRP_ANTE")
        If utility.IsNothing(serGroup_ante) Then
            Return Nothing
        End If

        Return serGroup_ante.getParent.getID

    End Function
#End Region

#Region "Funzioni da Pulsanti"

    ''' <summary>
    ''' Does nothing unless a light can be resolved from the last selection.
    ''' </summary>
    Public Shared Sub ImpostaLuceTelaio_ConLuceVuota()
        Dim idLuce As String = GetLuceTelaioInGestione()
        If String.IsNullOrEmpty(idLuce) Then
            Exit Sub
        End If

        ApplicaMC_x_Modifica(idLuce & ".setLuceVuota()")
    End Sub
    Public Shared Sub ImpostaLuceTelaio_ConPannello()
        ' The new ID names the glass and is reused in the second command to set its panel code to
        ' VET. Failures in either command are caught and ignored.
        Dim nextID As Integer = _GestSer.getStrutturaSerramento.getNewUnusedID()
        Dim idLuce As String = GetLuceTelaioInGestione()
        If String.IsNullOrEmpty(idLuce) Then
            Exit Sub
        End If

        Try
            ApplicaMC_x_Modifica(idLuce & ".addVetro(" & nextID & ")")
            ApplicaMC_x_Modifica(nextID & ".CODICE_PANNELLO=VET")
        Catch ex As Exception
        End Try

    End Sub

    Public Shared Sub ImpostaLuceTelaio_ConGrpAnteSTD()
        ' The group ID is taken before anything changes. The panel ID is read only after the group
        ' has been added, so it comes from the updated structure.
        Dim nextID_GrpAnte As Integer = _GestSer.getStrutturaSerramento.getNewUnusedID()
        Dim nextID_Pannello As Integer
        Dim idLuce As String = GetLuceTelaioInGestione()
        If String.IsNullOrEmpty(idLuce) Then
            Exit Sub
        End If

        ' The commands run in order and errors are swallowed, so a failure midway leaves the
        ' earlier steps applied, for example an emptied light with no group.
        Try
            'Elimina tutto quello che c'è nella luce
            ApplicaMC_x_Modifica(idLuce & ".setLuceVuota()")
            'Aggiunge il gruppo ante
            ApplicaMC_x_Modifica(idLuce & ".addGruppoAnte(" & nextID_GrpAnte & ")")
            'Legge la luce standard dell'anta, che contiene il primo pannello
            ApplicaMC_x_Modifica(nextID_GrpAnte.ToString & ".getAnta(1).getTelaio().getLuce1()")
            'Aggiunge il pannello predefinito
            nextID_Pannello = _GestSer.getStrutturaSerramento.getNewUnusedID()
            ApplicaMC_x_Modifica(nextID_GrpAnte.ToString & ".getAnta(1).getTelaio().getLuce1().addVetro(" & nextID_Pannello.ToString & ")")
            ApplicaMC_x_Modifica(nextID_Pannello.ToString & ".CODICE_PANNELLO=VET")

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
