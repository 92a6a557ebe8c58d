''' <summary>
''' Models a whole window or door as the root of a tree of SerItem nodes: it owns one Telaio and
''' keeps its own dimensions, shape and type in the gestore's data manager rather than in fields.
''' Macro-command text is parsed here first. Serramento-level assignments are applied directly, and
''' the rest is forwarded to the frame, a leaf or a sub-item found by ID. getMacroComandi writes the
''' same text back so the structure can be rebuilt. A lazily created bridge supplies the values for
''' a sectioned export text, while hardware and manual machining requests are resolved to a target
''' element, rotated onto the side the piece rests on and turned into face, X, Y, Z and depth
''' values. A transmittance figure is also computed from panels, free frame area and node areas,
''' returning -999 when an input check fails.
''' </summary>
Public Class StrutturaSerramento
    Inherits SerItem

#Region "DataManager PROPERTY's mapping"
    ''' <summary>
    ''' Keys of the serramento values in the data manager. Every property below passes its key
    ''' through getDMPropertyName before each read or write, instead of using the literal directly.
    ''' </summary>
    Const SER_ID = "PR_ID"
    Const SER_COMPOSIZIONE_SN = "PR_COMPOSIZIONE_SN"
    Const SER_POSIZIONE_X = "PR_POSIZIONE_X"
    Const SER_POSIZIONE_Y = "PR_POSIZIONE_Y"
    Const SER_TIPO = "PR_TIPO"
    Const SER_FORMA = "PR_FORMA"
    Const SER_TIPO_MISURA = "PR_TIPO_MISURA"
    Const SER_L = "PR_L"
    Const SER_H_SX = "PR_H_SX"
    Const SER_H_DX = "PR_H_DX"
    Const SER_RAGGIO = "PR_RAGGIO"
    Const SER_FRECCIA = "PR_FRECCIA"
    Const SER_COLORE = "PR_COLORE"

    Const SER_MODELLO_TELAIO = "PR_MODELLO_TELAIO"

    ''' <summary>
    ''' Transmittance inputs read by getUw. Uf must be positive for a result. The two node values
    ''' are nullable and drop out of the formula when missing.
    ''' </summary>
    Const SER_UF = "PR_UF"
    Const SER_UF_NODO_INF = "PR_UF_NODO_INF"
    Const SER_UF_NODO_CENT = "PR_UF_NODO_CENT"

    Const SER_CLASSE_PERM_ARIA = "PR_CLASSE_PERM_ARIA"

    Const SER_NUMERO_GUARNIZIONI = "PR_NUMERO_GUARNIZIONI"
    Const SER_MANTOVANA = "PR_MANTOVANA"
    Const SER_MANTOVANA_SEZ = "PR_MANTOVANA_SEZ"

    ''' <summary>
    ''' Read by isRichiestaOttimizzazione, which only compares the stored text with "S".
    ''' </summary>
    Const SER_OTTIMIZZA = "PR_OTTIMIZZA"

#End Region


    ''' <summary>
    ''' Supplies the data manager that the properties read and write, so the serramento's values
    ''' live there and not in this object.
    ''' </summary>
    Private _gestore As GestoreStrutturaSerramento
    ''' <summary>
    ''' The single first-level child of the root. It is replaced by the constructor, ResetAll and
    ''' applicaMC_addTelaio, and none of the shown code sets it to Nothing.
    ''' </summary>
    Private _telaio As Telaio
    ''' <summary>
    ''' Starts in nominal mode. setMetodoDiElaborazione switches it and clears the post-optimization
    ''' flag when going back to nominal.
    ''' </summary>
    Private _metodoDiElaborazione As MetodoDiElaborazioneENUM = MetodoDiElaborazioneENUM.ElaboraConMisureNominali
    ''' <summary>
    ''' Created on first use by istanziaBridgeDDX_SeNecessario and discarded by ResetAll, so a reset
    ''' structure gets a fresh bridge.
    ''' </summary>
    Private _bridgeDDX As BridgeDDX

    ''' <summary>
    ''' Raised by segnalaNecessitaDiPostOttimizzazione and cleared only when the nominal method is
    ''' selected again.
    ''' </summary>
    Private _isNecessariaPostOttimizzazione As Boolean
    Public MessaggioDaVisualizzareSullImmagine As String
    Public bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean = False

    ''' <summary>
    ''' The order of steps matters. The base class needs the data manager before anything can be
    ''' stored, and the frame is created before clean() so the structure always has a Telaio.
    ''' clean() then writes the default values into the data manager.
    ''' </summary>
    Public Sub New(ByVal gestore As GestoreStrutturaSerramento)
        MyBase.New(gestore.getDataManager)
        Me._gestore = gestore
        Me._telaio = New Telaio(Me)
        Me.clean()
    End Sub

#Region "Gestione dell'ottimizzazione"
    Friend Enum MetodoDiElaborazioneENUM
        ElaboraConMisureNominali
        ElaboraConMisureOttimizzate
    End Enum

    ''' <summary>
    ''' Rebuilds the frame, returns to nominal mode and drops the bridge, then clean() rewrites the
    ''' defaults. The mode is assigned directly, so a pending post-optimization flag is not cleared
    ''' here.
    ''' </summary>
    Public Sub ResetAll()
        _telaio = New Telaio(Me)
        _metodoDiElaborazione = MetodoDiElaborazioneENUM.ElaboraConMisureNominali
        _bridgeDDX = Nothing
        Me.clean()
    End Sub

    ''' <summary>
    ''' The two queries are mutually exclusive, because the enum has only these two members.
    ''' </summary>
    Friend Function isInCorsoElaborazioneConMisureNominali() As Boolean

        If _metodoDiElaborazione = MetodoDiElaborazioneENUM.ElaboraConMisureNominali Then
            Return True
        Else
            Return False
        End If
    End Function
    Friend Function isInCorsoElaborazioneConMisureOttimizzate() As Boolean

        If _metodoDiElaborazione = MetodoDiElaborazioneENUM.ElaboraConMisureOttimizzate Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Switching to optimized measurements keeps any pending post-optimization request; only the
    ''' nominal value resets it.
    ''' </summary>
    Friend Sub setMetodoDiElaborazione(ByVal value As MetodoDiElaborazioneENUM)
        _metodoDiElaborazione = value
        If value = MetodoDiElaborazioneENUM.ElaboraConMisureNominali Then
            _isNecessariaPostOttimizzazione = False
        End If
    End Sub
    ''' <summary>
    ''' Signals that a later optimization pass is needed. The flag persists until
    ''' setMetodoDiElaborazione receives the nominal value.
    ''' </summary>
    Friend Sub segnalaNecessitaDiPostOttimizzazione()
        _isNecessariaPostOttimizzazione = True
    End Sub
    Friend Function isNecessariaPostOttimizzazione() As Boolean
        Return _isNecessariaPostOttimizzazione
    End Function

#End Region

    Public Overrides Function getItemTypeCode() As String
        Return "#SER"
    End Function

    ''' <summary>
    ''' The root has no linked object, so this always returns Nothing.
    ''' </summary>
    Public Overrides Function getLinkedObject() As SerItem
        Return Nothing
    End Function
    ''' <summary>
    ''' The root's only first-level child is the frame. A missing frame yields an empty list, never
    ''' Nothing.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(ByVal opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Dim list As List(Of SerItem) = New List(Of SerItem)

        If Not utility.IsNothing(_telaio) Then
            list.Add(_telaio)
        End If

        Return list
    End Function

    ''' <summary>
    ''' Delegates the recursive light search to the frame. Without a frame it returns an empty list,
    ''' so callers can iterate without a null check.
    ''' </summary>
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(ByVal TipoEsplorazioneRicorsiva As SerItem.TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Dim list As List(Of Luce)
        If Not utility.IsNothing(_telaio) Then
            list = _telaio.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva)
        Else
            list = New List(Of Luce)
        End If

        Return list
    End Function
    ''' <summary>
    ''' The root itself has no profile section or thickness, so both this and getSpessore return
    ''' zero.
    ''' </summary>
    Public Overrides Function getSezione() As Decimal
        Return 0
    End Function

    Public Overrides Function getSpessore() As Decimal
        Return 0
    End Function

#Region "Proprietà del serramento"


    ''' <summary>
    ''' Composition value kept as text. getMacroComandi writes it only when it is neither Nothing
    ''' nor empty.
    ''' </summary>
    Friend Property COMPOSIZIONE_SN As String
        Get
            Return Me.getDataManager().getSerValoreSTR(Me.getDMPropertyName(SER_COMPOSIZIONE_SN))
        End Get
        Set(ByVal value As String)
            _gestore.getDataManager().setSerValoreSTR(getDMPropertyName(SER_COMPOSIZIONE_SN), value)
        End Set
    End Property
    ''' <summary>
    ''' Origin of the structure. getMacroComandi always writes both coordinates, using 0 when they
    ''' are zero.
    ''' </summary>
    Friend Property POSIZIONE_X As Integer
        Get
            Return Me.getDataManager().getSerValoreINT(Me.getDMPropertyName(SER_POSIZIONE_X))
        End Get
        Set(ByVal value As Integer)
            _gestore.getDataManager().setSerValoreINT(getDMPropertyName(SER_POSIZIONE_X), value)
        End Set
    End Property
    Friend Property POSIZIONE_Y As Integer
        Get
            Return Me.getDataManager().getSerValoreINT(Me.getDMPropertyName(SER_POSIZIONE_Y))
        End Get
        Set(ByVal value As Integer)
            _gestore.getDataManager().setSerValoreINT(getDMPropertyName(SER_POSIZIONE_Y), value)
        End Set
    End Property

    Public Function getPosizioneX() As Integer
        Return Me.POSIZIONE_X
    End Function
    Public Function getPosizioneY() As Integer
        Return Me.POSIZIONE_Y
    End Function

    ''' <summary>
    ''' Stored as the type's code string and rebuilt through getTipo_by_Codice on every read.
    ''' Assigning Nothing stores Nothing as the code.
    ''' </summary>
    Friend Property tipo As SerramentoTYPE.TipoSerramento
        Get
            Return SerramentoTYPE.TipoSerramento.getTipo_by_Codice(Me.getDataManager.getSerValore(getDMPropertyName(SER_TIPO)).codice)
        End Get
        Set(ByVal value As SerramentoTYPE.TipoSerramento)
            If utility.IsNothing(value) Then
                Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_TIPO), Nothing)
            Else
                Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_TIPO), value.getCodice())
            End If
        End Set
    End Property
    Public Function getTipo() As SerramentoTYPE.TipoSerramento
        Return Me.tipo
    End Function
    ''' <summary>
    ''' Stored the same way as tipo. The export requires a shape, and the arched shapes also need
    ''' FRECCIA.
    ''' </summary>
    Friend Property forma As SerramentoTYPE.FormaSerramento
        Get
            Return SerramentoTYPE.FormaSerramento.getForma_by_Codice(Me._gestore.getDataManager.getSerValore(getDMPropertyName(SER_FORMA)).codice)
        End Get
        Set(ByVal value As SerramentoTYPE.FormaSerramento)
            If utility.IsNothing(value) Then
                Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_FORMA), Nothing)
            Else
                Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_FORMA), value.getCodice())
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as the code of the measurement type. clean() resets it to EsternoTelaio rather than
    ''' to Nothing.
    ''' </summary>
    Friend Property tipoMisura As SerramentoTYPE.TipoMisuraSerramento
        Get
            Return SerramentoTYPE.TipoMisuraSerramento.getTipoMisura_by_codice(Me._gestore.getDataManager.getSerValore(getDMPropertyName(SER_TIPO_MISURA)).codice)
        End Get
        Set(ByVal value As SerramentoTYPE.TipoMisuraSerramento)
            If utility.IsNothing(value) Then
                Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_TIPO_MISURA), Nothing)
            Else
                Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_TIPO_MISURA), value.getCodice())
            End If
        End Set
    End Property
    ''' <summary>
    ''' Width as a nullable Decimal. The getL wrapper converts it through
    ''' utility.getDecimalFromNullable for arithmetic, and the export builder requires getL to be
    ''' positive.
    ''' </summary>
    Friend Property L As Decimal?
        Get
            Return Me.getDataManager().getSerValoreNullableOfDEC(getDMPropertyName(SER_L))
        End Get
        Set(ByVal value As Decimal?)
            Me.getDataManager().setSerValoreDEC(getDMPropertyName(SER_L), value)
        End Set
    End Property
    Friend ReadOnly Property getL As Decimal
        Get
            Return utility.getDecimalFromNullable(Me.L)
        End Get
    End Property
    ''' <summary>
    ''' Reads the literal key "FM_L" directly, without going through getDMPropertyName.
    ''' </summary>
    Friend ReadOnly Property getL_STR() As String
        Get
            Return Me.getDataManager.getSerValoreSTR("FM_L")
        End Get
    End Property


    ''' <summary>
    ''' Left height. For the rectangular export it is the only height written, but H_DX must still
    ''' be positive.
    ''' </summary>
    Friend Property H_SX As Decimal?
        Get
            Return Me.getDataManager().getSerValoreNullableOfDEC(getDMPropertyName(SER_H_SX))
        End Get
        Set(ByVal value As Decimal?)
            Me.getDataManager().setSerValoreDEC(getDMPropertyName(SER_H_SX), value)
        End Set
    End Property
    Friend ReadOnly Property getH_SX As Decimal
        Get
            Return utility.getDecimalFromNullable(Me.H_SX)
        End Get
    End Property
    Friend ReadOnly Property getH_SX_STR() As String
        Get
            Return Me.getDataManager.getSerValoreSTR("FM_HSX")
        End Get
    End Property
    ''' <summary>
    ''' Right height. It is compared with H_SX to pick the trapezoid code in the export.
    ''' </summary>
    Friend Property H_DX As Decimal?
        Get
            Return Me._gestore.getDataManager().getSerValoreNullableOfDEC(getDMPropertyName(SER_H_DX))
        End Get
        Set(ByVal value As Decimal?)
            Me.getDataManager().setSerValoreDEC(getDMPropertyName(SER_H_DX), value)
        End Set
    End Property
    Friend ReadOnly Property getH_DX As Decimal
        Get
            Return utility.getDecimalFromNullable(H_DX)
        End Get
    End Property
    ''' <summary>
    ''' RAGGIO and FRECCIA are written by getMacroComandi only when non-zero. FRECCIA also drives
    ''' the arched shapes in the export.
    ''' </summary>
    Friend Property RAGGIO As Decimal?
        Get
            Return Me._gestore.getDataManager().getSerValoreNullableOfDEC(getDMPropertyName(SER_RAGGIO))
        End Get
        Set(ByVal value As Decimal?)
            Me.getDataManager().setSerValoreDEC(getDMPropertyName(SER_RAGGIO), value)
        End Set
    End Property
    Friend ReadOnly Property getRAGGIO As Decimal
        Get
            Return utility.getDecimalFromNullable(Me.RAGGIO)
        End Get
    End Property
    Friend Property FRECCIA As Decimal?
        Get
            Return Me.getDataManager().getSerValoreNullableOfDEC(getDMPropertyName(SER_FRECCIA))
        End Get
        Set(ByVal value As Decimal?)
            Me.getDataManager().setSerValoreDEC(getDMPropertyName(SER_FRECCIA), value)
        End Set
    End Property
    Friend ReadOnly Property getFRECCIA As Decimal
        Get
            Return utility.getDecimalFromNullable(FRECCIA)
        End Get
    End Property
    ''' <summary>
    ''' getColorePerVuoto inspects this as an RGB colour string.
    ''' </summary>
    Friend Property COLORE As String
        Get
            Return Me.getDataManager.getSerValoreSTR(getDMPropertyName(SER_COLORE))
        End Get
        Set(ByVal value As String)
            Me.getDataManager.setSerValoreSTR(getDMPropertyName(SER_COLORE), value)
        End Set
    End Property

    Friend Property MODELLO_TELAIO As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(SER_MODELLO_TELAIO))
        End Get
        Set(ByVal value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(SER_MODELLO_TELAIO), value)
        End Set
    End Property

    ''' <summary>
    ''' Read as a plain Decimal. getUw and GetUwDellaScorrevole treat zero or negative as unusable.
    ''' </summary>
    Friend ReadOnly Property Uf As Decimal
        Get
            Return getDataManager.getSerValoreDEC(getDMPropertyName(SER_UF))
        End Get
    End Property

    Friend ReadOnly Property Uf_NodoInf As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(SER_UF_NODO_INF))
        End Get
    End Property

    Friend ReadOnly Property Uf_NodoCentrale As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(SER_UF_NODO_CENT))
        End Get
    End Property

    ''' <summary>
    ''' Builds a key per vertical node by appending its code to "PAR_UF_NODO_V_", so node code N
    ''' reads key PAR_UF_NODO_V_N.
    ''' </summary>
    Public Function GetUf_NodoVerticale(ByVal CodiceNodoVerticale As String) As Nullable(Of Decimal)
        Dim PropertyName As String = "PAR_UF_NODO_V_" + CodiceNodoVerticale
        Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PropertyName))
    End Function

    Friend ReadOnly Property ClassePermeabilitaAllAria As String
        Get
            Return getDataManager.getSerValoreDEC(getDMPropertyName(SER_CLASSE_PERM_ARIA))
        End Get
    End Property

    Friend ReadOnly Property NumeroGuarnizioni As Integer
        Get
            Return getDataManager.getSerValoreDEC(getDMPropertyName(SER_NUMERO_GUARNIZIONI))
        End Get
    End Property
    Friend ReadOnly Property Mantovana_Tipo As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(SER_MANTOVANA))
        End Get
    End Property
    Friend ReadOnly Property Mantovana_Sezione As Integer
        Get
            Return getDataManager.getSerValoreINT(getDMPropertyName(SER_MANTOVANA_SEZ))
        End Get
    End Property

    ''' <summary>
    ''' True only for the exact text "S"; any other stored value, including lower case, means no
    ''' optimization.
    ''' </summary>
    Friend Function isRichiestaOttimizzazione() As Boolean
        Return getDataManager.getSerValoreSTR(Me.getDMPropertyName(SER_OTTIMIZZA)) = "S"
    End Function

#End Region


    ''' <summary>
    ''' Writes the defaults into the data manager. The ID becomes "SER", type and shape are cleared,
    ''' the measurement type is EsternoTelaio, the origin is 0,0, and dimensions and colour are
    ''' cleared. Values it does not list, such as MODELLO_TELAIO, keep their stored content.
    ''' </summary>
    Public Sub clean()
        Me.ID = "SER"
        Me.tipo = Nothing
        Me.forma = Nothing
        Me.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.EsternoTelaio
        Me.POSIZIONE_X = 0
        Me.POSIZIONE_Y = 0
        Me.L = Nothing
        Me.H_SX = Nothing
        Me.H_DX = Nothing
        Me.RAGGIO = Nothing
        Me.FRECCIA = Nothing
        Me.COLORE = Nothing

    End Sub

    Public Function getGestore() As GestoreStrutturaSerramento
        Return Me._gestore
    End Function

    ''' <summary>
    ''' The next ID is one above the largest in use, so a maximum of 7 gives 8. Gaps left by removed
    ''' items are not reused.
    ''' </summary>
    Public Function getNewUnusedID() As Integer
        Return Me.getMaxUsedID() + 1
    End Function
    Public Function getTelaio() As Telaio
        Return Me._telaio
    End Function
    ''' <summary>
    ''' These delegations dereference _telaio directly and rely on the frame that the constructor
    ''' always creates.
    ''' </summary>
    Public Function getLuceBordoEsterno_x_PerTelaiPersonalizzati() As Luce
        Return _telaio.getLuceBordoEsterno_x_PerTelaiPersonalizzati()
    End Function
    Public Function getLuce1() As Luce
        Return _telaio.getLuce1()
    End Function

    Public Function getListaLuciDelTelaio() As List(Of Luce)

        Return _telaio.getListaSubLuciDelTelaio()
    End Function
    ''' <summary>
    ''' Walks the whole structure without the cover and keeps each GruppoAnte whose isPorta(0) is
    ''' true, in exploration order.
    ''' </summary>
    Public Function getListaPorte() As List(Of GruppoAnte)
        Dim li As New List(Of GruppoAnte)

        For Each elemento As SerItem In Me.getListaSubItemsDelSerramento_SenzaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf elemento Is GruppoAnte Then
                Dim gruppo = DirectCast(elemento, GruppoAnte)
                If gruppo.isPorta(0) Then
                    li.Add(gruppo)
                End If
            End If
        Next
        Return li
    End Function

    ''' <summary>
    ''' Always an empty string.
    ''' </summary>
    Public ReadOnly Property coloreBordi As String
        Get
            Return ""
        End Get
    End Property

#Region "Macro comandi"

    ''' <summary>
    ''' Parses the whole text once and applies each command in order, while a Nothing string does
    ''' nothing. On failure the exception is rethrown with the failing command prepended. If parsing
    ''' failed before any command was taken, a general message is used instead. Commands applied
    ''' before the failure stay applied.
    ''' </summary>
    Public Sub applicaMacroComandi(ByVal macroComandi As String)

        If Not utility.IsNothing(macroComandi) Then
            Dim mcCorrente As MacroComandiConParser.MacroComando = Nothing

            Try
                Dim macroComand = New MacroComandiConParser(macroComandi)
                For Each mc As MacroComandiConParser.MacroComando In macroComand.listaMacroComandi
                    mcCorrente = mc
                    If mcCorrente.getComandoCompleto_toUpper().Contains("setLuce".ToUpper()) Then
                        Dim micro As String = mcCorrente.getComandoCompleto()

                    End If
                    Me.applicaMC(mc)
                Next
            Catch ex As Exception
                If Not utility.IsNothing(mcCorrente) Then
                    Throw New Exception("Errore nel tentativo di applicare il macro-comando:" + vbCrLf + mcCorrente.getComandoCompleto() + vbCrLf + vbCrLf + ex.Message)
                Else
                    Throw New Exception("Errore nel tentativo di applicare i macro comandi:" + vbCrLf + ex.Message)
                End If

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Dispatches in three stages. A leading function call such as getTelaio() or addTelaio(...) is
    ''' handled first and usually ends the call. Otherwise a leading ID is resolved with
    ''' getSubItemByID and the rest is forwarded to that element. Only a bare NAME=value reaches the
    ''' property switch at the end. Names are compared upper-cased, so command names are
    ''' case-insensitive.
    ''' </summary>
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)

        Dim ID As String

        If mc.startWithFunction Then
            ID = mc.getPrimaParte.ToUpper()
            ' mc2 is the command without its first identifier, which is the part the target object
            ' receives.
            Dim mc2 = New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo())

            Select Case ID
                ' getSerramentoPrincipale returns Me, so this re-enters applicaMC with the
                ' remaining text.
                Case "getSerramento()".ToUpper
                    Me.getSerramentoPrincipale.applicaMC(mc2)
                    Exit Sub
                Case "getTelaio()".ToUpper
                    ' Addressing the frame promotes a no-frame structure to a standard frame
                    ' before forwarding the command.
                    If Me._telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                        Me._telaio.setTipoTelaio(SerramentoTYPE.TipoTelaio.TelaioStandard)
                    End If
                    Me._telaio.applicaMC(mc2)
                    Exit Sub

                Case "delTelaio()".ToUpper, "rimuoviTelaio()".ToUpper 'il TelaioFittizio non è proprio un Telaio, per cui lo aggiungo all'elimina telaio
                    ' Removal keeps the Telaio object and only changes its type to no-frame, so
                    ' its ID and children stay in place.
                    Me._telaio.setTipoTelaio(SerramentoTYPE.TipoTelaio.Telaio_No_Telaio)
                    Exit Sub
                Case "getLuce1()".ToUpper()
                    Me.getLuce1.applicaMC(mc2)
                    Exit Sub
                Case "getLuceSerramento()".ToUpper()
                    If Me._telaio.tipoTelaio <> SerramentoTYPE.TipoTelaio.TelaioStandard Then
                        Me.getLuceBordoEsterno_x_PerTelaiPersonalizzati.applicaMC(mc2)
                    Else
                        Me.getLuceBordoEsterno_x_PerTelaiPersonalizzati.applicaMC(mc2)
                    End If
                    Exit Sub

                Case Else
                    ' addTelaio( and addTelaioFittizio( share the same parsing. The dummy variant
                    ' then downgrades the frame type, which matches the pair of lines
                    ' getMacroComandi writes for a no-frame structure.
                    If ID.StartsWith("addTelaio(".ToUpper()) Then
                        Me.applicaMC_addTelaio(mc.getComandoSenzaPrimoIdentificativo())
                        Exit Sub
                    End If
                    If ID.StartsWith("addTelaioFittizio(".ToUpper()) Then
                        Me.applicaMC_addTelaio(mc.getComandoSenzaPrimoIdentificativo())
                        Me._telaio.setTipoTelaio(SerramentoTYPE.TipoTelaio.Telaio_No_Telaio)
                        Exit Sub
                    End If
                    ' Leaf commands and leaf-count commands are accepted at this level only when
                    ' there is no real frame. With a frame they are rejected as unrecognised
                    ' identifiers.
                    If ID.StartsWith("getAnta(".ToUpper()) Then
                        If Me._telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                            Me.applicaMC_getAntaN(mc)
                            Exit Sub
                        Else
                            Throw New Exception("Impossibile interpretare questa parte di comando." + vbCrLf + "Impossibile riconoscere l'identificativo: " + vbCrLf + mc.getComandoCompleto)
                        End If

                    End If
                    If ID.StartsWith("addAnte(".ToUpper()) Then
                        If Me._telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                            Me.applicaMC_addAnte(mc.getComandoCompleto)
                            Exit Sub
                        Else
                            Throw New Exception("Impossibile interpretare questa parte di comando." + vbCrLf + "Impossibile riconoscere l'identificativo: " + vbCrLf + mc.getComandoCompleto)
                        End If

                    End If

            End Select
        End If

        ' Commands prefixed by an element ID are forwarded to that element with the ID stripped.
        ' An ID that matches no element throws rather than being ignored.
        If mc.hasPrimoIdentificativo Then
            Dim IDCorrente As String = mc.getPrimoIdentificativoToUpper()
            Dim mcStripped = New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo())


            Dim subItem As SerItem = getSubItemByID(IDCorrente)
            If utility.IsNothing(subItem) Then
                Throw New Exception("Impossibile interpretare questa parte di comando." + vbCrLf + "Impossibile riconoscere l'identificativo: " + vbCrLf + IDCorrente)

            End If
            subItem.applicaMC(mcStripped)
            Exit Sub

        End If


        ' Plain assignments. Values arrive as strings and are converted by VB when assigned to
        ' typed properties, so a non-numeric L or POSIZIONE_X throws here.
        Select Case mc.getCommandBeforeEquals_ToUpper()

            ' TIPO accepts only "P" and "F"; any other value leaves the stored type unchanged.
            Case "TIPO"
                Me.setTipoSerramento(mc.getValore)
            Case "TIPO_MISURA"
                Me.setTipoMisura(mc.getValore)
            Case "FORMA"
                Me.setFormaSerramento(mc.getValore)
            Case "COMPOSIZIONE_SN"
                Me.COMPOSIZIONE_SN = mc.getValore
            Case "POSIZIONE_X"
                Me.POSIZIONE_X = mc.getValore
            Case "POSIZIONE_Y"
                Me.POSIZIONE_Y = mc.getValore
            Case "L"
                Me.L = mc.getValore
            Case "H_SX"
                Me.H_SX = mc.getValore
            Case "H_DX"
                Me.H_DX = mc.getValore
            Case "RAGGIO"
                Me.RAGGIO = mc.getValore
            Case "FRECCIA"
                Me.FRECCIA = mc.getValore
            Case "COLORE"
                Me.COLORE = mc.getValore
            Case "ID"
                Me.ID = mc.getValore
            Case "MODELLO_TELAIO"
                Me.MODELLO_TELAIO = mc.getValore

            ' Any unrecognised property name throws, and the exception text includes the full
            ' command.
            Case Else
                Throw New Exception("Proprietà non riconosciuta in 'SerramentoTelaio.applicaMC':" + mc.getComandoCompleto())

        End Select

    End Sub

    Private Function getSerramentoPrincipale() As StrutturaSerramento
        Return Me
    End Function

    ''' <summary>
    ''' Produces commands that applicaMC can replay: the ID line first, then each property prefixed
    ''' with the current ID, then the frame creation line and the frame's own commands. POSIZIONE_X
    ''' and POSIZIONE_Y are always written, L only when positive, and RAGGIO and FRECCIA only when
    ''' non-zero. A missing frame throws, because the output could not rebuild one.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String

        Dim mc As MacroComandi = New MacroComandi

        Dim t As String
        ' Falls back to "SER", the same ID that clean() assigns, when no ID is set.
        If Not utility.IsNothing(getID()) Then
            t = "getSerramento().ID=" & getID()
        Else
            t = "getSerramento().ID=SER"
        End If
        mc.addMC(t)

        If Not String.IsNullOrEmpty(Me.COMPOSIZIONE_SN) Then
            t = Me.getID() & ".COMPOSIZIONE_SN=" & Me.COMPOSIZIONE_SN
            mc.addMC(t)
        End If

        If Me.POSIZIONE_X <> 0 Then
            t = Me.getID() & ".POSIZIONE_X=" & Me.POSIZIONE_X.ToString
        Else
            t = Me.getID() & ".POSIZIONE_X=0"
        End If
        mc.addMC(t)
        If Me.POSIZIONE_Y <> 0 Then
            t = Me.getID() & ".POSIZIONE_Y=" & Me.POSIZIONE_Y.ToString
        Else
            t = Me.getID() & ".POSIZIONE_Y=0"
        End If
        mc.addMC(t)
        If Not utility.IsNothing(Me.tipo) Then
            t = Me.getID() & ".TIPO=" & Me.tipo.getCodice()
            mc.addMC(t)
        End If

        If Not utility.IsNothing(Me.tipoMisura) Then
            t = Me.getID() & ".TIPO_MISURA=" & Me.tipoMisura.getCodice()
            mc.addMC(t)
        End If

        If Not utility.IsNothing(Me.forma) Then
            t = Me.getID() & ".FORMA=" & Me.forma.getCodice()
            mc.addMC(t)
        End If

        If Me.getL > 0 Then
            t = Me.getID() & ".L=" & Me.getL.ToString
            mc.addMC(t)
        End If
        If Me.getH_SX >= 0 Then
            t = Me.getID() & ".H_SX=" & Me.getH_SX.ToString
            mc.addMC(t)
        End If
        If Me.getH_DX >= 0 Then
            t = Me.getID() & ".H_DX=" & Me.getH_DX.ToString
            mc.addMC(t)
        End If

        If Me.getRAGGIO <> 0 Then
            t = Me.getID() & ".RAGGIO=" & Me.getRAGGIO.ToString
            mc.addMC(t)
        End If

        If Me.getFRECCIA <> 0 Then
            t = Me.getID() & ".FRECCIA=" & Me.getFRECCIA.ToString
            mc.addMC(t)
        End If

        If Not utility.IsNothing(Me.COLORE) Then
            t = Me.getID() & ".COLORE=" & Me.COLORE
            mc.addMC(t)
        End If

        If utility.IsNothing(Me._telaio) Then
            Throw New Exception("Errore: il sistema non supporta serramenti senza telaio. Eventualmente è possibile impostare un TelaioFittizio.")
        Else
            ' A no-frame structure is written as addTelaioFittizio, so replay recreates the frame
            ' object and then downgrades its type.
            If Me._telaio.tipoTelaio = SerramentoTYPE.TipoTelaio.Telaio_No_Telaio Then
                t = Me.getID() & ".addTelaioFittizio(" & Me._telaio.getID() & ")"
                mc.addMC(t)
                mc.addMC(Me._telaio.getMacroComandi())
            Else
                t = Me.getID() & ".addTelaio(" & Me._telaio.getID() & ")"
                mc.addMC(t)
                mc.addMC(Me._telaio.getMacroComandi())
            End If
        End If
        Return mc.getMacroComandi()

    End Function

#End Region

    ''' <summary>
    ''' The root is drawn at level 0.
    ''' </summary>
    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return 0
    End Function

#Region "BridgeDDX"

    ''' <summary>
    ''' Creates the bridge lazily, so every caller shares one instance until ResetAll drops it.
    ''' </summary>
    Friend Overrides Function getBridgeDDX() As BridgeDDX
        istanziaBridgeDDX_SeNecessario()
        Return _bridgeDDX
    End Function

    Private Sub istanziaBridgeDDX_SeNecessario()
        If utility.IsNothing(Me._bridgeDDX) Then
            Me._bridgeDDX = New BridgeDDX(Me)
        End If
    End Sub
    ''' <summary>
    ''' Builds the section for one product row. Row 1 also gets a [GENERAL] header when the data
    ''' manager expression returns text. Optional values that are empty are skipped through
    ''' addParametroSeNonNullo. L, the shape and both heights are required and throw when missing or
    ''' not positive. The frame's own commands are appended last.
    ''' </summary>
    Public Function getComandiDDX(ByVal fileSection As String, ByVal riga As Integer, ByVal posizioneInCantiere As String, ByVal qta As Integer) As String

        istanziaBridgeDDX_SeNecessario()
        Dim cDDX As ComandiDDX = New ComandiDDX()
        Dim c, finIN, finOut, extMat, prefissoTelaio As String

        If riga = 1 Then
            Dim intestazione As String = _gestore.getDataManager().evaluateExpression("DDX_GetIntestazione(""" + fileSection + """)")
            If Not String.IsNullOrEmpty(intestazione) Then
                c = "[GENERAL]" + vbCrLf + intestazione
                cDDX.addCDDX(c)
            End If

        End If
        ' Sections are numbered from the row, so riga 3 gives [Pr_3].
        c = "[Pr_" & riga.ToString & "]"
        cDDX.addCDDX(c)
        c = "QNT=" & qta
        cDDX.addCDDX(c)
        c = "CUSTOM=2"
        cDDX.addCDDX(c)


        c = "MAT=" & Me.getBridgeDDX().getMateriale
        cDDX.addCDDX(c)
        ' When the outer material expression is not empty, its value is written twice, under two
        ' keys.
        extMat = Me.getGestore.getDataManager.evaluateExpression("DDX_getEssenzaEsterna()")
        If Not String.IsNullOrEmpty(extMat) Then
            c = "MAT_ADV6=" & extMat
            cDDX.addCDDX(c)
            c = "MAT_ADV7=" & extMat
            cDDX.addCDDX(c)
        End If
        c = "ORD=" & Me._gestore.getDataManager().getCommessa
        cDDX.addCDDX(c)
        c = "JOB=" & posizioneInCantiere
        cDDX.addCDDX(c)
        c = "CUST=" & Me._bridgeDDX.getCustomer()
        cDDX.addCDDX(c)

        '----------------------------
        finIN = Me._bridgeDDX.getFinituraInterna()
        addParametroSeNonNullo("FINI", finIN, cDDX)
        '----------------------------
        finOut = Me._bridgeDDX.getFinituraEsterna()
        addParametroSeNonNullo("FINE", finOut, cDDX)
        '----------------------------
        c = "CFG=" & Me._bridgeDDX.getCFG()
        cDDX.addCDDX(c)
        c = "HRD=" & Me._bridgeDDX.getHRD()
        cDDX.addCDDX(c)
        c = "HRDLIB=" & Me._bridgeDDX.getHRDLIB()
        cDDX.addCDDX(c)

        Dim mw = Me._bridgeDDX.getMW()
        addParametroSeNonNullo("MW", mw, cDDX)
        Dim pin As String = Me._bridgeDDX.getCfgPins()
        addParametroSeNonNullo("PIN", pin, cDDX)

        Dim fileLav As String = Me._bridgeDDX.getFileLAV()
        addParametroSeNonNullo("LAV", fileLav, cDDX)

        Dim fileLog As String = Me._bridgeDDX.getFileLOG()
        If Not String.IsNullOrEmpty(fileLog) Then
            addParametroSeNonNullo("LOG", fileLog, cDDX)
        End If
        Dim fileMac As String = Me._bridgeDDX.getFileMAC()
        addParametroSeNonNullo("MAC", fileMac, cDDX)

        developer.DDX_DaSistemareSubito()

        ' L is written as WDT. A zero or missing L throws before any shape line is written.
        If Me.getL > 0 Then
            c = "WDT=" & Me.getL.ToString
            cDDX.addCDDX(c)
        Else
            Throw New Exception("StrutturaSerramento.getComandiDDX:" + vbCrLf + "L deve essere maggiore di zero.")
        End If
        If utility.IsNothing(Me.forma) Then
            Throw New Exception("StrutturaSerramento.getComandiDDX:" + vbCrLf + "è necessario definire la forma del serramento!")
        Else
            ' Both heights must be positive even for a rectangle, where only H_SX is written as
            ' the height.
            If Me.getH_SX > 0 AndAlso Me.getH_DX > 0 Then
                prefissoTelaio = "TEL1_"
                Select Case Me.forma
                    Case SerramentoTYPE.FormaSerramento.Rettangolare
                        c = "HGT=" & Me.getH_SX.ToString
                        cDDX.addCDDX(c)
                        c = prefissoTelaio & "SHP=0"
                        cDDX.addCDDX(c)
                    Case SerramentoTYPE.FormaSerramento.Trapezio
                        c = "HGT_SX=" & Me.getH_SX.ToString
                        cDDX.addCDDX(c)
                        c = "HGT_DX=" & Me.getH_DX.ToString
                        cDDX.addCDDX(c)
                        Dim codiceForma As String
                        ' The shape code depends on which side is taller: a taller right side
                        ' gives 4, a taller left side gives 5, and equal heights write "?".
                        If Me.getH_DX > Me.getH_SX Then
                            codiceForma = "4"
                        ElseIf Me.getH_SX > Me.getH_DX Then
                            codiceForma = "5"
                        Else
                            codiceForma = "?"
                        End If
                        c = prefissoTelaio & "SHP=" & codiceForma
                        cDDX.addCDDX(c)


                    Case SerramentoTYPE.FormaSerramento.ArcoRegolare, SerramentoTYPE.FormaSerramento.ArcoRibassato
                        ' The height below the arc is H_SX minus the rise, so H_SX 2000 and
                        ' FRECCIA 300 give 1700. The rise must be non-zero and below half the
                        ' width, so with L 1000 it must be under 500.
                        Dim hCostante As Integer = Me.getH_SX - Me.getFRECCIA
                        c = "HGT_SHD=" & hCostante.ToString
                        cDDX.addCDDX(c)
                        If Me.getFRECCIA <> 0 Then
                            If Me.getFRECCIA < Me.getL / 2 Then
                                c = "ARR=" & Me.getFRECCIA.ToString
                                cDDX.addCDDX(c)
                            Else
                                Throw New Exception("StrutturaSerramento.getComandiDDX:" + vbCrLf + "è necessario che il valore della frecciao sia minore della metà della larghezza del serramento!")
                            End If
                        Else
                            Throw New Exception("StrutturaSerramento.getComandiDDX:" + vbCrLf + "è necessario il valore della freccia o corda dell'arco!")

                        End If
                        c = prefissoTelaio & "SHP=1"
                        cDDX.addCDDX(c)
                End Select
            Else
                Throw New Exception("StrutturaSerramento.getComandiDDX:" + vbCrLf + "i parametri H_SX e H_DX devono avere valori maggiori di zero!")
            End If

        End If
        ' The frame's section is appended after the structure's own values.
        If Not utility.IsNothing(Me._telaio) Then
            cDDX.addCDDX(Me._telaio.getComandiDDX())
        End If
        Return cDDX.getComandiDDX()
    End Function


    ''' <summary>
    ''' Adds comando=valore only when valore is neither Nothing nor empty.
    ''' </summary>
    Private Sub addParametroSeNonNullo(ByVal comando As String, ByVal valore As String, ByVal comandiDDX As ComandiDDX)
        If String.IsNullOrEmpty(valore) = False Then
            comandiDDX.addCDDX(comando + "=" + valore)
        End If
    End Sub


#End Region


    Public Overrides Function getColore() As String
        Return Me.COLORE
    End Function

    ''' <summary>
    ''' Returns grey when COLORE is an RGB string whose three channels are all above 240, for
    ''' example 250,250,250. Otherwise, including for colour strings that are not RGB, it returns
    ''' white.
    ''' </summary>
    Friend Function getColorePerVuoto() As String

        If utility.isColorStringRGB(Me.COLORE) Then
            Dim c As System.Drawing.Color = utility.getColor_from_ColorStringRGB(Me.COLORE, 255)
            developer.CodiceDaCompletare()
            If c.R > 240 And c.B > 240 And c.G > 240 Then
                Return "RGB: 155, 155, 155"
            End If

        End If
        Return "RGB: 255, 255, 255"
    End Function

#Region "Bordi del SerItem"

    ''' <summary>
    ''' Every sub-item's reference border is the structure's own outer border, whichever item asks.
    ''' </summary>
    Friend Overrides Function getBordoOfSubItem_Rif_EsternoTelaio(ByVal subItem As SerItem) As Bordo
        Return Me.getBordoEsterno()
    End Function


#End Region

    Private Sub setTipoSerramento(ByVal valoreMC As String)
        Select Case valoreMC
            Case "P" 'PORTA
                Me.tipo = SerramentoTYPE.TipoSerramento.Porta
            Case "F" 'FINESTRA
                Me.tipo = SerramentoTYPE.TipoSerramento.Finestra
        End Select
    End Sub
    ''' <summary>
    ''' The code is looked up and then stored through the property setter. If the lookup yields
    ''' Nothing, the stored code is cleared.
    ''' </summary>
    Private Sub setTipoMisura(ByVal valoreMC As String)
        Me.tipoMisura = SerramentoTYPE.TipoMisuraSerramento.getTipoMisura_by_codice(valoreMC)
    End Sub
    Private Sub setFormaSerramento(ByVal valoreMC As String)
        Me.forma = SerramentoTYPE.FormaSerramento.getForma_by_Codice(valoreMC)
    End Sub

    ''' <summary>
    ''' Takes the number between the parentheses of the upper-cased first identifier, so GETANTA(2)
    ''' gives 2. It then fetches that leaf from the first light's leaf group and forwards the rest
    ''' of the command to it.
    ''' </summary>
    Private Sub applicaMC_getAntaN(ByVal mc As MacroComandiConParser.MacroComando)
        Dim sParamStr As String
        Dim antaIndex As Integer
        Dim comando As String = mc.getPrimoIdentificativoToUpper()
        Dim i As Integer = comando.IndexOf("(")
        sParamStr = comando.Substring(i + 1)
        sParamStr = sParamStr.Trim(")"c)
        antaIndex = CInt(sParamStr)
        Dim antaTrovata As Anta = Me.getAnta(antaIndex)
        Dim comando2 As String = mc.getComandoSenzaPrimoIdentificativo()
        Dim mc2 = New MacroComandiConParser.MacroComando(comando2)
        antaTrovata.applicaMC(mc2)

    End Sub


#Region "Gestics per le ante"
    ''' <summary>
    ''' Leaves are looked up in the GruppoAnte of the frame's first light. No return type is
    ''' declared, so the result is typed as Object.
    ''' </summary>
    Public Function getAnta(ByVal numeroAnta As Integer)
        Return Me._telaio.getLuce1.gruppoAnte.getAnta(numeroAnta)
    End Function
    Private Sub setNumeroAnte(ByVal valoreMC As String)
        Dim n As Integer = CInt(valoreMC)
        Me._telaio.getLuce1.gruppoAnte.applicaMC_setNumeroAnte(n)
    End Sub

    ''' <summary>
    ''' Parses the count after "(" and trims the closing parentheses, so addAnte(3) gives 3. It then
    ''' asks the first light's leaf group to set that many leaves.
    ''' </summary>
    Private Sub applicaMC_addAnte(ByVal comando As String)

        Dim sParamStr As String
        Dim nAnte As Integer
        Dim i As Integer = comando.IndexOf("(")
        sParamStr = comando.Substring(i + 1)
        sParamStr = sParamStr.Trim(")"c)
        nAnte = CInt(sParamStr)

        Me.setNumeroAnte(nAnte)


    End Sub

#End Region
    ''' <summary>
    ''' Splits the text after the first "(", with closing parentheses trimmed, on commas; the first
    ''' part is the frame ID. A new standard frame is created only when there is none or the ID
    ''' differs. Replaying the same command therefore keeps the existing frame and its children, and
    ''' further parameters are not used here.
    ''' </summary>
    Private Sub applicaMC_addTelaio(ByVal comando As String)
        Dim sParamStr As String
        Dim i As Integer = comando.IndexOf("(")
        sParamStr = comando.Substring(i + 1)
        sParamStr = sParamStr.Trim(")"c)
        Dim p() As String = sParamStr.Split(",")

        If utility.IsNothing(Me._telaio) OrElse Me._telaio.ID <> p(0) Then

            Me._telaio = New Telaio(Me)
            Me._telaio.ID = p(0)
            Me._telaio.setTipoTelaio(SerramentoTYPE.TipoTelaio.TelaioStandard)
        End If

    End Sub


#Region "Gestione del telaio"

    ''' <summary>
    ''' Returns the frame's final lights, using its optimized exploration.
    ''' </summary>
    Public Function getListaLuciFinaliDelTelaioPrincipale() As List(Of Luce)
        Return Me._telaio.getListaLuciFinaliDelTelaio_ConEsplorazioneOttimizzata()
    End Function

#End Region


    Public Overrides Function getParentTelaio() As Telaio
        Return Nothing
    End Function
    Public Function getNumeroAnte_o_Luci() As Integer
        Return Me._telaio.getNumeroAnte_o_Luci()
    End Function
    Public Function getListaPannelli() As List(Of Pannello)
        Return StrutturaSerramento.getListaPannelli_ConEsplorazioneCompletaDellaStruttura(Me._telaio)
    End Function
    ''' <summary>
    ''' Collects the Pannello of each light at any depth whose fill type is Pannello. Lights with
    ''' other fills are skipped.
    ''' </summary>
    Private Shared Function getListaPannelli_ConEsplorazioneCompletaDellaStruttura(ByVal telaio As Telaio) As List(Of Pannello)
        Dim listaPannelli As New List(Of Pannello)
        For Each luceCorrente As Luce In telaio.getListOfSubItems_LUCE_RIC_Ottimizzata(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If luceCorrente.getTipoRiempimento = Luce.TipoRiempimentoENUM.Pannello Then
                listaPannelli.Add(luceCorrente.getPannello())
            End If
        Next

        Return listaPannelli

    End Function


    ''' <summary>
    ''' Shows the rounded nominal L and heights, followed by the outer light's own info.
    ''' </summary>
    Public Overrides Function getInfo() As String

        Return "Misure nominali: " + vbCrLf +
            "L    = " + utility.getQuotaArrotondataStr(Me.getL) + vbCrLf +
            "H Sx = " + utility.getQuotaArrotondataStr(Me.getH_SX) + vbCrLf +
            "H Dx = " + utility.getQuotaArrotondataStr(Me.getH_DX) + vbCrLf + vbCrLf +
            Me.getLuceBordoEsterno_x_PerTelaiPersonalizzati().getInfo

    End Function

#Region "Elabora dati per sistemi di lavoro esterni"


    ''' <summary>
    ''' Result of one machining computation. It holds the target item, the phase text starting with
    ''' #A or #B, the face number, and X, Y, Z and depth in the rotated coordinates of the piece.
    ''' </summary>
    Public Class datiPerLavorazione
        Public Const POSIZIONATO_CON_BORDO_ESTERNO = "BEST"
        Public Const POSIZIONATO_CON_BORDO_INTERNO = "BINT"

        Public Const FASE_A = "#A"
        Public Const FASE_B = "#B"

        Public serItem As SerItem = Nothing
        ''' <summary>
        ''' Defaults to the machine-edge reference. Both computations overwrite it from the tool
        ''' group.
        ''' </summary>
        Friend CDLSistemaRiferimento_BU_BM As StrutturaSerramento.WINDOR_SistemaCoordinate_BM_BU = StrutturaSerramento.WINDOR_SistemaCoordinate_BM_BU.BORDO_MACCHINA

        Public puntoLavorazione As myPoint
        Public FaseConSubfase As String

        ''' <summary>
        ''' Keeps the centre X of the operation. CDL_X is moved back by half the length for
        ''' operations that have a length.
        ''' </summary>
        Public CDL_QuotaLav_X As Decimal
        Public CDL_X As Decimal
        Public CDL_Y As Decimal
        Public CDL_Z As Decimal
        Public CDL_ProfonditaLav As Decimal
        Public CDL_Faccia As Integer
        Public CDL_AngoloRispettoAllaPerpendicolare As Decimal

        Function getSerItemID() As String
            If utility.IsNothing(Me.serItem) Then
                Return Nothing
            Else
                Return serItem.getID()
            End If
        End Function

        ''' <summary>
        ''' The phase checks are prefix tests, so a subphase text such as #A1 still counts as phase
        ''' A.
        ''' </summary>
        Public Shared Function isLavorazioneInFaseA(ByVal FaseConSubFase As String) As Boolean
            If FaseConSubFase.StartsWith(StrutturaSerramento.datiPerLavorazione.FASE_A) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Function isLavorazioneInFaseB(ByVal FaseConSubFase As String) As Boolean
            If FaseConSubFase.StartsWith(StrutturaSerramento.datiPerLavorazione.FASE_B) Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class


    ''' <summary>
    ''' Intermediate data from parsing a hardware request: work type, side and leaf indices, the
    ''' leaf group and leaf, the side segment of the leaf's hardware channel border, and the
    ''' real-coordinate point on it. serItem is the element finally chosen to receive the work.
    ''' </summary>
    Public Class DatiSerItemDaLavorare
        Friend tipoLavorazione As Lavorazione.tipoLavorazioneENUM
        Friend latoIndex As Integer
        Friend antaIndex As Integer
        Friend gruppoAnte As GruppoAnte
        Friend anta As Anta
        Public serItem As SerItem
        Friend trattoDiBordoCanalinaFerramenta As Bordo.TrattoDiBordo
        Friend puntoLavorazione_CoordinateReali As myPoint

    End Class


    ''' <summary>
    ''' Resolves the target element, computes the machining values and applies the offset. Returns
    ''' Nothing when no element accepts the point. Any exception is replaced by one that carries
    ''' only the reference system name.
    ''' </summary>
    Public Function elaboraDatiLavorazioneDaFonteEsterna_VerificandoSerItem(ByVal lavorazione As Lavorazione) As datiPerLavorazione

        Try
            Dim datiDaLavorare = Me.getDatiSerItemsDaLavorare_VerificandoSerItem(lavorazione)


            If utility.IsNothing(datiDaLavorare.serItem) Then
                Return Nothing
            End If
            Dim elaboraDati = elaboraLavorazione_per_CDL_Windor_(datiDaLavorare, lavorazione)
            ApplicaOffset(elaboraDati, lavorazione)
            Return elaboraDati
        Catch ex As Exception
            Throw New Exception("Errore in 'elaboraLavorazioneDaFonteEsterna':" + vbCrLf + lavorazione.sistemaRif)
        End Try

    End Function

    ''' <summary>
    ''' Holds the phase text, the side the piece rests on in that phase, the border rotated onto
    ''' that side and shifted to start at X 0, and the reference point in the same coordinates.
    ''' </summary>
    Private Class posizioneEFaseDiLavoro
        Friend FaseConSubfase As String
        Friend indiceLatoPosizionamentoPezzo As Integer
        Friend bordoTrasloRotato As Bordo
        Friend puntoDiRiferimento_CoordTrasloRotate As myPoint
    End Class
    ''' <summary>
    ''' Indices of the outer-border sides that rest on the machine in phase A and in phase B.
    ''' </summary>
    Private Class posizionamentoPezzo
        Friend indiceLatoPosizionamentoPezzo_FASE_A As Integer
        Friend indiceLatoPosizionamentoPezzo_FASE_B As Integer
    End Class

    ''' <summary>
    ''' Reference edge for distances measured across the section: the machine edge or the operator
    ''' edge.
    ''' </summary>
    Friend Enum WINDOR_SistemaCoordinate_BM_BU
        BORDO_MACCHINA = 1
        BORDO_UOMO = 2
    End Enum

    ''' <summary>
    ''' Parses the request with the parser for its sistemaRif, then finds the leaf's hardware
    ''' channel side. The real point lies Ferramenta_X along that side, at Ferramenta_Y from the
    ''' edge for inner-face work and on the edge otherwise. The point is stored on the request for
    ''' display. The receiving element is chosen last; when none fits, serItem stays Nothing.
    ''' </summary>
    Public Function getDatiSerItemsDaLavorare_VerificandoSerItem(ByVal lavFER As Lavorazione) As DatiSerItemDaLavorare
        Dim datiDaLavorare As DatiSerItemDaLavorare = Nothing

        If lavFER.sistemaRif = "AGB" Then
            datiDaLavorare = Me.getDatiPrincipali_x_SeritemDaLavorare_AGB(lavFER)
        ElseIf lavFER.sistemaRif = "MAICO" Then
            datiDaLavorare = Me.getDatiPrincipali_x_SeritemDaLavorare_MAICO(lavFER)
        Else
            Throw New Exception("Errore durante l'individuazione dell'oggetto da lavorare. Sistema di Riferimento non supportato: " + lavFER.sistemaRif)
        End If
        ' The side segment is taken from the leaf's hardware channel border at the parsed side
        ' index.
        datiDaLavorare.trattoDiBordoCanalinaFerramenta = datiDaLavorare.anta.bordoCanalinaFerramenta.getVertice(datiDaLavorare.latoIndex).TrattoDiBordo
        Dim xLav, yLav As Decimal

        xLav = lavFER.Ferramenta_X
        If lavFER.isLavorazioneSuFacciaInterna() = True Then
            yLav = lavFER.Ferramenta_Y
        Else
            yLav = 0
        End If

        datiDaLavorare.puntoLavorazione_CoordinateReali = datiDaLavorare.trattoDiBordoCanalinaFerramenta.getPunto_by_DistanzaDaOrigine_e_DistanzaDalBordo(xLav, yLav)

        '------------------------------------------
        lavFER.puntoVisualizzaLavorazione = datiDaLavorare.puntoLavorazione_CoordinateReali
        '------------------------------------------

        If utility.IsNothing(lavFER.serItem) Then
            Me.impostaSerItemNominale(datiDaLavorare)
        Else
            ' An explicit element with no action area is accepted as is. With an area, the element
            ' is accepted only when the point lies inside its border or within that many units of
            ' it, so a point farther away leaves serItem Nothing.
            If String.IsNullOrEmpty(lavFER.areaDiAzione) Then
                NOTE_AreaDiAzione()
                datiDaLavorare.serItem = lavFER.serItem
            Else
                If utility.isPuntoNelBordo(datiDaLavorare.puntoLavorazione_CoordinateReali, lavFER.serItem.getBordo("")) Then
                    datiDaLavorare.serItem = lavFER.serItem
                ElseIf lavFER.serItem.getBordo("").isPuntoEntroDistanzaMaxDalBordo(datiDaLavorare.puntoLavorazione_CoordinateReali, CInt(lavFER.areaDiAzione)) Then
                    datiDaLavorare.serItem = lavFER.serItem
                End If
            End If
        End If
        Return datiDaLavorare

    End Function

    Public Shared Sub NOTE_AreaDiAzione()

    End Sub

    ''' <summary>
    ''' For leaf work, the element is the side member of the leaf's frame on the parsed side, after
    ''' looking the leaf up again when a positive index is given. For frame work, the midpoint of
    ''' that side of the group's outer border is used, so side (0,0)-(1000,0) gives (500,0). The
    ''' first side member or divider of the main frame that contains this point is then chosen.
    ''' </summary>
    Private Sub impostaSerItemNominale(ByVal datiSerItemDaLavorare As DatiSerItemDaLavorare)

        If datiSerItemDaLavorare.tipoLavorazione = Lavorazione.tipoLavorazioneENUM.Anta Then
            If datiSerItemDaLavorare.antaIndex > 0 Then
                datiSerItemDaLavorare.anta = datiSerItemDaLavorare.gruppoAnte.getAnta(datiSerItemDaLavorare.antaIndex)
                If utility.IsNothing(datiSerItemDaLavorare.anta) Then
                    Throw New Exception("Errore durante la gestione della lavorazione per la FERRAMENTA: anta non trovata!")
                End If
            End If
            datiSerItemDaLavorare.serItem = datiSerItemDaLavorare.anta.getTelaio.getAffiancato(datiSerItemDaLavorare.latoIndex)
        Else
            Dim pInizio As myPoint = datiSerItemDaLavorare.gruppoAnte.getBordoEsterno().getVertice(datiSerItemDaLavorare.latoIndex).punto
            Dim pFine As myPoint = datiSerItemDaLavorare.gruppoAnte.getBordoEsterno().getVerticeSuccessivo(datiSerItemDaLavorare.latoIndex).punto
            Dim pMedio As New myPoint : pMedio.X = (pInizio.X + pFine.X) / 2 : pMedio.Y = (pInizio.Y + pFine.Y) / 2
            datiSerItemDaLavorare.serItem = Me.getAffiancato_o_Divisore_by_Point(pMedio, True)
        End If

    End Sub
    ''' <summary>
    ''' Expects a Pezzo of three dot-separated parts: TELAIO (or anything else) for the work type,
    ''' the leaf number, and a side letter A to D mapped to 0 to 3. For example, TELAIO.2.C gives
    ''' frame work on leaf 2, side 2. Other letters give -1, and a non-numeric leaf number throws in
    ''' CInt.
    ''' </summary>
    Private Function getDatiPrincipali_x_SeritemDaLavorare_AGB(ByVal lavFER As Lavorazione) As DatiSerItemDaLavorare

        Dim dati = New DatiSerItemDaLavorare()

        dati.gruppoAnte = Me.getSubItemByID(lavFER.itemParentID)
        If utility.IsNothing(dati.gruppoAnte) Then
            Throw New Exception("Errore durante la gestione della lavorazione AGB. GruppoAnte non trovato: " + lavFER.itemParentID)
        End If

        Dim ss As String() = lavFER.Pezzo.Split(".")
        If ss.Length <> 3 Then
            Throw New Exception("Errore durante la gestione della lavorazione per la FERRAMENTA. Pezzo non identificato: " + lavFER.Pezzo)
        End If
        If ss(0) = "TELAIO" Then
            dati.tipoLavorazione = Lavorazione.tipoLavorazioneENUM.Telaio
        Else
            dati.tipoLavorazione = Lavorazione.tipoLavorazioneENUM.Anta
        End If
        dati.antaIndex = CInt(ss(1))
        dati.anta = dati.gruppoAnte.getAnta(dati.antaIndex)
        Select Case ss(2)

            Case "A"
                dati.latoIndex = 0
            Case "B"
                dati.latoIndex = 1
            Case "C"
                dati.latoIndex = 2
            Case "D"
                dati.latoIndex = 3
            Case Else
                dati.latoIndex = -1
        End Select

        Return dati
    End Function


    Private Function getDatiPrincipali_x_SeritemDaLavorare_MAICO(ByVal lavFER As Lavorazione) As DatiSerItemDaLavorare


        Dim dati = New DatiSerItemDaLavorare()


        dati.gruppoAnte = Me.getSubItemByID(lavFER.itemParentID)
        If utility.IsNothing(dati.gruppoAnte) Then
            Throw New Exception("Errore durante la gestione della lavorazione MAICO. GruppoAnte non trovato: " + lavFER.itemParentID)
        End If
        Dim txtPezzi As String = lavFER.Pezzo
        Dim antaIndex, latoIndex As String
        ' Codes starting with T are frame work. The character at index 2 of the first
        ' dot-separated part is the side, and the second part minus its first six characters (the
        ' length of ".RIF-A") is the leaf number.
        If txtPezzi.StartsWith("T") Then
            dati.tipoLavorazione = Lavorazione.tipoLavorazioneENUM.Telaio
            Dim s() As String = txtPezzi.Split(".")
            latoIndex = s(0)(2)
            antaIndex = s(1).Substring(".RIF-A".Length)

        Else
            '"C12" -> latoIndex="2", antaIndex="1"
            dati.tipoLavorazione = Lavorazione.tipoLavorazioneENUM.Anta
            Dim s = txtPezzi
            If txtPezzi.Length <> 3 Then
                Throw New Exception("Errore durante la gestione della lavorazione per la FERRAMENTA MAICO. Pezzo non identificato: " + lavFER.Pezzo)
            End If
            antaIndex = s(1)
            latoIndex = s(2)
        End If
        dati.antaIndex = CInt(antaIndex)
        dati.anta = dati.gruppoAnte.getAnta(dati.antaIndex)


        ' Side digits 0 to 3 map directly; anything else gives -1.
        Select Case latoIndex

            Case "0"
                dati.latoIndex = 0
            Case "1"
                dati.latoIndex = 1
            Case "2"
                dati.latoIndex = 2
            Case "3"
                dati.latoIndex = 3
            Case Else
                dati.latoIndex = -1
        End Select
        Return dati
    End Function


#Region "Preparazione dei dati per WINDOR"
    ''' <summary>
    ''' Returns a result with no target when the system or work kind is unsupported or no target
    ''' element was found. When the loading position is unknown, the target and phase-independent
    ''' fields are already set but there is no phase or coordinates. Otherwise the face and
    ''' coordinates are chosen by work kind.
    ''' </summary>
    Private Function elaboraLavorazione_per_CDL_Windor_(ByVal datiSerItemDaLavorare As DatiSerItemDaLavorare, ByVal lavFER As Lavorazione) As datiPerLavorazione
        Dim CDL As New datiPerLavorazione
        If Not isLavorazioneSupportata(lavFER) Then
            Return CDL
        End If

        If utility.IsNothing(datiSerItemDaLavorare.serItem) Then
            Return CDL
        End If
        CDL.serItem = datiSerItemDaLavorare.serItem

        CDL.CDLSistemaRiferimento_BU_BM = Me.WINDOR_getSistemaCoordinate_BM_BU(lavFER.gruppoDiLavoro)

        CDL.puntoLavorazione = lavFER.puntoVisualizzaLavorazione

        ' The request is added to the element's own list before the loading check, so it stays
        ' listed there even when the result is returned early below.
        CDL.serItem.listaLavorazioni.Add(lavFER)

        Dim pezzoPosizionamento As New posizionamentoPezzo()

        pezzoPosizionamento = Me.getPosizionamentoPezzo(CDL.serItem, lavFER.posizioneCaricamento)
        If utility.IsNothing(pezzoPosizionamento) Then
            Return CDL
        End If
        Me.appuntiLavorazioni_x_CDL_Windor()

        Dim pLavorazione As New myPoint() With {.X = lavFER.puntoVisualizzaLavorazione.X, .Y = lavFER.puntoVisualizzaLavorazione.Y}


        Dim posizioneELavoro = Me.getPosizioneDiLavoro(pLavorazione, CDL.serItem, pezzoPosizionamento, lavFER)

        CDL.FaseConSubfase = posizioneELavoro.FaseConSubfase


        ' Inner-face work is face 3, with X from the rotated point. Y is the distance across the
        ' section: -Y from the machine edge, or section + Y from the operator edge. With section
        ' 68 and rotated Y -20 this gives 20 and 48 respectively.
        If lavFER.isLavorazioneSuFacciaInterna() = True Then
            CDL.CDL_Faccia = 3
            CDL.CDL_X = posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.X
            If Me.WINDOR_getSistemaCoordinate_BM_BU(lavFER.gruppoDiLavoro) = WINDOR_SistemaCoordinate_BM_BU.BORDO_MACCHINA Then
                CDL.CDL_Y = -posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.Y
            Else
                CDL.CDL_Y = posizioneELavoro.bordoTrasloRotato.getSezione() - (-posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.Y)
            End If
        ElseIf lavFER.isLavorazioneSulBordo() = True Then
            If lavFER.isOpzioneFacciaManuale() Then
                CDL.CDL_Faccia = lavFER.getFacciaManuale_ByFase(CDL.FaseConSubfase)
            Else
                ' Without a manual face, the face depends on whether the point is within half the
                ' section of the reference edge. With section 68, Y -20 gives face 0 and Y -40
                ' gives face 2.
                If Math.Abs(posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.Y) < posizioneELavoro.bordoTrasloRotato.getSezione() / 2 Then
                    CDL.CDL_Faccia = 0
                Else
                    CDL.CDL_Faccia = 2
                End If
            End If
            CDL.CDL_X = posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.X
            ' For edge work, Y is the element's thickness minus Ferramenta_Y.
            CDL.CDL_Y = CDL.serItem.getSpessore() - lavFER.Ferramenta_Y
        Else
            CDL.FaseConSubfase = "??"
            CDL.CDL_Faccia = "99"
        End If

        CDL.CDL_Z = lavFER.Z
        CDL.CDL_ProfonditaLav = lavFER.profonditaLavorazine


        ' For work with a length, CDL_X becomes the start point: centre 500 and length 40 give
        ' 480, while CDL_QuotaLav_X keeps 500. Display start and end points are placed half a
        ' length either side of X along the hardware segment.
        CDL.CDL_QuotaLav_X = CDL.CDL_X
        If lavFER.lunghezzaLavorazione > 0 Then
            CDL.CDL_X = CDL.CDL_X - lavFER.lunghezzaLavorazione / 2
            lavFER.puntoVisualizzaLavorazioneInizio = datiSerItemDaLavorare.trattoDiBordoCanalinaFerramenta.getPunto_by_DistanzaDaOrigine_e_DistanzaDalBordo(lavFER.X - lavFER.lunghezzaLavorazione / 2, lavFER.Y)
            lavFER.puntoVisualizzaLavorazioneFine = datiSerItemDaLavorare.trattoDiBordoCanalinaFerramenta.getPunto_by_DistanzaDaOrigine_e_DistanzaDalBordo(lavFER.X + lavFER.lunghezzaLavorazione / 2, lavFER.Y)
        End If

        Return CDL

    End Function
    ''' <summary>
    ''' Tool groups whose name contains MULT, in any case, use the operator edge. Empty or other
    ''' names use the machine edge.
    ''' </summary>
    Private Function WINDOR_getSistemaCoordinate_BM_BU(ByVal gruppoUtensili As String) As WINDOR_SistemaCoordinate_BM_BU

        If Not String.IsNullOrEmpty(gruppoUtensili) Then
            If gruppoUtensili.ToUpper().Contains("MULT") Then
                Return WINDOR_SistemaCoordinate_BM_BU.BORDO_UOMO
            Else
                Return WINDOR_SistemaCoordinate_BM_BU.BORDO_MACCHINA
            End If
        Else
            Return WINDOR_SistemaCoordinate_BM_BU.BORDO_MACCHINA
        End If

    End Function
    ''' <summary>
    ''' Both supported reference systems accept only inner-face or edge work. Every other system is
    ''' unsupported.
    ''' </summary>
    Private Function isLavorazioneSupportata(ByVal lavFER As Lavorazione) As Boolean
        Dim lavorazioneSupportata As Boolean
        Select Case lavFER.sistemaRif
            Case "AGB"
                If lavFER.isLavorazioneSuFacciaInterna Or lavFER.isLavorazioneSulBordo() Then
                    lavorazioneSupportata = True
                Else
                    lavorazioneSupportata = False
                End If

            Case "MAICO"
                If lavFER.isLavorazioneSuFacciaInterna Or lavFER.isLavorazioneSulBordo() Then
                    lavorazioneSupportata = True
                Else
                    lavorazioneSupportata = False
                End If

            Case Else
                lavorazioneSupportata = False
        End Select
        Return lavorazioneSupportata
    End Function
#End Region

#End Region
#Region "Elabora dati LAVORAZIONE MANUALE's"

    ''' <summary>
    ''' Applies the same offset step as the hardware path, after the manual computation.
    ''' </summary>
    Public Function elaboraLavorazioneManuale(ByVal lavMan As Lavorazione) As datiPerLavorazione
        Dim elaboraLav = elaboraLavorazioneManuale_(lavMan)
        ApplicaOffset(elaboraLav, lavMan)
        Return elaboraLav
    End Function
    ''' <summary>
    ''' Manual work applies only to side members, dividers and strips that have an outer border;
    ''' anything else returns a result with no target. The face code chooses the point. Edge work
    ''' uses the given X,Y. The four head codes use a corner of the border's bounding box, ignoring
    ''' arcs. #FACCIA_TESTA uses X,Y on the head face.
    ''' </summary>
    Private Function elaboraLavorazioneManuale_(ByVal lavMan As Lavorazione) As datiPerLavorazione


        Dim CDL_manuale As New datiPerLavorazione

        If utility.IsNothing(lavMan.serItem) OrElse utility.IsNothing(lavMan.serItem.getBordoEsterno()) Then
            Return CDL_manuale
        End If

        If Not (TypeOf lavMan.serItem Is Affiancato) AndAlso Not (TypeOf lavMan.serItem Is Divisore) AndAlso Not (TypeOf lavMan.serItem Is Listello) Then
            Return CDL_manuale
        End If


        CDL_manuale.serItem = lavMan.serItem

        Dim pLavorazione As New myPoint()
        Dim TagliaTesta, TestaAlta, Bordo As Boolean
        TagliaTesta = False
        TestaAlta = False
        Bordo = False

        If Not String.IsNullOrEmpty(lavMan.Faccia_CodiceAnagLav) Then
            If lavMan.isLavorazioneSulBordo Then
                Bordo = True
                pLavorazione.X = lavMan.X
                pLavorazione.Y = lavMan.Y
            Else


                ' Head cuts take a bounding-box corner: top uses XMax/YMax, right uses XMax/YMin,
                ' and bottom and left both use XMin/YMin.
                If lavMan.Faccia_CodiceAnagLav = "#TESTA_SUP" Then
                    TagliaTesta = True
                    pLavorazione.X = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax
                    pLavorazione.Y = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax
                ElseIf lavMan.Faccia_CodiceAnagLav = "#TESTA_INF" Then
                    TagliaTesta = True
                    pLavorazione.X = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin
                    pLavorazione.Y = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                ElseIf lavMan.Faccia_CodiceAnagLav = "#TESTA_DX" Then
                    TagliaTesta = True
                    pLavorazione.X = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax
                    pLavorazione.Y = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                ElseIf lavMan.Faccia_CodiceAnagLav = "#TESTA_SX" Then
                    TagliaTesta = True
                    pLavorazione.X = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin
                    pLavorazione.Y = lavMan.serItem.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
                ElseIf lavMan.Faccia_CodiceAnagLav = "#FACCIA_TESTA" Then
                    TestaAlta = True
                    pLavorazione.X = lavMan.X
                    pLavorazione.Y = lavMan.Y
                End If

            End If
        End If

        Dim p As posizionamentoPezzo = Me.getPosizionamentoPezzo(CDL_manuale.serItem, lavMan.posizioneCaricamento)
        Dim posizioneELavoro = Me.getPosizioneDiLavoro(pLavorazione, CDL_manuale.serItem, p, lavMan)

        CDL_manuale.FaseConSubfase = posizioneELavoro.FaseConSubfase

        ' The coordinate reference is chosen from the tool group with the same MULT rule as
        ' hardware work.
        CDL_manuale.CDLSistemaRiferimento_BU_BM = Me.WINDOR_getSistemaCoordinate_BM_BU(lavMan.gruppoDiLavoro)


        Me.appuntiLavorazioni_x_CDL_Windor()
        ' The cut angle is measured counterclockwise, from a point straight below the resting
        ' vertex round to the previous vertex. Values above 90 become negative, so 350 becomes
        ' -10. X carries the depth, while Y and Z are zero.
        If TagliaTesta = True Then
            Dim p1 = posizioneELavoro.bordoTrasloRotato.getVertice(posizioneELavoro.indiceLatoPosizionamentoPezzo).punto
            Dim p2 = New myPoint() With {.X = p1.X, .Y = -100}
            Dim p3 = posizioneELavoro.bordoTrasloRotato.getVerticePrecedente(posizioneELavoro.indiceLatoPosizionamentoPezzo).punto
            CDL_manuale.CDL_AngoloRispettoAllaPerpendicolare = utility.getAngoloDaTrePunti_CoordinateReali_GRADI(p2, p1, p3, utility.DirezioneDiPercorrenzaENUM.SensoAntiorario)
            If CDL_manuale.CDL_AngoloRispettoAllaPerpendicolare > 90 Then
                CDL_manuale.CDL_AngoloRispettoAllaPerpendicolare = -(360 - CDL_manuale.CDL_AngoloRispettoAllaPerpendicolare)
            End If
            CDL_manuale.CDL_ProfonditaLav = lavMan.profonditaLavorazine

            CDL_manuale.CDL_X = lavMan.profonditaLavorazine
            CDL_manuale.CDL_Y = 0
            CDL_manuale.CDL_Z = 0
            CDL_manuale.CDL_Faccia = 1


        ElseIf Bordo Then
            CDL_manuale.puntoLavorazione = pLavorazione
            If lavMan.isOpzioneFacciaManuale Then
                CDL_manuale.CDL_Faccia = lavMan.getFacciaManuale_ByFase(CDL_manuale.FaseConSubfase)
            Else
                ' Unless a manual face is set for the phase, the face is 0 when the point lies on
                ' the resting side of the element's border and 2 otherwise.
                If utility.isPuntoSulLatoDelBordo(pLavorazione, CDL_manuale.serItem.getBordo(""), posizioneELavoro.indiceLatoPosizionamentoPezzo) Then
                    CDL_manuale.CDL_Faccia = 0
                Else

                    CDL_manuale.CDL_Faccia = 2
                End If
            End If
            CDL_manuale.CDL_X = posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.X
            ' For manual edge and head-face work, Y is the thickness minus the request's Z, not
            ' its Y.
            CDL_manuale.CDL_Y = CDL_manuale.serItem.getSpessore() - lavMan.Z


            CDL_manuale.CDL_Z = 0

            CDL_manuale.CDL_ProfonditaLav = lavMan.profonditaLavorazine

        ElseIf TestaAlta Then
            CDL_manuale.puntoLavorazione = pLavorazione
            CDL_manuale.CDL_Faccia = 1
            ' Head-face work puts the across-section distance in X, using the same
            ' machine/operator edge rule as inner-face hardware work.
            If CDL_manuale.CDLSistemaRiferimento_BU_BM = WINDOR_SistemaCoordinate_BM_BU.BORDO_MACCHINA Then
                CDL_manuale.CDL_X = -posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.Y
            Else
                CDL_manuale.CDL_X = posizioneELavoro.bordoTrasloRotato.getSezione() - (-posizioneELavoro.puntoDiRiferimento_CoordTrasloRotate.Y)
            End If
            CDL_manuale.CDL_Y = CDL_manuale.serItem.getSpessore() - lavMan.Z
            CDL_manuale.CDL_Z = 0
            CDL_manuale.CDL_ProfonditaLav = lavMan.profonditaLavorazine
        Else
            ' Unrecognised face codes get face 99 and no coordinates.
            CDL_manuale.CDL_Faccia = 99
        End If

        Return CDL_manuale

    End Function

    ''' <summary>
    ''' Shifts the result by offsetCDL_Y. The sign flips once for any phase other than A and once
    ''' more for the operator edge, so an offset of 5 in phase B on the operator edge stays +5. Face
    ''' 0 adds it to Z and depth, face 2 subtracts it from both, face 1 adds it to X, and face 3
    ''' adds it to Y. Other faces are unchanged.
    ''' </summary>
    Private Sub ApplicaOffset(ByVal datiCDL As datiPerLavorazione, ByVal lavorazione As Lavorazione)
        If lavorazione.offsetCDL_Y = 0 Then Exit Sub
        Dim DistanzaZ = lavorazione.offsetCDL_Y

        If datiPerLavorazione.isLavorazioneInFaseA(datiCDL.FaseConSubfase) = False Then
            DistanzaZ = -DistanzaZ
        End If

        If datiCDL.CDLSistemaRiferimento_BU_BM = StrutturaSerramento.WINDOR_SistemaCoordinate_BM_BU.BORDO_UOMO Then
            DistanzaZ = -DistanzaZ
        End If

        Select Case datiCDL.CDL_Faccia

            Case 0 'Orizzontale higher side
                datiCDL.CDL_Z += DistanzaZ
                datiCDL.CDL_ProfonditaLav += DistanzaZ

            Case 1 ' taglio testa
                datiCDL.CDL_X += DistanzaZ

            Case 2 'Orizzontale nether side
                datiCDL.CDL_Z -= DistanzaZ
                datiCDL.CDL_ProfonditaLav -= DistanzaZ


            Case 3 'Verticale sul fianco della sagoma
                datiCDL.CDL_Y += DistanzaZ

        End Select

    End Sub


    ''' <summary>
    ''' Maps the loading position to the sides that rest on the machine in each phase. BEST and
    ''' #BEST use sides 0 then 2, and BINT and #BINT use the reverse. BSX, BDX, BSUP and BINF look
    ''' up the named side and then its opposite. Unknown codes or a missing outer border return
    ''' Nothing.
    ''' </summary>
    Private Function getPosizionamentoPezzo(ByVal item As SerItem, ByVal posizioneCaricamento As String) As posizionamentoPezzo

        Dim p As New posizionamentoPezzo

        If utility.IsNothing(item.getBordoEsterno()) Then
            Return Nothing
        End If

        If posizioneCaricamento = "BEST" OrElse posizioneCaricamento = "#BEST" Then
            p.indiceLatoPosizionamentoPezzo_FASE_A = 0
            p.indiceLatoPosizionamentoPezzo_FASE_B = 2
        ElseIf posizioneCaricamento = "BINT" OrElse posizioneCaricamento = "#BINT" Then
            p.indiceLatoPosizionamentoPezzo_FASE_A = 2
            p.indiceLatoPosizionamentoPezzo_FASE_B = 0
        ElseIf posizioneCaricamento = "BSX" Then
            p.indiceLatoPosizionamentoPezzo_FASE_A = item.getBordoEsterno().getIndiceDelLato_by_Posizione("SX")
            p.indiceLatoPosizionamentoPezzo_FASE_B = item.getBordoEsterno().getIndiceDelLato_by_Posizione("DX")
        ElseIf posizioneCaricamento = "BDX" Then
            p.indiceLatoPosizionamentoPezzo_FASE_A = item.getBordoEsterno().getIndiceDelLato_by_Posizione("DX")
            p.indiceLatoPosizionamentoPezzo_FASE_B = item.getBordoEsterno().getIndiceDelLato_by_Posizione("SX")
        ElseIf posizioneCaricamento = "BSUP" Then
            p.indiceLatoPosizionamentoPezzo_FASE_A = item.getBordoEsterno().getIndiceDelLato_by_Posizione("SUP")
            p.indiceLatoPosizionamentoPezzo_FASE_B = item.getBordoEsterno().getIndiceDelLato_by_Posizione("INF")
        ElseIf posizioneCaricamento = "BINF" Then
            p.indiceLatoPosizionamentoPezzo_FASE_A = item.getBordoEsterno().getIndiceDelLato_by_Posizione("INF")
            p.indiceLatoPosizionamentoPezzo_FASE_B = item.getBordoEsterno().getIndiceDelLato_by_Posizione("SUP")
        Else
            Return Nothing
        End If

        Return p

    End Function
    Private Sub appuntiLavorazioni_x_CDL_Windor()
        'padder, tagliatesta, manuali...
    End Sub

    ''' <summary>
    ''' Uses the item's enlarged outer border, extended on the phase B side by the construction
    ''' parameter read below when it is positive; a failed read counts as zero. The border and the
    ''' point are rotated onto the phase A side and shifted so the border starts at X 0. An explicit
    ''' phase on the request wins. Otherwise a point up to half the rotated width is phase A: width
    ''' 800 with X 300 gives #A, and X 500 gives #B. For phase B the rotation is redone on the phase
    ''' B side.
    ''' </summary>
    Private Function getPosizioneDiLavoro(ByVal pDiRiferimento_CoordReali As myPoint,
                                          ByVal item As SerItem,
                                                ByVal posizionamentoPezzo As posizionamentoPezzo,
                                                ByVal lav As Lavorazione) As posizioneEFaseDiLavoro
        Dim output As New posizioneEFaseDiLavoro
        Dim bordoTraslatoERotato As Bordo
        Dim bordoEstesoDelSerItem = item.getBordoEsterno_x_TelaioMaggiorato("")

        'SE è UN TELAIO O UNA CASSONETTO DEVO TENERE CONTO DEL SOVRALEGNO SCELTO IN FASE DI SOVRALEGNO

        Dim csSOVRALEGNO_F2 As Decimal
        Try
            csSOVRALEGNO_F2 = item.getParametroCostruttivo_DEC("PAR_CDL_WINDOR_SOVRALEGNO_F2")
        Catch ex As Exception
            csSOVRALEGNO_F2 = 0
        End Try

        If csSOVRALEGNO_F2 > 0 Then

            ' A temporary Cornice with only the phase B side section set produces the enlarged
            ' border.
            Dim c = New Cornice(Nothing)
            c.setSezioneDelLato_PerElementoEsterno(posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_B, csSOVRALEGNO_F2)
            bordoEstesoDelSerItem = c.getBordoRidimensionato_By_Sezioni(bordoEstesoDelSerItem)

        End If

        '****************************************************************


        Dim pRiferim_CoordReali_ConTelaioMaggiorato As New myPoint

        If utility.IsNothing(posizionamentoPezzo) Then
            Return Nothing
        End If

        '*******FASE A e B***************************************

        'FASE A
        Dim tPerRotoTras As TrasformazioneCartesiana = bordoEstesoDelSerItem.getTrasformazionePerTraslareERotareSulLato(posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_A)
        bordoTraslatoERotato = bordoEstesoDelSerItem.getBordoTraslatoERotatoSulLato(posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_A)

        Dim tPerLatoDSX = New TrasformazioneCartesiana
        ' Shifts the rotated border so its leftmost extreme is at X 0. The point gets the same
        ' rotation and shift, so both stay in one coordinate frame.
        tPerLatoDSX.traslazioneX = -bordoTraslatoERotato.getEstremiDeiVertici_IgnoraBordoArcuato().XMin
        bordoTraslatoERotato = bordoTraslatoERotato.getBordoTrasloRotato(tPerLatoDSX)
        pRiferim_CoordReali_ConTelaioMaggiorato = tPerRotoTras.getPuntoConNuoveCoordinate(pDiRiferimento_CoordReali)

        pRiferim_CoordReali_ConTelaioMaggiorato = tPerLatoDSX.getPuntoConNuoveCoordinate(pRiferim_CoordReali_ConTelaioMaggiorato)


        Dim largBordoTRA = bordoTraslatoERotato.getLarghezza()
        bordoTraslatoERotato.getSezione()


        If Not String.IsNullOrEmpty(lav.FaseConSubFase) Then
            output.FaseConSubfase = lav.FaseConSubFase
        Else
            If pRiferim_CoordReali_ConTelaioMaggiorato.X <= largBordoTRA / 2 Then
                output.FaseConSubfase = ("#A")
            Else
                output.FaseConSubfase = ("#B")
            End If
        End If


        If datiPerLavorazione.isLavorazioneInFaseA(output.FaseConSubfase) Then
            output.indiceLatoPosizionamentoPezzo = posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_A
        Else
            output.indiceLatoPosizionamentoPezzo = posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_B

            tPerRotoTras = bordoEstesoDelSerItem.getTrasformazionePerTraslareERotareSulLato(posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_B)
            bordoTraslatoERotato = bordoEstesoDelSerItem.getBordoTraslatoERotatoSulLato(posizionamentoPezzo.indiceLatoPosizionamentoPezzo_FASE_B)
            tPerLatoDSX = New TrasformazioneCartesiana
            tPerLatoDSX.traslazioneX = -bordoTraslatoERotato.getEstremiDeiVertici_IgnoraBordoArcuato().XMin
            bordoTraslatoERotato = bordoTraslatoERotato.getBordoTrasloRotato(tPerLatoDSX)
            pRiferim_CoordReali_ConTelaioMaggiorato = tPerRotoTras.getPuntoConNuoveCoordinate(pDiRiferimento_CoordReali)

            pRiferim_CoordReali_ConTelaioMaggiorato = tPerLatoDSX.getPuntoConNuoveCoordinate(pRiferim_CoordReali_ConTelaioMaggiorato)
        End If

        output.bordoTrasloRotato = bordoTraslatoERotato
        output.puntoDiRiferimento_CoordTrasloRotate = pRiferim_CoordReali_ConTelaioMaggiorato


        Return output


    End Function


#End Region
    ''' <summary>
    ''' Returns the first side member or divider, in full exploration order, whose outer border
    ''' contains the point. With the flag set, only elements of the main frame are considered;
    ''' without it, main-frame elements are skipped. Returns Nothing when nothing matches.
    ''' </summary>
    Friend Function getAffiancato_o_Divisore_by_Point(ByVal punto As myPoint, ByVal isElementoDelTelaioPrincipale As Boolean) As SerItem
        For Each se As SerItem In Me.getListaSubItemsDelSerramento_SenzaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)

            If TypeOf se Is Affiancato OrElse TypeOf se Is Divisore Then

                If isElementoDelTelaioPrincipale Then

                    If se.getParentTelaio().isTelaioDelSerramento Then
                        'ok
                    Else
                        'Nella ricerca cerco Divisori o Affiancato solo nel Telaio principale che contiene le ante
                        Continue For
                    End If

                Else
                    'assegno il primo affiancato o divisore corrispondente, anche non appartenente al telaio principale
                    If se.getParentTelaio().isTelaioDelSerramento Then
                        Continue For
                    End If

                End If


                If utility.isPuntoNelBordo(punto, se.getBordoEsterno()) Then
                    Return se
                End If
            End If
        Next

        Return Nothing

    End Function

#Region "Gestione lavorazioni non Seritem based"
    Public Sub associaLavorazioni_AAA_DaCompletare()
    End Sub


    ''' <summary>
    ''' Passes the "*" filter to every element, including the cover.
    ''' </summary>
    Public Sub azzeraListaLavorazioniAssociateAiSerItems()
        azzeraLavorazioni_RIC("*")
    End Sub
    Private Sub azzeraLavorazioni_RIC(ByVal filtroOrigine As String)

        For Each elemento As SerItem In Me.getListaSubItems_IncludendoLaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            elemento.azzeraLavorazioni(filtroOrigine)
        Next

    End Sub
#End Region


#Region "Gestione Trasmittanza Uw"
    ''' <summary>
    ''' Area-weighted transmittance. Panels contribute Ao*Ug + Lg*Psi, the remaining frame area Aa
    ''' uses Uf, and the optional bottom-node and central-node areas use their own values. The sum
    ''' is divided by the whole area Ac in square metres. For example, Ac 1.5 with one 1.0 m² panel
    ''' (Ug 1.1, 4 m perimeter, Psi 0.05), Uf 1.4 and no nodes gives (1.1 + 0.2 + 0.5*1.4) / 1.5 ≈
    ''' 1.33.
    ''' </summary>
    Public Function getUw() As Decimal

        developer.AAA_DaSistemareSubito()

        Dim Uf = Me.Uf
        If Uf <= 0 Then Return -999

        Dim Uf_nodo_centrale = Me.getSerramento.Uf_NodoCentrale
        Dim Ac As Decimal = Me.getSuperficie / 1000000
        ' Returns -999 when the area is not positive. Later checks do the same for panel errors
        ' and for panels larger than the whole area.
        If Ac <= 0 Then Return -999


        Dim ElaboraNodiCentrali As Boolean
        ' Central nodes are collected only when their Uf is set and positive.
        If Uf_nodo_centrale.HasValue AndAlso Uf_nodo_centrale.Value > 0 Then
            ElaboraNodiCentrali = True
        Else
            ElaboraNodiCentrali = False
        End If

        Dim datiInput = Me.getDatiPerCalcoloTrasmittanza(ElaboraNodiCentrali)
        If datiInput.hasError Then

            Return -999
        End If

        Dim Ug As Decimal = datiInput.trasmittanzaDeiPannelli
        Dim Ar As Decimal = datiInput.areaConNodiCentrali_MQ

        Dim Aa As Decimal = Ac - datiInput.areaPannellata_MQ
        If Aa < Decimal.Zero Then
            Return -999
        End If

        Dim Uf_nodo_inf = Me.getSerramento.Uf_NodoInf
        Dim Area_ai_nodi_verticali As Decimal

        ' The bottom-node band is the full maximum width times the highest top among the transoms
        ' returned by getListaTraversiAQuotaINF(10), in this structure and in the leaf groups
        ' above it. Width 1200 and top 100 give 0.12 m², which is removed from Aa. Without such a
        ' transom, the band and its Uf are both zero.
        If Uf_nodo_inf.HasValue Then
            Dim Traversi = Me.getSerramento.getListaTraversiAQuotaINF(10)
            Dim QuotaMax As Decimal = Decimal.Zero
            For Each T In Traversi
                Dim pMinMax = T.getBordo("").getEstremiDeiVertici_IgnoraBordoArcuato()
                If pMinMax.YMax > QuotaMax Then
                    QuotaMax = pMinMax.YMax
                End If

                Dim m = Me.getSerramento.getListaGruppoAnteSovrastanti()
                If Not utility.IsNothing(m) AndAlso m.Count > 0 Then
                    For Each o In m
                        Dim Tr = o.getListaTraversiAQuotaINF(10)
                        For Each T2 In Tr
                            pMinMax = T2.getBordo("").getEstremiDeiVertici_IgnoraBordoArcuato()
                            If pMinMax.YMax > QuotaMax Then
                                QuotaMax = pMinMax.YMax
                            End If

                        Next

                    Next
                End If

            Next

            If QuotaMax > Decimal.Zero Then
                Area_ai_nodi_verticali = (Me.getSerramento.getLMAX() * QuotaMax) / 1000000
                Aa -= Area_ai_nodi_verticali
            Else
                Uf_nodo_inf = 0 : Area_ai_nodi_verticali = 0
            End If


        Else
            Uf_nodo_inf = 0 : Area_ai_nodi_verticali = 0
        End If

        ' The central-node area is subtracted from Aa only when it is positive and its Uf is set
        ' and positive. Otherwise both are zeroed, so their term drops out.
        If (Ar > Decimal.Zero) AndAlso Uf_nodo_centrale.HasValue AndAlso Uf_nodo_centrale.Value > Decimal.Zero Then
            Aa -= Ar
        Else
            Ar = 0 : Uf_nodo_centrale = 0
        End If

        Dim NumeratoreUw As Decimal = Ug + (Aa * Uf _
            + Area_ai_nodi_verticali * Uf_nodo_inf _
            + Ar * Uf_nodo_centrale)

        Return NumeratoreUw / Ac

    End Function
    ''' <summary>
    ''' Checks the same area, Uf and panel conditions, without central nodes. It then needs a leaf
    ''' group with vertical-node handling in the first light. Every node index from 0 to the leaf
    ''' count must have a positive stored Uf; any failed check returns -999.
    ''' </summary>
    Public Function GetUwDellaScorrevole() As Decimal

        NOTE_getUwDellaScorrevole()
        Dim Ac As Decimal = Me.getSuperficie / 1000000
        If Ac <= 0 Then Return -999
        If Me.Uf <= Decimal.Zero Then Return -999

        Dim ElaboraNodiCentrali As Boolean = False
        Dim datiInput = Me.getDatiPerCalcoloTrasmittanza(ElaboraNodiCentrali)
        If datiInput.hasError Then
            Return -999
        End If

        Dim Ug As Decimal = datiInput.trasmittanzaDeiPannelli

        Dim Aa As Decimal = Ac - datiInput.areaPannellata_MQ
        If Aa < Decimal.Zero Then
            Return -999
        End If
        Dim LuceAnta = Me.getLuce1().getGruppoAnte
        If utility.IsNothing(LuceAnta) Then
            Return -999
        ElseIf Not LuceAnta.HasGestioneNodiVerticali Then
            Return -999
        Else
            For k = 0 To LuceAnta.getNumeroAnte
                Dim NodoVerticale = LuceAnta.GetNodoVerticale(k)
                If Me.GetUf_NodoVerticale(NodoVerticale.CodiceNodo).Value <= 0 Then Return -999
            Next

            Return -9999
        End If

    End Function
    Private Shared Sub NOTE_getUwDellaScorrevole()

        '(Uf * Ar+Uf_nodi*Lf + Cbs*Lbs+ Cbn*Lbn + Cw*Lw+ Ug* Ao + Psi*Lg + (Ua * Aa + (Psi * La))/ (Ac + As))
    End Sub


    ''' <summary>
    ''' Totals from one pass over the lights: central-node area, panelled area and the summed panel
    ''' terms. hasError stops the calculation.
    ''' </summary>
    Protected Class DatiPerTrasmittanza
        Friend areaConNodiCentrali_MQ As Decimal = 0
        Friend areaPannellata_MQ As Decimal = 0
        Friend trasmittanzaDeiPannelli As Decimal = 0
        Friend hasError As Boolean = False
    End Class

    ''' <summary>
    ''' Lights split into sub-lights add nothing themselves. Leaf lights add node area only when
    ''' asked to. Every other light, except the frame's outer light, adds its area and Ao*Ug +
    ''' Lg*Psi. A light with no panel or fill uses Ug 99 and Psi 1, and a panel Ug of 0 becomes 99.
    ''' A light without a border sets hasError and returns at once.
    ''' </summary>
    Private Function getDatiPerCalcoloTrasmittanza(ByVal bElaboraNodiCentrali As Boolean) As DatiPerTrasmittanza
        Dim output As New DatiPerTrasmittanza

        For Each item As SerItem In Me.getListaSubItemsDelSerramento_SenzaCover(SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf item Is Luce Then
                Dim luceCorrente As Luce = DirectCast(item, Luce)

                Dim Ug, Psi, Ao, Lg As Decimal
                Select Case luceCorrente.getTipoRiempimento
                    Case Luce.TipoRiempimentoENUM.LuceConSubLuci

                    Case Luce.TipoRiempimentoENUM.Ante
                        If bElaboraNodiCentrali = False Then Continue For
                        Dim gruppo = luceCorrente.getGruppoAnte()
                        output.areaConNodiCentrali_MQ += gruppo.getAreaNodiCentrali_MQ
                    Case Else

                        If Not luceCorrente.isLuceBordoEsternoDelTelaio() Then
                            '-----------------------------------------------------------------------------
                            If utility.IsNothing(luceCorrente.getPannello()) OrElse String.IsNullOrEmpty(luceCorrente.getPannello.riempimento) Then
                                Ug = 99 'Pannello non presente
                                Psi = 1
                            Else
                                Ug = luceCorrente.getPannello.getUg
                                If Ug = 0 Then Ug = 99
                                Psi = luceCorrente.getPannello.getPsi

                            End If

                            If utility.IsNothing(luceCorrente.getBordoEsterno()) Then
                                output.hasError = True
                                Return output
                            End If
                            ' Area and perimeter are divided by 1,000,000 and 1,000, so 2,000,000
                            ' gives 2 for the area and 6000 gives 6 for the length.
                            Ao = luceCorrente.getBordoEsterno.getSuperficie / 1000000
                            Lg = luceCorrente.getBordoEsterno.getPerimetro / 1000

                            output.areaPannellata_MQ += Ao
                            output.trasmittanzaDeiPannelli += +(Ao * Ug + Lg * Psi)
                        End If

                End Select

            End If

        Next

        Return output

    End Function
#End Region

End Class
