' Models one sash inside a parent GruppoAnte. The sash owns a single Telaio, through which its
' lights and sub-items are reached. Width is stored in the serramento's data manager, while
' opening mode, options and colour fall back to the parent group when they are not set locally.
' applicaMC parses text macro commands and sends them to the frame, the sash light, a sub-item
' found by ID, or one of the sash's own properties. getMacroComandi writes the state back in the
' same syntax, and getComandiDDX emits the DDX equivalent. refresh must run to set or clear the
' link to a reference sash, which drives isLinkedProperty and the frame's link.
Imports PelroVan.SerramentoTYPE
Imports PelroVan.MacroComandiConParser
Imports PelroVan.DictInfo
Public Class Anta
    Inherits PelroVan.SerItem
    ''' <summary>
    ''' Position of the sash in its group. It is used in the IDs, in lookups of mode and options
    ''' from the parent, and in refresh, where index 1 is the one tied to a linked group.
    ''' </summary>
    Private antaIndex As Integer
    ''' <summary>
    ''' Local override of the opening mode, set only through setTipoApertura. When it is Nothing,
    ''' the parent group's mode for this index is used instead.
    ''' </summary>
    Private modoApertura As SerramentoTYPE.TipoApertura
    Public bordoCanalinaFerramenta As Bordo
    Friend colore As String
    ''' <summary>
    ''' Set only by refresh. When not Nothing, it is returned by getLinkedObject and makes most
    ''' properties report as linked.
    ''' </summary>
    Private _linkedAnta As Anta = Nothing
    Public telaio As Telaio
    Friend RifSubLuceDelTelaioInCorrispondenzaDellAnta As Luce = Nothing

    ''' <summary>
    ''' The ID is built as parent ID plus ".ANTA(n)", so group "G1" with index 2 gives "G1.ANTA(2)".
    ''' antaIndex is assigned after clean because clean zeroes it.
    ''' </summary>
    Public Sub New(pAntaIndex As Integer, pGruppoAnte As GruppoAnte)
        MyBase.New(pGruppoAnte.getSerramento())
        Me.ID = pGruppoAnte.ID & ".ANTA(" & pAntaIndex & ")"
        Me.clean()
        Me.setParent(pGruppoAnte)
        antaIndex = pAntaIndex
        Me.telaio = New Telaio(Me)
    End Sub

    ''' <summary>
    ''' Resets index, width (written as 0 to the data manager), colour and link. It leaves
    ''' modoApertura and telaio untouched. loadFromMacroComandi calls it before applying commands.
    ''' </summary>
    Public Sub clean()
        antaIndex = Nothing
        Me.L = 0
        colore = Nothing
        _linkedAnta = Nothing

    End Sub

    Overrides Function getItemTypeCode() As String
        Return "#GRP_ANTE.ANTA(*)"
    End Function

    Public Overrides Function getShortID() As String
        Return getShortAntaID()
    End Function
    ''' <summary>
    ''' For example, group short ID "G1" and index 2 give "G1.A2".
    ''' </summary>
    Function getShortAntaID() As String
        Return Me.getParentGruppoAnte().getShortGruppoAnteID() & ".A" & antaIndex.ToString
    End Function

    ''' <summary>
    ''' An external CAD/CAM ID such as "ANTA3" becomes "A3". Without one, the index comes from
    ''' BridgeDDX for this sash in the serramento's frame and gets an "A" prefix.
    ''' </summary>
    Function getShortAntaDdxID() As String
        Dim idAnta As String = Me.getExternalID_from_CADCAM
        Dim idDDx As String
        If String.IsNullOrEmpty(idAnta) Then
            idAnta = "?"
            Dim iA As Integer = BridgeDDX.getIndiceDDX_dell_Anta(Me.getSerramento.getTelaio, Me)
            idDDx = "A" & iA.ToString
        Else
            idAnta = idAnta.Replace("ANTA", "A")
            idDDx = idAnta
        End If
        Return idDDx
    End Function

    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedAnta
    End Function
    ''' <summary>
    ''' Without a link nothing is linked. Width, in both its short and item-type-qualified names,
    ''' and any "PR_" property always stay local; every other property counts as taken from the
    ''' linked sash.
    ''' </summary>
    Public Overrides Function isLinkedProperty(propertyName As String) As Boolean
        If Utility.IsNothing(getLinkedObject()) Then
            Return False
        ElseIf propertyName = "L" Then
            Return False
        ElseIf propertyName = "#GRP_ANTE.ANTA(*).L" Then
            Return False
        ElseIf propertyName.StartsWith("PR_") Then
            Return False
        Else
            Return True
        End If
    End Function
    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return Me.getParent.getLivelloPerDisegno
    End Function

    Public Overrides Function getParent() As SerItem
        Return MyBase.getParent()
    End Function

    Public Function getParentGruppoAnte() As GruppoAnte
        Return Me.getParent()
    End Function
    Public Overrides Function getSezione() As Decimal
        Return Me.telaio.getSezione()
    End Function

    Public Overrides Function getSpessore() As Decimal
        Return Me.telaio.getSpessore
    End Function

    ''' <summary>
    ''' The local mode wins; otherwise the parent group supplies the mode for this sash's index.
    ''' </summary>
    Public Function getModoApertura() As SerramentoTYPE.TipoApertura

        If Not Utility.IsNothing(modoApertura) Then
            Return modoApertura
        End If
        Return Me.getParentGruppoAnte.getModoApertura_by_AntaIndex(Me.getAntaIndex)

    End Function
    ''' <summary>
    ''' Only a fake sash or a fixed light on the frame counts as fictitious; every other mode,
    ''' including Nothing, gives False.
    ''' </summary>
    Public Function IsAntaFittizia() As Boolean
        Select Case getModoApertura()
            Case SerramentoTYPE.TipoApertura.AperturaAntaFINTA
                Return True
            Case SerramentoTYPE.TipoApertura.AperturaLuceFissaTelaio
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Returns Nothing when no opening mode resolves, either locally or from the parent; otherwise
    ''' the group decides the handle side for this sash.
    ''' </summary>
    Public Function getLatoManiglia() As SerramentoTYPE.LatoManiglia
        SerramentoTYPE.LatoManiglia.NOTE_LatoManiglia()
        If Utility.IsNothing(getModoApertura) Then
            Return Nothing
        End If

        Return getParentGruppoAnte().getLatoManiglia(Me)
    End Function

    Public Function getTipoDisegnoManiglia() As SerramentoTYPE.TipoDisegnoManiglia
        SerramentoTYPE.LatoManiglia.NOTE_LatoManiglia()
        If Utility.IsNothing(getModoApertura) Then
            Return Nothing
        End If

        Return getParentGruppoAnte().getTipoDisegnoManiglia(Me)
    End Function
    ''' <summary>
    ''' The hinge side is read straight from the resolved opening mode.
    ''' </summary>
    Function getLatoCerniere_AAA_VerificareLaNotazione() As String

        If Utility.IsNothing(getModoApertura) Then
            Return Nothing
        End If
        Return getModoApertura().LatoCerniere
    End Function
    ''' <summary>
    ''' Parent options are returned only while no local mode is set; a local mode makes this return
    ''' Nothing.
    ''' </summary>
    Public Function getOpzioniSpecialiApertura() As Dictionary(Of String, String)
        If Not Utility.IsNothing(modoApertura) Then Return Nothing
        Return Me.getParentGruppoAnte().getOpzioniSpecialiApertura_by_AntaIndex(Me.getAntaIndex)
    End Function
    ''' <summary>
    ''' The shared helpers read fixed keys from an options dictionary: "ID", "M" for handle type,
    ''' and "C" for hinges. A missing key gives Nothing or False.
    ''' </summary>
    Public Shared Function getOpzioneApertura_ID(dict As Dictionary(Of String, String)) As String
        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()
        If dict.ContainsKey("ID") Then
            Return dict("ID")
        End If
        Return Nothing
    End Function
    Public Shared Function getOpzioneApertura_TipoManiglia(dict As Dictionary(Of String, String)) As String
        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()
        If dict.ContainsKey("M") Then
            Return dict("M")
        End If
        Return Nothing
    End Function
    Public Shared Function hasOpzioneApertura_CerniereNascoste(dict As Dictionary(Of String, String)) As Boolean
        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()
        If dict.ContainsKey("C") Then
            ' Hidden hinges only when "C" is exactly "N".
            Return (dict("C") = "N")
        End If
        Return False
    End Function

    ''' <summary>
    ''' The frame is the only first-level sub-item; the list is empty when there is no frame.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)

        Dim ris As New List(Of SerItem)
        If Not Utility.IsNothing(telaio) Then
            ris.Add(Me.telaio)
        End If
        Return ris

    End Function
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        If Not Utility.IsNothing(Me.telaio) Then
            Return telaio.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva)
        End If
        Return New List(Of Luce)

    End Function
    ''' <summary>
    ''' Frame elements are collected recursively first, then this sash's own drawing elements are
    ''' appended after them.
    ''' </summary>
    Friend Overrides Function getListOfElements_with_SubElements_DISMESSA(opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of Elemento)
        developer.CodiceDaMigliorare()
        Dim ris As New List(Of Elemento)
        Dim currentOBJ As SerItem
        For Each currentOBJ In Me.getListOfSubItemsDiPrimoLivello(opzioni)
            Dim lstNew As List(Of Elemento) = currentOBJ.getListOfElements_with_SubElements_DISMESSA(opzioni)
            If Not Utility.IsNothing(lstNew) AndAlso lstNew.Count > 0 Then
                ris.AddRange(lstNew)
            End If

        Next
        ris.AddRange(Me.listaElementiPerIlDisegno)


        Return ris

    End Function

    Public ReadOnly Property isLinked() As Boolean
        Get
            Return Not Utility.IsNothing(_linkedAnta)
        End Get
    End Property
    ''' <summary>
    ''' There are three cases. Index 1 in a linked group follows sash 1 of the linked group.
    ''' Otherwise, if the group has linked sashes, the reference sash for this index is used, which
    ''' may be none. In all remaining cases there is no link. The frame is always relinked to match.
    ''' </summary>
    Friend Sub refresh()
        If antaIndex = 1 AndAlso Me.getParentGruppoAnte.isLinked Then
            _linkedAnta = Me.getParentGruppoAnte.getLinkedGruppoAnte.getAnta(1)
            telaio.setAsLinkedTo(_linkedAnta.telaio)
        ElseIf Me.getParentGruppoAnte.hasAnteCollegate Then
            Dim A As Anta = Me.getParentGruppoAnte.getAntaDiRiferimento(antaIndex)
            If Utility.IsNothing(A) Then
                _linkedAnta = Nothing
                telaio.setAsLinkedTo(Nothing)
            Else
                _linkedAnta = A
                telaio.setAsLinkedTo(_linkedAnta.telaio)
            End If

        Else
            _linkedAnta = Nothing
            telaio.setAsLinkedTo(Nothing)
        End If
    End Sub

    Public ReadOnly Property coloreBordi() As String
        Get
            Return ""
        End Get
    End Property
    Public Function getListaLuci() As List(Of Luce)
        Return Me.telaio.getListaSubLuciDelTelaio
    End Function

#Region "MacroComandi Readable!!!"

    ''' <summary>
    ''' Commands are applied in text order after clean, so later assignments overwrite earlier ones.
    ''' </summary>
    Public Sub loadFromMacroComandi(macroComandi As String)
        Me.clean()
        Dim mcParser As New MacroComandiConParser(macroComandi)
        For Each mc As MacroComandiConParser.MacroComando In mcParser.listaMacroComandi
            If mc.getComandoCompleto().StartsWith("ANTA_SX.getLuce1()".ToUpper) Then
                Dim X As String
                X = mc.getComandoCompleto()
            End If
            Me.applicaMC(mc)
        Next
    End Sub
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)
        ' Function-style prefixes are handled first. Each one forwards the command minus its first
        ' identifier, for example "getTelaio().X=1" sends "X=1" to the frame.
        If mc.startWithFunction Then
            Dim STA As String = mc.getPrimaParte.ToUpper

            Dim mcNew As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo())

            If STA = "getTelaio()".ToUpper Then
                ' A getTelaio() command on a fictitious frame promotes it to a standard frame
                ' before forwarding.
                If Me.telaio.tipoTelaio = TipoTelaio.Telaio_No_Telaio Then
                    Me.telaio.setTipoTelaio(TipoTelaio.TelaioStandard)
                End If
                Me.getTelaio().applicaMC(mcNew)
                Exit Sub


            ElseIf STA = "delTelaio()".ToUpper OrElse STA = "rimuoviTelaio()".ToUpper Then
                Throw New Exception("MacroComando deprecato: ")
            ElseIf STA = "getLuceAnta()".ToUpper Then
                ' The sash light is addressable only while the frame is fictitious; with a real
                ' frame the command is rejected.
                If Me.telaio.tipoTelaio = TipoTelaio.Telaio_No_Telaio Then
                    Me.getLuceAnta().applicaMC(mcNew)
                    Exit Sub
                Else
                    Throw New Exception("Impossibile interpretare questa parte di comando." & vbCrLf & mc.getComandoCompleto)
                End If
            ElseIf STA.StartsWith("addTelaio(".ToUpper) Then
                Me.applicaMC_addTelaio(mc.getComandoSenzaPrimoIdentificativo)

                Exit Sub
            ElseIf STA.StartsWith("addTelaioFittizio(".ToUpper) Then
                ' Creates the frame like addTelaio and then marks it as no-frame, which matches
                ' what getMacroComandi writes for fictitious frames.
                Me.applicaMC_addTelaio(mc.getComandoSenzaPrimoIdentificativo)
                Me.telaio.setTipoTelaio(TipoTelaio.Telaio_No_Telaio)

                Exit Sub
            End If

        End If

        ' A plain identifier prefix is resolved as a sub-item ID. An unknown identifier throws
        ' rather than being ignored.
        If mc.hasPrimoIdentificativo Then
            Dim PI As String = mc.getPrimoIdentificativoToUpper
            Dim mcNew As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo())

            Dim sI As SerItem = getSubItemByID(PI)
            If Utility.IsNothing(sI) Then
                Throw New Exception("Impossibile interpretare questa parte di comando." & vbCrLf & "Impossibile riconoscere l'identificativo: " & vbCrLf & mc.getComandoCompleto)
            End If

            sI.applicaMC(mcNew)
            Exit Sub
        End If

        ' Remaining commands are assignments to this sash; any other property name throws.
        Select Case mc.getCommandBeforeEquals_ToUpper
            Case "ID"
                Me.ID = mc.getValore()
            Case "L"
                Me.setL(mc.getValore())
            Case "COLORE"
                colore = mc.getValore()
            Case "MODO_APERTURA"
                Me.setTipoApertura(mc.getValore())
            Case Else
                Throw New Exception("Proprietà non riconosciuta in 'SerramentoTelaio.applicaMC':" & mc.getComandoCompleto())
        End Select
    End Sub
    Friend Sub setTipoApertura(valoreMC As String)
        ' modoApertura is overwritten before the check, so an invalid code leaves it Nothing and
        ' the parent's mode applies afterwards.
        modoApertura = SerramentoTYPE.TipoApertura.getTipoApertura_by_Codice(valoreMC)
        If Utility.IsNothing(modoApertura) Then
            Throw New Exception("Errore durante l'impostazione del TipoDiApertura: codice '" & valoreMC & "' non valido!")
        End If
    End Sub

    ''' <summary>
    ''' Parses with a comma decimal separator, so "800,5" gives 800.5. A failure is rethrown as a
    ''' new Exception carrying only the input text.
    ''' </summary>
    Private Sub setL(pL_As_String As String)
        Try
            Dim nhi As New System.Globalization.NumberFormatInfo
            nhi.NumberGroupSeparator = ""
            nhi.NumberDecimalSeparator = ","
            L = Decimal.Parse(pL_As_String, nhi)

        Catch ex As Exception
            Throw New Exception("Errore durnate la lettura de lvalroe decimale dalla stringa: " & pL_As_String)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same format as setL so that written values read back unchanged, for example 800.5
    ''' gives "800,5".
    ''' </summary>
    Friend Function getL_as_String() As String
        Dim nhi As New System.Globalization.NumberFormatInfo
        nhi.NumberGroupSeparator = ""
        nhi.NumberDecimalSeparator = ","
        Return Me.L.ToString(nhi)
    End Function

    Public Sub setLarghezza(Larghezza As Decimal)
        Me.L = Larghezza
    End Sub

    ''' <summary>
    ''' Width lives in the data manager under getDMPropertyName("L"); a missing value reads as 0.
    ''' </summary>
    Public Property L() As Decimal
        Get
            Dim n As Decimal?
            n = Me.getDataManager.getSerValoreNullableOfDEC(Me.getDMPropertyName("L"))
            If n.HasValue Then
                Return n.Value
            Else
                Return Nothing
            End If

        End Get
        Set(value As Decimal)
            Me.getDataManager().setSerValoreDEC(Me.getDMPropertyName("L"), value, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' 0 when there is no hardware-channel border.
    ''' </summary>
    Public Function LBB() As Decimal
        LBB = Nothing
        If Not Utility.IsNothing(bordoCanalinaFerramenta) Then
            LBB = bordoCanalinaFerramenta.getLarghezza()
        End If
    End Function
    ''' <summary>
    ''' Left-side height is YMax_a_SX minus YMin of the border vertices, ignoring the arched edge;
    ''' YMax 1500 and YMin 100 give 1400. It is 0 when there is no border or no left maximum.
    ''' </summary>
    Public Function HBB_SX() As Decimal
        HBB_SX = Nothing
        If Not Utility.IsNothing(bordoCanalinaFerramenta) AndAlso bordoCanalinaFerramenta.getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_SX.HasValue Then
            HBB_SX = bordoCanalinaFerramenta.getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_SX.Value - bordoCanalinaFerramenta.getEstremiDeiVertici_IgnoraBordoArcuato().YMin.Value
        End If
    End Function
    ''' <summary>
    ''' Same as HBB_SX, using the right-side maximum.
    ''' </summary>
    Public Function HBB_DX() As Decimal
        HBB_DX = Nothing
        If Not Utility.IsNothing(bordoCanalinaFerramenta) AndAlso bordoCanalinaFerramenta.getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_DX.HasValue Then
            HBB_DX = bordoCanalinaFerramenta.getEstremiDeiVertici_IgnoraBordoArcuato().YMax_a_DX.Value - bordoCanalinaFerramenta.getEstremiDeiVertici_IgnoraBordoArcuato().YMin.Value
        End If
    End Function


    ''' <summary>
    ''' Creates the frame lazily, so applicaMC can always forward to it.
    ''' </summary>
    Public Function getTelaio() As Telaio
        If Utility.IsNothing(telaio) Then
            telaio = New Telaio(Me)
        End If

        Return telaio
    End Function

    ''' <summary>
    ''' The sash light is the frame's first light; without a frame, Nothing is returned.
    ''' </summary>
    Public Function getLuceAnta() As Luce
        If Utility.IsNothing(telaio) Then
            developer.CodiceDaCompletare()
            Return Nothing
        End If
        Return telaio.getLuce1()


    End Function

    ''' <summary>
    ''' Writes only non-default state: width when nonzero, the local mode only and not the inherited
    ''' one, and colour when set. The frame's add command is emitted before its own commands, so
    ''' reloading creates the frame before configuring it.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String
        Dim mcList As New MacroComandi
        Dim MC As String
        If Me.L <> 0 Then
            MC = Me.getID & ".L=" & getL_as_String()
            mcList.addMC(MC)
        End If

        If Not Utility.IsNothing(modoApertura) Then
            MC = Me.getID & ".MODO_APERTURA=" & modoApertura.codice
            mcList.addMC(MC)
        End If


        If Not Utility.IsNothing(colore) Then
            MC = Me.getID & ".COLORE=" & colore
            mcList.addMC(MC)
        End If


        If Not Utility.IsNothing(telaio) Then
            If (telaio.tipoTelaio = TipoTelaio.Telaio_No_Telaio) Then
                MC = Me.getID & ".addTelaioFittizio(" & telaio.getID() & ")"
                mcList.addMC(MC)
                mcList.addMC(telaio.getMacroComandi)
            Else
                MC = Me.getID & ".addTelaio(" & telaio.getID() & ")"
                mcList.addMC(MC)
                mcList.addMC(telaio.getMacroComandi)
            End If
        End If


        Return mcList.getMacroComandi
    End Function

    ''' <summary>
    ''' Each key gets the prefix "_ANT" plus the DDX index, so prefix "X" and index 2 give
    ''' "X_ANT2_WIDTH=800,5". Unlike getMacroComandi, this writes the resolved, possibly inherited,
    ''' mode and handle side.
    ''' </summary>
    Public Function getComandiDDX(comandoParziale As String, DDX_AntaIndex As Integer) As String
        Dim cList As New ComandiDDX
        Dim MC As String

        comandoParziale &= "_ANT" & DDX_AntaIndex.ToString

        If Me.L <> 0 Then
            MC = comandoParziale & "_WIDTH=" & getL_as_String()
            cList.addCDDX(MC)
        End If

        If Not Utility.IsNothing(Me.getModoApertura) Then
            MC = comandoParziale & "_TYPE=" & Me.getModoApertura().DDX_aperturaType
            cList.addCDDX(MC)
        End If
        If Not Utility.IsNothing(Me.getLatoManiglia) Then
            MC = comandoParziale & "_SIDE=" & Me.getLatoManiglia().DDX_LatoManiglia
            cList.addCDDX(MC)
        End If

        GruppoAnte.NOTE_HManiglia()
        ' The handle height comes from a data-manager expression evaluated for the parent group,
        ' and is skipped when the result is empty.
        Dim hManiglia As String = Me.getSerramento().getGestore().getDataManager().evaluateExpression("DDX_GetHManiglia_x_GruppoAnte(""" & Me.getParentGruppoAnte.getID() & """)")
        If Not String.IsNullOrEmpty(hManiglia) Then
            MC = comandoParziale & "_HHA=" & hManiglia
            cList.addCDDX(MC)
        End If

        If Not Utility.IsNothing(telaio) Then
            cList.addCDDX(Me.telaio.getComandiDDX)
        End If

        Return cList.getComandiDDX

    End Function
#End Region


    ''' <summary>
    ''' Restituisce l'indice dell'anta secondo la mia numerazione interna/FIRMWARE (Dalla sx verso DX)
    ''' </summary>
    Public Overrides Function getNomeIndice() As String
        Return Me.antaIndex.ToString
    End Function
    Public Function getAntaIndex() As Integer
        Return antaIndex
    End Function
    ''' <summary>
    ''' Uses the sash's own colour if set, otherwise the group's colour.
    ''' </summary>
    Public Overrides Function getColore() As String
        If Me.colore IsNot Nothing Then Return colore
        Return getParentGruppoAnte().getColore()
    End Function
    ''' <summary>
    ''' Takes the text after the first "(", trims ")" and splits on commas; the first part is the
    ''' frame ID, so "addTelaio(T1)" gives "T1". A new frame replaces the old one only when the ID
    ''' differs, so repeating the same add keeps the existing frame's settings.
    ''' </summary>
    Private Sub applicaMC_addTelaio(comando As String)

        Dim indice As Integer = comando.IndexOf("(")
        Dim ris As String() = comando.Substring(indice + 1).Trim(")"c).Split(",")

        If Utility.IsNothing(Me.telaio) OrElse Me.telaio.ID <> ris(0) Then
            Me.telaio = New Telaio(Me)
            Me.telaio.ID = ris(0)
        End If

    End Sub
    Public Overrides Function getParentTelaio() As Telaio
        Return Me.getParentGruppoAnte.getParentTelaio
    End Function
    ''' <summary>
    ''' A header line with the index, followed by the frame's info.
    ''' </summary>
    Public Overrides Function getInfo() As String
        getInfo = "--- Anta " & Me.antaIndex.ToString & "---" & vbCrLf
        getInfo &= Me.telaio.getInfo
        Return getInfo
    End Function
End Class
