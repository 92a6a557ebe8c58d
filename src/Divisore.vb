' Models a divider inside a parent Luce. Most of its values are kept in the data manager under
' names built by getDMPropertyName, and unset values fall back to the parent Telaio or the parent
' item. When _linkedDivisore is set, nearly every getter forwards to that divider, so a clone or
' linked divider reads the source's values while its own writes go only to its own storage. The
' position helpers combine getRiferimento, the stored distance, getTipoQuota and getSezione into
' edge offsets or absolute coordinates on a Telaio inner border. getMacroComandi and getComandiDDX
' turn the state into command strings. applicaMC reads incoming commands back into property
' writes, or forwards them to the Luce objects on either side of the divider.
Imports PelroVan.developer
Imports PelroVan.SerramentoTYPE

Public Class Divisore
    Inherits SerItem


    ''' <summary>
    ''' The getters read the type from this field, or from the linked divider. setTipoDivisore also
    ''' writes a string code under PR_TIPO_DIV, but nothing in this class reads that code back.
    ''' Until it is set, the field holds the enum's first member, Montante.
    ''' </summary>
    Dim pTipoDivisore As tipoDivisoreENUM
    ''' <summary>
    ''' A plain field outside the data manager that is not forwarded through the link. getComandiDDX
    ''' requires it and maps "mm" to ABS=1 and "%" to ABS=0 after trimming and lowercasing, and any
    ''' other value adds no ABS command.
    ''' </summary>
    Public unitaMisura As String

    ''' <summary>
    ''' Read by getColore only when no link is set. Nothing here means the colour comes from the
    ''' parent item.
    ''' </summary>
    Friend colore As String

    ''' <summary>
    ''' When this is not Nothing, the getters for type, riferimento, tipoQuota, distance, section,
    ''' thickness, colour and the optimised lower quota all return this divider's values instead of
    ''' this object's own.
    ''' </summary>
    Private _linkedDivisore As Divisore


#Region "PROPRIETA"
    ''' <summary>
    ''' PR_ keys name this item's own properties through getDMPropertyName. The PAR_ keys further
    ''' down are passed to the construction-parameter readers instead.
    ''' </summary>
    Const PR_TIPO_DIV As String = "PR_TIPO_DIV"
    Const PR_CODICE As String = "PR_CODICE"
    Const PR_RIFERIMENTO As String = "PR_RIFERIMENTO"
    Const PR_TIPO_QUOTA As String = "PR_TIPO_QUOTA"
    Const PR_DISTANZA As String = "PR_DISTANZA"
    Const PR_SEZIONE As String = "PR_SEZIONE"
    Const PR_SPESSORE As String = "PR_SPESSORE"

    ''' <summary>
    ''' These two values are written only through the data manager's optimised/autocalculated
    ''' setter, never through the plain setters used by applicaMC.
    ''' </summary>
    Const PR_QUOTA_INF_OPT As String = "PR_QUOTA_INF_OPT"
    Const PR_QUOTA_SCOST As String = "PR_QUOTA_SCOST"

    ''' <summary>
    ''' getIncastro_by_LatoPos tries PAR_INCASTRO_INF first for the "INF" side and uses PAR_INCASTRO
    ''' for every other side and as the fallback.
    ''' </summary>
    Const PAR_INCASTRO As String = "PAR_INCASTRO"
    Const PAR_INCASTRO_INF As String = "PAR_INCASTRO_INF"

    ''' <summary>
    ''' getSezione reads the nominal value while the Serramento is processed with nominal sizes. The
    ''' max and min values are only exposed through their public getters.
    ''' </summary>
    Const PAR_SEZIONE_NOMINALE As String = "PAR_SEZIONE_NOMINALE"
    Const PAR_SEZIONE_MAX As String = "PAR_SEZIONE_MAX"
    Const PAR_SEZIONE_MIN As String = "PAR_SEZIONE_MIN"

    Const PR_DIV_SPEC As String = "PR_DIV_SPEC"
    Public Const TIPO_DIV_SPEC_MONTANTINO_SCORREVOLI As String = "MSC"
#End Region

#Region "COSTRUTTORI"
    ''' <summary>
    ''' The base is built on the parent's Serramento, and the ID comes from getNewUnusedID before
    ''' setParent runs. Each instance, clones included, therefore gets its own fresh ID and never
    ''' reuses the source's.
    ''' </summary>
    Sub New(ByVal luceParent As Luce)
        MyBase.New(luceParent.getSerramento)
        ID = getSerramento.getNewUnusedID 'NON TOGLIERE!
        setParent(luceParent)
    End Sub
#End Region

#Region "INTERFACCIA"
    Public Overrides Function getItemTypeCode() As String
        Return "#DIV"
    End Function

    ''' <summary>
    ''' Exposes the same reference as getLinkedDivisore through the SerItem base signature.
    ''' </summary>
    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedDivisore
    End Function
    ''' <summary>
    ''' The source's type and riferimento are copied into this divider's own storage so they stay
    ''' editable. While the link is set, getTipoDivisore and the riferimento getter still forward to
    ''' the source, so the copies are seen only once the link is cleared. Passing Nothing clears the
    ''' link and leaves the stored values untouched.
    ''' </summary>
    Friend Sub setAsLinkedTo(ByVal linkedDivisore As Divisore)
        _linkedDivisore = linkedDivisore
        If Not utility.IsNothing(_linkedDivisore) Then
            Me.setTipoDivisore(_linkedDivisore.getTipoDivisore) 'DEVE POTER ESIERE MODIFICABILE QUINDI NON USO _linkedLuce.tipo....
            Me.riferimento = _linkedDivisore.riferimento
        End If
    End Sub

    Public Function getLinkedDivisore() As Divisore
        Return _linkedDivisore
    End Function

    ''' <summary>
    ''' Relies on the parent given to the constructor being a Luce. getParentTelaio and every
    ''' neighbour lookup go through this.
    ''' </summary>
    Public Function getLuceParent() As Luce
        Return getParent()
    End Function

    ''' <summary>
    ''' A new empty list is returned on each call, so a caller that adds to it does not change this
    ''' item.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(ByVal opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Return New List(Of SerItem) 'non prevede livelli inferiori
    End Function

    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(ByVal TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Return New List(Of Luce) 'non prevede livelli inferiori
    End Function
    ''' <summary>
    ''' Nothing means no thickness of its own, and getSpessore then falls back to the Telaio. The
    ''' setter also accepts Nothing to clear the value.
    ''' </summary>
    Private Property spessore As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SPESSORE))
        End Get
        Set(value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_SPESSORE), value)
        End Set
    End Property

    ''' <summary>
    ''' Resolution order: the linked divider first, then this divider's own value, then the parent
    ''' Telaio. For example, with no link and no stored thickness, a Telaio thickness of 68 is
    ''' returned as 68.
    ''' </summary>
    Public Overrides Function getSpessore() As Decimal
        If Not utility.IsNothing(_linkedDivisore) Then
            Return _linkedDivisore.getSpessore
        Else
            If Not Me.spessore Is Nothing Then
                Return spessore
            Else
                Return getParentTelaio.getSpessore
            End If
        End If
    End Function


    ''' <summary>
    ''' Drawn at the same level as its parent Luce.
    ''' </summary>
    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return getParent.getLivelloPerDisegno
    End Function
    ''' <summary>
    ''' Unlike setAsLinkedTo, this sets the link field directly, so nothing is copied into the
    ''' clone's own storage.
    ''' </summary>
    Public Function getClone(ByVal luceParent As Luce) As Divisore
        Dim nuovoDivisore As New Divisore(luceParent)

        ' The clone gets a new ID and parent but reads back the original's values. Every getter
        ' that checks _linkedDivisore (type, reference, quota type, distance, section, thickness,
        ' colour) returns the original's value. Values written on the clone go into its own
        ' storage and are not seen while the link is set. pTipoDivisore is left at its default,
        ' and getComandiDDX reads the type through getTipoDivisore.
        nuovoDivisore._linkedDivisore = Me 'Il clone di un divisore ha come linked Divisore se stesso

        Return nuovoDivisore
    End Function
#End Region

#Region "DISEGNO"

#End Region

#Region "PROPRIETA DELL'OGGETTO"
    ''' <summary>
    ''' Forwarding is recursive, so a chain of linked dividers resolves to the last one in the
    ''' chain.
    ''' </summary>
    Public Function getTipoDivisore() As tipoDivisoreENUM
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getTipoDivisore
        Return pTipoDivisore
    End Function
    ''' <summary>
    ''' Uses the same MONT/TRAV codes as setTipoDivisore, so a change to the codes must be made in
    ''' both places.
    ''' </summary>
    Public Function getTipoDivisoreStr() As String
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getTipoDivisoreStr
        Dim tipoDivSTR As String
        Select Case pTipoDivisore
            Case tipoDivisoreENUM.Montante
                tipoDivSTR = "MONT"
            Case tipoDivisoreENUM.Traverso
                tipoDivSTR = "TRAV"
            Case Else
                Throw New Exception("Tipo divisore non riconosciuto!")
        End Select
        Return tipoDivSTR
    End Function


    ''' <summary>
    ''' The field is assigned before the Select. An unrecognised value stays in pTipoDivisore even
    ''' though the method throws before anything is written to the data manager.
    ''' </summary>
    Public Sub setTipoDivisore(ByVal tipo As tipoDivisoreENUM)
        pTipoDivisore = tipo
        Dim tipoDivSTR As String
        Select Case pTipoDivisore
            Case tipoDivisoreENUM.Montante
                tipoDivSTR = "MONT"
            Case tipoDivisoreENUM.Traverso
                tipoDivSTR = "TRAV"
            Case Else
                Throw New Exception("Tipo divisore non riconosciuto!")
        End Select
        getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_DIV), tipoDivSTR)
    End Sub
    ''' <summary>
    ''' Read-only here. Writes go through setDistanza_Riferimento_Quota, and Nothing means no
    ''' distance is stored.
    ''' </summary>
    Private ReadOnly Property distanza As Decimal?
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_DISTANZA))
        End Get
    End Property

    ''' <summary>
    ''' Nothing clears the stored distance. Both getters then report 0.
    ''' </summary>
    Public Sub setDistanza_Riferimento_Quota(value As Decimal?)
        getDataManager.setSerValoreDEC(getDMPropertyName(PR_DISTANZA), value)
    End Sub
    ''' <summary>
    ''' Returns the raw distance from the reference line, with no adjustment for tipoQuota. An unset
    ''' value reads as 0.
    ''' </summary>
    Public Function getDistanza_Riferimento_Quota() As Decimal
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getDistanza_Riferimento_Quota
        If Not Me.distanza Is Nothing Then
            Return distanza
        Else
            Return 0
        End If
    End Function
    Private Function getDistanza() As Decimal
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getDistanza
        If Not Me.distanza Is Nothing Then
            Return distanza
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Converts the quoted distance into a distance to the divider's matching edge. Only the lower
    ''' references (Inferiore and TelaioBordoINF) add the offset to the lower edge. For example, a
    ''' distance of 500 quoted on the axis with a section of 60 gives 500 - 30 = 470. Every other
    ''' reference returns the raw distance.
    ''' </summary>
    Public Function getDistanza_Riferimento_BordoCorrispondente() As Decimal
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getDistanza_Riferimento_BordoCorrispondente
        Select Case getRiferimento()
            Case TipoRiferimento.AdattaAllaLuce_DEPRECATO
                ' Returning Nothing from a Decimal function yields 0, so these two references
                ' report a distance of 0.
                Return Nothing
            Case TipoRiferimento.RipartizioneDelleLuci
                Return Nothing
            Case TipoRiferimento.Inferiore
                Return getDistanza() + getDelta_DaQuota_ABordoInf()
            Case TipoRiferimento.Superiore
                Return getDistanza()
            Case TipoRiferimento.Destra
                Return getDistanza()
            Case TipoRiferimento.Sinistra
                Return getDistanza()
            Case TipoRiferimento.TelaioBordoINF
                Return getDistanza() + getDelta_DaQuota_ABordoInf()

            Case TipoRiferimento.TelaioBordoSUP
                Return getDistanza()
            Case TipoRiferimento.TelaioBordoSX
                Return getDistanza()
            Case TipoRiferimento.TelaioBordoDX
                Return getDistanza()

            Case TipoRiferimento.EsternoTelaioINF
                Return getDistanza()
            Case TipoRiferimento.EsternoTelaioSUP
                Return getDistanza()
            Case TipoRiferimento.EsternoTelaioSX
                Return getDistanza()
            Case TipoRiferimento.EsternoTelaioDX
                Return getDistanza()

            Case Else
                Throw New Exception("Trovato divisore senza riferimento!")
        End Select
    End Function
    ''' <summary>
    ''' Gives the offset from the quoted line down to the divider's lower edge. With a section of
    ''' 60: Inferiore gives 0, Superiore gives -60 and Asse gives -30. An unrecognised quota type
    ''' acts like Inferiore.
    ''' </summary>
    Private Function getDelta_DaQuota_ABordoInf() As Decimal
        Select Case getTipoQuota()
            Case SerramentoTYPE.TipoQuota.Inferiore
                Return 0
            Case SerramentoTYPE.TipoQuota.Superiore
                Return -1 * Me.getSezione
            Case SerramentoTYPE.TipoQuota.Asse
                Return -1 * Me.getSezione / 2
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Gives the offset from the quoted line up to the upper edge. The fallback returns the full
    ''' section, which matches the Inferiore case and the 0 fallback of getDelta_DaQuota_ABordoInf,
    ''' so the two deltas always differ by exactly one section.
    ''' </summary>
    Friend Function getDelta_DaQuota_ABordoSup() As Decimal
        Select Case getTipoQuota()
            Case SerramentoTYPE.TipoQuota.Inferiore
                Return Me.getSezione
            Case SerramentoTYPE.TipoQuota.Superiore
                Return 0
            Case SerramentoTYPE.TipoQuota.Asse
                Return Me.getSezione / 2
            Case Else
                Return Me.getSezione
        End Select
    End Function
    ''' <summary>
    ''' The horizontal counterpart of the lower-edge offset. With a section of 60: Sinistra gives 0,
    ''' Destra gives -60 and Asse gives -30. Unknown quota types act like Sinistra.
    ''' </summary>
    Friend Function getDelta_DaQuota_ABordoSX() As Decimal
        Select Case getTipoQuota()
            Case SerramentoTYPE.TipoQuota.Asse
                Return -1 * Me.getSezione / 2
            Case SerramentoTYPE.TipoQuota.Sinistra
                Return 0
            Case SerramentoTYPE.TipoQuota.Destra
                Return -1 * Me.getSezione
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Always one section to the right of getDelta_DaQuota_ABordoSX. For example, Asse with a
    ''' section of 60 gives -30 and +30, so the edges span the full 60.
    ''' </summary>
    Friend Function getDelta_DaQuota_ABordoDX() As Decimal
        Select Case getTipoQuota()
            Case SerramentoTYPE.TipoQuota.Asse
                Return Me.getSezione / 2
            Case SerramentoTYPE.TipoQuota.Sinistra
                Return Me.getSezione
            Case SerramentoTYPE.TipoQuota.Destra
                Return 0
            Case Else
                Return Me.getSezione
        End Select
    End Function
    ''' <summary>
    ''' The midpoint of the inner border's vertex extents, ignoring any arched side. A Traverso uses
    ''' Y and a Montante uses X. For example, YMin 0 and YMax 1200 give 600.
    ''' </summary>
    Friend Function getAsseFromBordo() As Decimal
        Dim limite As Decimal?
        If Me.getTipoDivisore = tipoDivisoreENUM.Traverso Then
            limite = (getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax + getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin) / 2
            Return limite
        ElseIf Me.getTipoDivisore = tipoDivisoreENUM.Montante Then
            limite = (getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax + getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin) / 2
            Return limite
        Else
            Throw New Exception("Errore in 'DIV.getAsseFromBordo': verificare i ltipo di divisore!")
        End If
    End Function

    ''' <summary>
    ''' The getter forwards through the link, but the setter always writes this divider's own
    ''' storage. getRiferimento may also overwrite this value when the parent Luce has special
    ''' divider options.
    ''' </summary>
    Public Property riferimento As String
#Disable Warning BC42105 ' Non tutti i percorsi della funzione restituiscono un valore.
        Get
            CodiceDaCompletare()
            If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.riferimento
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_RIFERIMENTO))
        End Get
#Enable Warning BC42105 ' Non tutti i percorsi della funzione restituiscono un valore.
        Set(value As String)
#Disable Warning BC42353 ' La funzione 'riferimento' può generare un'eccezione non restituendo il valore in tutti i percorsi del codice. Prendere in considerazione l'eliminazione della clausola "Set".
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_RIFERIMENTO), value)
#Enable Warning BC42353 ' La funzione 'riferimento' può generare un'eccezione non restituendo il valore in tutti i percorsi del codice. Prendere in considerazione l'eliminazione della clausola "Set".
        End Set
    End Property


    ''' <summary>
    ''' A getter that can write. When the parent Luce reports special divider options, the reference
    ''' is forced to RipartizioneDelleLuci and its code is stored whenever it differs. Linked
    ''' dividers forward before this check, so they follow the source's reference.
    ''' </summary>
    Public Function getRiferimento() As TipoRiferimento
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getRiferimento
        If Me.getLuceParent.hasDivisoreConOpzioniSpeciali Then
            Dim tipo_div As TipoRiferimento = TipoRiferimento.RipartizioneDelleLuci
            If utility.IsNothing(Me.riferimento) OrElse Not Me.riferimento = tipo_div.getCodice Then
                Me.riferimento = tipo_div.getCodice
            End If
            Return tipo_div

        End If

        ' The stored string is compared with each reference's code. Any unmatched value, including
        ' an empty one, drops to the type-based default below.
        Select Case Me.riferimento
            Case TipoRiferimento.AdattaAllaLuce_DEPRECATO.getCodice
                Return TipoRiferimento.AdattaAllaLuce_DEPRECATO

            Case TipoRiferimento.RipartizioneDelleLuci.getCodice
                Return TipoRiferimento.RipartizioneDelleLuci

            Case TipoRiferimento.Inferiore.getCodice
                Return TipoRiferimento.Inferiore
            Case TipoRiferimento.Superiore.getCodice
                Return TipoRiferimento.Superiore
            Case TipoRiferimento.Destra.getCodice
                Return TipoRiferimento.Destra
            Case TipoRiferimento.Sinistra.getCodice
                Return TipoRiferimento.Sinistra

            Case TipoRiferimento.TelaioBordoINF.getCodice
                Return TipoRiferimento.TelaioBordoINF
            Case TipoRiferimento.TelaioBordoSUP.getCodice
                Return TipoRiferimento.TelaioBordoSUP
            Case TipoRiferimento.TelaioBordoSX.getCodice
                Return TipoRiferimento.TelaioBordoSX
            Case TipoRiferimento.TelaioBordoDX.getCodice
                Return TipoRiferimento.TelaioBordoDX

            Case TipoRiferimento.EsternoTelaioSUP.getCodice
                Return TipoRiferimento.EsternoTelaioSUP
            Case TipoRiferimento.EsternoTelaioINF.getCodice
                Return TipoRiferimento.EsternoTelaioINF
            Case TipoRiferimento.EsternoTelaioSX.getCodice
                Return TipoRiferimento.EsternoTelaioSX
            Case TipoRiferimento.EsternoTelaioDX.getCodice
                Return TipoRiferimento.EsternoTelaioDX

            Case Else
                ' The default is not written back. The stored riferimento keeps its value even
                ' though positions use Sinistra for a Montante and Inferiore for a Traverso.
                Select Case Me.getTipoDivisore()
                    Case tipoDivisoreENUM.Montante 'montante
                        Return TipoRiferimento.Sinistra
                    Case tipoDivisoreENUM.Traverso
                        Return TipoRiferimento.Inferiore
                    Case Else
                        Return TipoRiferimento.Sinistra
                End Select
        End Select

    End Function
    ''' <summary>
    ''' Used only by applicaMC for the RIFERIMENTO command.
    ''' </summary>
    Private Sub SetRiferimento(ByVal valoreMC As String)
        riferimento = valoreMC
    End Sub

    ''' <summary>
    ''' Follows the same pattern as riferimento: the getter forwards through the link and the setter
    ''' writes the PR_DIV_SPEC key on this item.
    ''' </summary>
    Public Property TipoDivisoreSpeciale As String
#Disable Warning BC42105 ' Non tutti i percorsi della funzione restituiscono un valore.
        Get
            CodiceDaCompletare()
            If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.TipoDivisoreSpeciale
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_DIV_SPEC))
        End Get
#Enable Warning BC42105 ' Non tutti i percorsi della funzione restituiscono un valore.
        Set(value As String)
#Disable Warning BC42353 ' La funzione 'riferimento' può generare un'eccezione non restituendo il valore in tutti i percorsi del codice. Prendere in considerazione l'eliminazione della clausola "Set".
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_DIV_SPEC), value)
#Enable Warning BC42353 ' La funzione 'riferimento' può generare un'eccezione non restituendo il valore in tutti i percorsi del codice. Prendere in considerazione l'eliminazione della clausola "Set".
        End Set
    End Property


    ''' <summary>
    ''' Stores the raw code. getTipoQuota parses it, and because this getter forwards through the
    ''' link, getTipoQuota and all the edge-offset helpers follow the linked divider too.
    ''' </summary>
    Public Property tipoQuota As String
#Disable Warning BC42105 ' Non tutti i percorsi della funzione restituiscono un valore.
        Get
            CodiceDaCompletare()
            If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.tipoQuota
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_TIPO_QUOTA))
        End Get
#Enable Warning BC42105 ' Non tutti i percorsi della funzione restituiscono un valore.
        Set(value As String)
#Disable Warning BC42353 ' La funzione 'tipoQuota' può generare un'eccezione non restituendo il valore in tutti i percorsi del codice. Prendere in considerazione l'eliminazione della clausola "Set".
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_QUOTA), value)
#Enable Warning BC42353 ' La funzione 'tipoQuota' può generare un'eccezione non restituendo il valore in tutti i percorsi del codice. Prendere in considerazione l'eliminazione della clausola "Set".
        End Set
    End Property
    Public Function getTipoQuota() As TipoQuota
        Return SerramentoTYPE.TipoQuota.getRiferimentoFromMC(tipoQuota)
    End Function

    ''' <summary>
    ''' Checks the expression stored for the section, not its value. Either the shared constant or
    ''' the literal "=#OT" marks the section as one to be optimised.
    ''' </summary>
    Friend Function isRichiestaOttimizzazioneSezione() As Boolean
        Dim expression As String = getDataManager.getSerExpression(getDMPropertyName(PR_SEZIONE))
        Return expression = EXP_VALORE_DA_OTTIMIZZARE Or expression = "=#OT"
    End Function
    ''' <summary>
    ''' Works the same way as the optimisation check, matching either the shared configuration
    ''' constant or the literal "=#CFG".
    ''' </summary>
    Friend Function isSezioneDaConfigurazione() As Boolean
        Dim expression As String = getDataManager.getSerExpression(getDMPropertyName(PR_SEZIONE))
        Return expression = EXP_VALORE_DA_CONFIGURAZIONE Or expression = "=#CFG"
    End Function
    Private Function getProperty_Sezione() As Decimal?
        'Ricava la sezione dalle proprietà del divisore (quindi non ricava sezioni da parametri costruttivi, tipologici o da configurazione
        Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SEZIONE))
    End Function
    ''' <summary>
    ''' The plain section write used by the SEZIONE command. setSezioneOttimizzata writes through
    ''' the data manager's optimised setter instead.
    ''' </summary>
    Private Sub setSezione(sezione As Decimal)
        getDataManager.setSerValoreDEC(getDMPropertyName(PR_SEZIONE), sezione)
    End Sub
    Friend Sub setSezioneOttimizzata(ByVal sezione As Decimal)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_SEZIONE), sezione)
    End Sub
    ''' <summary>
    ''' With optimisation requested during nominal-size processing, this returns the
    ''' PAR_SEZIONE_NOMINALE parameter and flags a post-optimisation pass on every call, including
    ''' calls made through the delta helpers. Otherwise the stored section is used. For example,
    ''' with expression "=#OT" and a nominal parameter of 68, the result is 68 during that phase.
    ''' Afterwards it is the stored section, or the Telaio's section if none is stored.
    ''' </summary>
    Public Overrides Function getSezione() As Decimal
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getSezione
        Dim s As Decimal?
        If isRichiestaOttimizzazioneSezione() Then
            If getSerramento.isInCorsoElaborazioneConMisureNominali Then
                getSerramento.segnalaNecessitaDiPostOttimizzazione()
                s = getParametro_SezioneNominale()
                ' A nominal parameter of 0 counts as missing, so the Telaio's section is used
                ' instead.
                If s = 0 Then s = Nothing
            Else
                s = getProperty_Sezione()
            End If
        Else
            s = getProperty_Sezione()
        End If

        If s IsNot Nothing Then
            Return s
        Else
            If utility.IsNothing(getParentTelaio) Then
                ' Nothing converts to 0 for a Decimal result. Callers such as getMacroComandi and
                ' getComandiDDX treat 0 as no section.
                Return Nothing
            Else
                Return getParentTelaio.getSezione
            End If
        End If

    End Function
    Public Function getParametro_SezioneNominale() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_NOMINALE)
    End Function
    Public Function getParametro_SezioneMax() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_MAX)
    End Function
    Public Function getParametro_SezioneMin() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_SEZIONE_MIN)
    End Function
    ''' <summary>
    ''' Follows the link. The matching setter writes only this divider's own storage.
    ''' </summary>
    Friend Function getQuotaINF_Ottimizzata() As Decimal?
        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getQuotaINF_Ottimizzata
        Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_QUOTA_INF_OPT))
    End Function
    Friend Sub setQuotaINF_Ottimizzata(ByVal quotaINF_Ottimizzata As Decimal?)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_QUOTA_INF_OPT), quotaINF_Ottimizzata)
    End Sub

    Friend Sub setQuotaOpt_Scostamento(ByVal scostamento As Decimal)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_QUOTA_SCOST), scostamento)
    End Sub

    ''' <summary>
    ''' Does not follow the link, so a clone reads its own stored deviation. The non-nullable reader
    ''' is used here, unlike the other getters.
    ''' </summary>
    Friend Function getQuotaOpt_Scostamento() As Decimal
        Dim scost As Decimal = getDataManager.getSerValoreDEC(getDMPropertyName(PR_QUOTA_SCOST))
        Return scost
    End Function


    ''' <summary>
    ''' Only the exact, case-sensitive string "INF" selects the side-specific parameter. For
    ''' example, "INF" with PAR_INCASTRO_INF unset, or any other side such as "SX", reads
    ''' PAR_INCASTRO.
    ''' </summary>
    Friend Overrides Function getIncastro_by_LatoPos(ByVal latoPos As String) As Decimal
        'E' l'incastro al perimetro della ferramenta,
        'ad esempio l'incastro di una battuta rispetto al bordo dell'anta 
        '(che in questo caso è il parapioggia).
        'Per le spallette: è l'incastro rispetto al centro ferramenta
        Dim parametro As String = ""

        Select Case latoPos
            Case "INF"
                parametro = PAR_INCASTRO_INF
        End Select


        Dim incastro_DEC As Decimal?
        If Not String.IsNullOrEmpty(parametro) Then incastro_DEC = getParametroCostruttivo_NullableOfDEC(parametro)


        If incastro_DEC IsNot Nothing Then
            Return incastro_DEC
        Else
            Try
                Return getParametroCostruttivo_DEC(PAR_INCASTRO)
            Catch ex As Exception
                ' If reading PAR_INCASTRO throws, the incastro is 0.
                Return Nothing

            End Try
        End If
    End Function

    Enum tipoDivisoreENUM
        Montante
        Traverso
    End Enum

    ''' <summary>
    ''' True for exactly the eight Telaio and EsternoTelaio references. The four _SeAssoluta getters
    ''' below each handle only the four of these on their own axis.
    ''' </summary>
    Friend Function hasQuotaAssoluta() As Boolean
        Select Case getRiferimento()
            Case TipoRiferimento.TelaioBordoINF
                Return True
            Case TipoRiferimento.TelaioBordoSUP
                Return True
            Case TipoRiferimento.TelaioBordoSX
                Return True
            Case TipoRiferimento.TelaioBordoDX
                Return True

            Case TipoRiferimento.EsternoTelaioINF
                Return True
            Case TipoRiferimento.EsternoTelaioSUP
                Return True
            Case TipoRiferimento.EsternoTelaioSX
                Return True
            Case TipoRiferimento.EsternoTelaioDX
                Return True
            Case Else
                Return False

        End Select
    End Function
    ''' <summary>
    ''' TelaioBordo references measure on the parent Telaio's inner border, and EsternoTelaio
    ''' references on the Serramento's getTelaio. Quoting from the bottom adds the distance to YMin,
    ''' and quoting from the top subtracts it from YMax. For example, YMin 50, distance 500, Asse
    ''' and a section of 60 give 50 + 500 - 30 = 520. The raw distance is used so the edge delta is
    ''' added only once.
    ''' </summary>
    Friend Function getQuotaDelBordoInferiore_SeAssoluta() As Object
        Select Case getRiferimento()
            Case TipoRiferimento.TelaioBordoINF
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoInf()
            Case TipoRiferimento.TelaioBordoSUP
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoInf()
            Case TipoRiferimento.EsternoTelaioINF
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoInf()
            Case TipoRiferimento.EsternoTelaioSUP
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoInf()
            Case Else
                ' -1 is also returned for SX and DX references, even though hasQuotaAssoluta is
                ' true for them, so callers must also check the axis.
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Same bases as the lower edge, but with the upper delta. In the same example, 50 + 500 + 30 =
    ''' 580, so the edges 520 and 580 are one section apart.
    ''' </summary>
    Friend Function getQuotaDelBordoSuperiore_SeAssoluta() As Object
        Select Case getRiferimento()
            Case TipoRiferimento.TelaioBordoINF
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSup()
            Case TipoRiferimento.TelaioBordoSUP
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSup()
            Case TipoRiferimento.EsternoTelaioINF
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSup()
            Case TipoRiferimento.EsternoTelaioSUP
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSup()
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' For example, TelaioBordoDX with XMax 1000, distance 300, quota Destra and a section of 60
    ''' gives 1000 - 300 - 60 = 640 for the left edge.
    ''' </summary>
    Friend Function getQuotaDelBordoSX_SeAssoluta() As Object
        Select Case getRiferimento()
            Case TipoRiferimento.TelaioBordoSX
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSX()
            Case TipoRiferimento.TelaioBordoDX
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSX()
            Case TipoRiferimento.EsternoTelaioSX
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSX()
            Case TipoRiferimento.EsternoTelaioDX
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoSX()
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' In the same example, the right edge is 1000 - 300 + 0 = 700, which lies one section of 60
    ''' beyond the left edge.
    ''' </summary>
    Friend Function getQuotaDelBordoDX_SeAssoluta() As Object
        Select Case getRiferimento()
            Case TipoRiferimento.TelaioBordoSX
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoDX()
            Case TipoRiferimento.TelaioBordoDX
                Return getParentTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoDX()
            Case TipoRiferimento.EsternoTelaioSX
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin.Value + getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoDX()
            Case TipoRiferimento.EsternoTelaioDX
                Return getSerramento.getTelaio.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax.Value - getDistanza_Riferimento_Quota() + getDelta_DaQuota_ABordoDX()
            Case Else
                Return -1
        End Select
    End Function


    ''' <summary>
    ''' Resolution order: the linked divider first, then the own colour field, then the parent
    ''' item's colour.
    ''' </summary>
    Public Overrides Function getColore() As String

        If Not utility.IsNothing(_linkedDivisore) Then Return _linkedDivisore.getColore
        If Not colore Is Nothing Then Return colore
        Return getParent.getColore
    End Function


    ''' <summary>
    ''' Emits one ID.KEY=value command per value present, using the same keys applicaMC accepts.
    ''' riferimento, tipoQuota and getSezione are read through the link, while thickness, distance,
    ''' unit and colour come from this divider's own storage, so a clone mixes the source's values
    ''' with its own.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String

        Dim mc_completa As New MacroComandi
        Dim mc As String
        'ESEMPIO: _DIV1.Riferimento=SX/DX/INF/SUP o _DIVX.UM=%/mm

        If Not utility.IsNothing(Me.riferimento) Then
            mc = getID() & "." & "RIFERIMENTO=" & Me.riferimento
            mc_completa.addMC(mc)
        End If
        If Not utility.IsNothing(Me.tipoQuota) Then
            mc = getID() & "." & "TIPO_QUOTA=" & Me.tipoQuota
            mc_completa.addMC(mc)
        End If
        ' getSezione includes the Telaio fallback, so SEZIONE is emitted even when this divider
        ' never stored a section. A result of 0 is skipped.
        If Not Me.getSezione = Nothing Then
            mc = getID() & "." & "SEZIONE=" & Me.getSezione.ToString
            mc_completa.addMC(mc)
        End If
        If Not Me.spessore Is Nothing Then
            mc = getID() & "." & "SPESSORE=" & Me.spessore.Value.ToString
            mc_completa.addMC(mc)
        End If
        If Not Me.distanza Is Nothing Then
            mc = getID() & "." & "DISTANZA=" & Me.distanza.ToString
            mc_completa.addMC(mc)
        End If
        If Not utility.IsNothing(Me.unitaMisura) Then
            mc = getID() & "." & "UM=" & Me.unitaMisura
            mc_completa.addMC(mc)
        End If
        If Not utility.IsNothing(Me.colore) Then
            mc = getID() & "." & "COLORE=" & Me.colore
            mc_completa.addMC(mc)
        End If

        Return mc_completa.getMacroComandi

    End Function
    ''' <summary>
    ''' Builds the export commands from getTipoDivisore, which follows the link. Montante gives
    ''' TYPE=1 with SX as REF=0 and DX as REF=1. Traverso gives TYPE=0 with INF as REF=0 and SUP as
    ''' REF=1. Any other reference code throws.
    ''' </summary>
    Public Function getComandiDDX(ByVal comandoParziale As String) As String

        Dim CDDX_completa As New ComandiDDX

        ' All required values are checked before any command is built, so a missing value throws
        ' without producing partial output.
        If utility.IsNothing(Me.riferimento) Then
            Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                                "inserire il riferimento del divisore scelto!")
        ElseIf utility.IsNothing(Me.pTipoDivisore) Then
            Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                               "inserire il tipo di divisore scelto!")
        ElseIf utility.IsNothing(Me.unitaMisura) Then
            Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                                "inserire un'unità di misura.")
        End If

        Dim c As String
        'Tipo divisore
        Select Case Me.getTipoDivisore
            Case tipoDivisoreENUM.Montante
                c = comandoParziale & "TYPE=1" : CDDX_completa.addCDDX(c)

                'Montante: RIF
                Select Case Me.riferimento
                    Case "SX"
                        c = comandoParziale & "REF=0" : CDDX_completa.addCDDX(c)
                    Case "DX"
                        c = comandoParziale & "REF=1" : CDDX_completa.addCDDX(c)
                    Case Else
                        Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                                            "riferimento " & Me.riferimento & " non valido per un montante!")
                End Select

            Case tipoDivisoreENUM.Traverso
                c = comandoParziale & "TYPE=0" : CDDX_completa.addCDDX(c)

                'Traverso: RIF
                Select Case Me.riferimento
                    Case "INF"
                        c = comandoParziale & "REF=0" : CDDX_completa.addCDDX(c)
                    Case "SUP"
                        c = comandoParziale & "REF=1" : CDDX_completa.addCDDX(c)
                    Case Else
                        Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                                            "riferimento " & Me.riferimento & " non valido per un traverso!")
                End Select

        End Select

        c = comandoParziale & "NBR=1" : CDDX_completa.addCDDX(c) 'cancella le ante inferiori

        'U.M.
        Select Case unitaMisura.Trim.ToLower
            Case "mm"
                c = comandoParziale & "ABS=1" : CDDX_completa.addCDDX(c)
            Case "%"
                c = comandoParziale & "ABS=0" : CDDX_completa.addCDDX(c)
        End Select

        'Distanza
        If Not Me.getDistanza_Riferimento_Quota = Nothing Then
            c = comandoParziale & "POS=" & Me.getDistanza_Riferimento_Quota.ToString : CDDX_completa.addCDDX(c)
        Else
            Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                                        "inserire la distanza dal riferimento in cui inserire il divisore.")
        End If

        'Sezione
        If Not Me.getSezione = Nothing Then
            c = comandoParziale & "SEZ=" & Me.getSezione.ToString : CDDX_completa.addCDDX(c)
        Else
            Throw New Exception("Divisore.getComandiDDX:" & vbCrLf &
                                        "inserire la sezione del divisore.")
        End If

        Return CDDX_completa.getComandiDDX

    End Function
#End Region

#Region "APPLICA MC"
    ''' <summary>
    ''' Commands with a first identifier go to the neighbouring Luce selected by a getLuce*()
    ''' prefix, or else to a sub-item with that ID, and an unknown ID throws. Commands without an
    ''' identifier are either setLuce*ByID( calls or KEY=value writes. All prefix checks are
    ''' case-insensitive, because both sides are uppercased.
    ''' </summary>
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)
        Dim prim_id As String
        Dim subItem As SerItem
        If mc.hasPrimoIdentificativo Then
            prim_id = mc.getPrimoIdentificativoToUpper
            ' StartsWith lets an identifier such as "getLuceSX()X" through, but the handler then
            ' requires an exact match and throws.
            If prim_id.StartsWith("getLuceSX()".ToUpper) Then
                applicaMC_getLuceSX(mc)
            ElseIf prim_id.StartsWith("getLuceDX()".ToUpper) Then
                applicaMC_getLuceDX(mc)
            ElseIf prim_id.StartsWith("getLuceSUP()".ToUpper) Then
                applicaMC_getLuceSUP(mc)
            ElseIf prim_id.StartsWith("getLuceINF()".ToUpper) Then
                applicaMC_getLuceINF(mc)

            Else
                subItem = getSubItemByID(prim_id)
                If utility.IsNothing(subItem) Then
                    Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto)
                Else
                    Dim mc_dopoPrimoIdentificativo As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo)
                    subItem.applicaMC(mc_dopoPrimoIdentificativo)
                End If
            End If
        Else

            If mc.getComandoCompleto_toUpper.StartsWith("setLuceInfByID(".ToUpper) Then
                applicaMC_setLuceInfByID(mc.getComandoCompleto)
            ElseIf mc.getComandoCompleto_toUpper.StartsWith("setLuceSupByID(".ToUpper) Then
                applicaMC_setLuceSupByID(mc.getComandoCompleto)
            ElseIf mc.getComandoCompleto_toUpper.StartsWith("setLuceSxByID(".ToUpper) Then
                applicaMC_setLuceSxByID(mc.getComandoCompleto)
            ElseIf mc.getComandoCompleto_toUpper.StartsWith("setLuceDxByID(".ToUpper) Then
                applicaMC_setLuceDxByID(mc.getComandoCompleto)

            Else
                ' Keys not listed here are ignored without an error.
                Select Case mc.getCommandBeforeEquals_ToUpper
                    Case "RIFERIMENTO"
                        SetRiferimento(mc.getValore)
                    Case "TIPO_QUOTA"
                        Me.tipoQuota = mc.getValore
                    Case "UM"
                        Me.unitaMisura = mc.getValore
                    Case "DISTANZA"
                        Me.setDistanza_Riferimento_Quota(mc.getValore)

                    Case "SEZIONE"
                        Me.setSezione(mc.getValore)
                    Case "SPESSORE"
                        Me.spessore = mc.getValore
                    Case "COLORE"
                        Me.colore = mc.getValore
                    Case Else
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parent Luce decides which Luce lies on each side, given this divider. The inferior and
    ''' superior lookups apply to a Traverso, and the SX and DX lookups to a Montante.
    ''' </summary>
    Public Function getLuceInferiore() As Luce
        Return getLuceParent.getLuceInferioreAlTraverso(Me)
    End Function
    Public Function getLuceSuperiore() As Luce
        Return getLuceParent.getLuceSuperioreAlTraverso(Me)
    End Function

    Public Function getLuceSx() As Luce
        Return getLuceParent.getLuceSxAlMontante(Me)
    End Function
    Public Function getLuceDx() As Luce
        Return getLuceParent.getLuceDxAlMontante(Me)
    End Function

    ''' <summary>
    ''' After the exact-match check, the identifier is stripped and the rest of the command is
    ''' applied to the left neighbour as a new parsed command.
    ''' </summary>
    Private Sub applicaMC_getLuceSX(mc As MacroComandiConParser.MacroComando)
        If mc.getPrimoIdentificativoToUpper <> "getLuceSX()".ToUpper Then
            Throw New Exception("Parte di comando non riconosciuta in 'Divisore.applicaMC_getLuceSX': " & vbCrLf & mc.getComandoCompleto)
        Else
            Dim mc_SenzaPrimoID As String = mc.getComandoSenzaPrimoIdentificativo
            Dim luceSx As Luce = getLuceSx()
            Dim mc_luceSX As New MacroComandiConParser.MacroComando(mc_SenzaPrimoID)
            luceSx.applicaMC(mc_luceSX)
        End If
    End Sub
    Private Sub applicaMC_getLuceDX(mc As MacroComandiConParser.MacroComando)
        If mc.getPrimoIdentificativoToUpper <> "getLuceDX()".ToUpper Then
            Throw New Exception("Parte di comando non riconosciuta in 'Divisore.applicaMC_getLuceDX': " & vbCrLf & mc.getComandoCompleto)
        Else
            Dim mc_SenzaPrimoID As String = mc.getComandoSenzaPrimoIdentificativo
            Dim luceDX As Luce = getLuceDx()
            Dim mc_luceDX As New MacroComandiConParser.MacroComando(mc_SenzaPrimoID)
            luceDX.applicaMC(mc_luceDX)
        End If
    End Sub
    Private Sub applicaMC_getLuceSUP(mc As MacroComandiConParser.MacroComando)
        If mc.getPrimoIdentificativoToUpper <> "getLuceSUP()".ToUpper Then
            Throw New Exception("Parte di comando non riconosciuta in 'Divisore.applicaMC_getLuceSUP': " & vbCrLf & mc.getComandoCompleto)
        Else
            Dim mc_SenzaPrimoID As String = mc.getComandoSenzaPrimoIdentificativo
            Dim luceSUP As Luce = getLuceSuperiore()
            Dim mc_luceSUP As New MacroComandiConParser.MacroComando(mc_SenzaPrimoID)
            luceSUP.applicaMC(mc_luceSUP)
        End If
    End Sub
    Private Sub applicaMC_getLuceINF(mc As MacroComandiConParser.MacroComando)
        If mc.getPrimoIdentificativoToUpper <> "getLuceINF()".ToUpper Then
            Throw New Exception("Parte di comando non riconosciuta in 'Divisore.applicaMC_getLuceINF': " & vbCrLf & mc.getComandoCompleto)
        Else
            Dim mc_SenzaPrimoID As String = mc.getComandoSenzaPrimoIdentificativo
            Dim luceInf As Luce = getLuceInferiore()
            Dim mc_luceINF As New MacroComandiConParser.MacroComando(mc_SenzaPrimoID)
            luceInf.applicaMC(mc_luceINF)
        End If
    End Sub

    ''' <summary>
    ''' The ID is the text after the first "(", trimmed of ")" at both ends, so "setLuceSxByID(L7)"
    ''' gives "L7". Nothing changes if the left neighbour already has that ID. A Luce with that ID
    ''' found on the parent Telaio replaces the neighbour in the parent Luce, and otherwise the
    ''' neighbour takes the ID.
    ''' </summary>
    Private Sub applicaMC_setLuceSxByID(ByVal comando As String)
        Dim posInizioID As Integer = comando.IndexOf("(")
        Dim id As String = comando.Substring(posInizioID + 1)
        id = id.Trim(")")
        Dim luceSX As Luce = getLuceSx()
        If luceSX.getID <> id Then
            Dim subItemCorrispondenteAID As SerItem = getParentTelaio.getItemSeDisponibile(id)
            If Not utility.IsNothing(subItemCorrispondenteAID) AndAlso TypeOf (subItemCorrispondenteAID) Is Luce Then
                getLuceParent.replaceSubLuce(luceSX, DirectCast(subItemCorrispondenteAID, Luce))
            Else
                'Siccome la luce 'luceSX' non è presente sul telaio di questo serramento, la rinomino col nome richiesto nel comando MC
                'In questo modo nei comandi successivi potrò applicare un MC al nuovo oggetto 'luceSX'
                luceSX.ID = id
            End If
        End If

    End Sub
    ''' <summary>
    ''' Works the same way as setLuceSxByID, but for the Luce on the right of the divider.
    ''' </summary>
    Private Sub applicaMC_setLuceDxByID(ByVal comando As String)
        Dim posInizioID As Integer = comando.IndexOf("(")
        Dim id As String = comando.Substring(posInizioID + 1)
        id = id.Trim(")")
        Dim LuceDx As Luce = getLuceDx()
        If LuceDx.getID <> id Then
            Dim subItemCorrispondenteAID As SerItem = getParentTelaio.getItemSeDisponibile(id)
            If Not utility.IsNothing(subItemCorrispondenteAID) AndAlso TypeOf (subItemCorrispondenteAID) Is Luce Then
                getLuceParent.replaceSubLuce(LuceDx, DirectCast(subItemCorrispondenteAID, Luce))
            Else
                'Siccome la luce 'LuceDx' non è presente sul telaio di questo serramento, la rinomino col nome richiesto nel comando MC
                'In questo modo nei comandi successivi potrò applicare un MC al nuovo oggetto 'LuceDx'
                LuceDx.ID = id
            End If
        End If

    End Sub
    ''' <summary>
    ''' Works the same way as setLuceSxByID, for the Luce above. The ID is compared through the ID
    ''' property rather than getID.
    ''' </summary>
    Private Sub applicaMC_setLuceSupByID(ByVal comando As String)
        Dim posInizioID As Integer = comando.IndexOf("(")
        Dim id As String = comando.Substring(posInizioID + 1)
        id = id.Trim(")")
        Dim luceSUP As Luce = getLuceSuperiore()
        If luceSUP.ID <> id Then
            Dim subItemCorrispondenteAID As SerItem = getParentTelaio.getItemSeDisponibile(id)
            If Not utility.IsNothing(subItemCorrispondenteAID) AndAlso TypeOf (subItemCorrispondenteAID) Is Luce Then
                getLuceParent.replaceSubLuce(luceSUP, subItemCorrispondenteAID)
            Else
                'Siccome la luce 'luceSUP' non è presente sul telaio di questo serramento, la rinomino col nome richiesto nel comando MC
                'In questo modo nei comandi successivi potrò applicare un MC al nuovo oggetto 'luceSUP'
                luceSUP.ID = id
            End If
        End If

    End Sub
    ''' <summary>
    ''' Works the same way as setLuceSupByID, for the Luce below.
    ''' </summary>
    Private Sub applicaMC_setLuceInfByID(ByVal comando As String)
        Dim posInizioID As Integer = comando.IndexOf("(")
        Dim id As String = comando.Substring(posInizioID + 1)
        id = id.Trim(")")
        Dim luceINF As Luce = getLuceInferiore()
        If luceINF.ID <> id Then
            Dim subItemCorrispondenteAID As SerItem = getParentTelaio.getItemSeDisponibile(id)
            If Not utility.IsNothing(subItemCorrispondenteAID) AndAlso TypeOf (subItemCorrispondenteAID) Is Luce Then
                getLuceParent.replaceSubLuce(luceINF, subItemCorrispondenteAID)
            Else
                'Siccome la luce 'luceINF' non è presente sul telaio di questo serramento, la rinomino col nome richiesto nel comando MC
                'In questo modo nei comandi successivi potrò applicare un MC al nuovo oggetto 'luceINF'
                luceINF.ID = id
            End If
        End If

    End Sub

#End Region

#Region "PROPRITETA' NON DI DATAMANAGER"

    ''' <summary>
    ''' Reached through the parent Luce. This is the Telaio whose thickness, section and inner
    ''' border the fallbacks and absolute positions use.
    ''' </summary>
    Public Overrides Function getParentTelaio() As Telaio
        Return getLuceParent.getParentTelaio
    End Function

    ''' <summary>
    ''' A failed read of the PROFILATO property leaves the profile empty. Geometric details are
    ''' appended only when there is exactly one drawing element.
    ''' </summary>
    Public Overrides Function getInfo() As String
        Dim profilato As String
        Try
            profilato = getDataManager.getSerValoreSTR(getDMPropertyName("PROFILATO"))
        Catch ex As Exception
            profilato = ""
        End Try

        Dim info As String = ">>> Divisore: " & profilato
        If listaElementiPerIlDisegno.Count = 1 Then
            info &= vbCrLf & listaElementiPerIlDisegno(0).getInfoGeometriche & vbCrLf
        End If
        Return info
    End Function

#End Region

End Class
