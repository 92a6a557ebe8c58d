Public Class Pannello
    Inherits SerItem
    '###################################################################################################
    Private _linkedPannello As Pannello
    '###################################################################################################
    Public inglesina As Inglesina = Nothing
    '###################################################################################################
    Private Const PR_CODICE_PANNELLO As String = "PR_CODICE_PANNELLO"
    Private Const PR_COLORE As String = "PR_COLORE"
    Private Const PR_TIPO_DISEGNO As String = "PR_TIPO_DISEGNO"
    Private Const PR_OPZ_DIS As String = "PR_OPZ_DIS"
    '###################################################################################################
    Private Const PAR_INCASTRO As String = "PAR_INCASTRO"
    Private Const PAR_INCASTRO_INF As String = "PAR_INCASTRO_INF"
    Private Const PAR_INCASTRO_SUP As String = "PAR_INCASTRO_SUP"
    Private Const PR_INCASTRO_COR_INF As String = "PR_INCASTRO_COR_INF"
    Private Const PR_INCASTRO_COR_SUP As String = "PR_INCASTRO_COR_SUP"
    '###################################################################################################
    Private Const PR_STECCHE_SEZIONE As String = "PR_STECCHE_SEZIONE"
    Private Const PR_STECCHE_SPESSORE As String = "PR_STECCHE_SPESSORE"
    Private Const PR_STECCHE_NUM As String = "PR_STECCHE_NUM"
    Private Const PR_STECCHE_PASSO As String = "PR_STECCHE_PASSO"
    Private Const PR_STECCHE_ANGOLOV As String = "PR_STECCHE_ANGOLOV"
    Private Const PR_STECCHE_SCOST As String = "PR_STECCHE_SCOST"
    '...............
    Private Const PAR_STECCHE_H1 As String = "PAR_STECCHE_H1"
    Private Const PAR_STECCHE_PASSO_NOMINALE As String = "PAR_STECCHE_PASSO_NOMINALE"
    Private Const PAR_STECCHE_PASSO_MAX As String = "PAR_STECCHE_PASSO_MAX"
    Private Const PAR_STECCHE_PASSO_MIN As String = "PAR_STECCHE_PASSO_MIN"
    Private Const PAR_STECCHE_ANGOLOV_PASNOM As String = "PAR_STECCHE_ANGOLOV_PASNOM"
    Private Const PAR_STECCHE_ANGOLOV_PASMAX As String = "PAR_STECCHE_ANGOLOV_PASMAX"
    Private Const PAR_STECCHE_ANGOLOV_PASMIN As String = "PAR_STECCHE_ANGOLOV_PASMIN"
    '###################################################################################################
    Private Const PR_INGLESINA_CODICE As String = "INGLESINA.PR_CODICE"
    Private Const PR_INGLESINA_SEZIONE As String = "INGLESINA.PR_SEZIONE"
    Private Const PR_INGLESINA_COLORE As String = "INGLESINA.PR_COLORE"
    Private Const PR_INGLESINA_RIP_RIGHE As String = "INGLESINA.PR_RIP_RIGHE"
    Private Const PR_INGLESINA_RIP_COLONNE As String = "INGLESINA.PR_RIP_COLONNE"
    Private Const PR_UG As String = "PR_UG"
    Private Const PR_PSI As String = "PR_PSI"
    Private Const PR_IGU_RW As String = "PR_IGU_RW"
    Private Const PR_IGU_RW_CTR As String = "PR_IGU_RW_CTR"
    '###################################################################################################
    Friend Const STECCHE_ORIZZONTALI_FISSE_PASSO_VAR As String = "STOF"
    Friend Const STECCHE_ORIZZONTALI_MOBILI As String = "STOM"
    Friend Const STECCHE_ORIZZONTALI_MOBILI_ASTA_CENTRALE As String = "STOMAC"
    '###################################################################################################
    Public Shared Sub NOTE_Incastro_e_Gioco()
    End Sub
    '***************************************************************************************************
    'Costruttore per linked object
    Public Sub New(luceParent As Luce)
        MyBase.New(luceParent.getSerramento)

        setParent(luceParent)
        ' A fresh unused ID from the window. The other constructor takes its ID as given, with no
        ' uniqueness check here.
        ID = getSerramento.getNewUnusedID
        ' Every panel gets a muntin grid. getNumeroPezzi and getLunghezza use it without a null
        ' test.
        inglesina = New Inglesina(Me)
        clean()
    End Sub

    Public Sub New(panID As String, luceParent As Luce)
        MyBase.New(luceParent.getSerramento)
        setParent(luceParent)

        ID = panID
        inglesina = New Inglesina(Me)
        clean()
    End Sub

    Private Sub clean()
        AAA_DaSistemareSubito()
    End Sub
    '++++++++++++++++++++++++++++++++
    '###################################################################################################
    Friend Sub setAsLinkedTo(linkedPannello As Pannello)
        _linkedPannello = linkedPannello
    End Sub

    '++
    '###################################################################################################
    Public Overrides Function getItemTypeCode() As String
        Return "#PANNELLO"
    End Function
    '+
    '###################################################################################################
    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedPannello
    End Function

    '+
    '###################################################################################################
    Public Overrides Function isLinkedProperty(propertyName As String) As Boolean
        ' Without a linked panel no property counts as linked.
        If IsNothing(getLinkedObject) Then Return False

        Dim finalPropertyName As String = getPropertyFinalName(propertyName)

        '.   le so properties che iniziano per PR_ non sono linked perchè sono "generate" 
        '.   dalla presenza di questo oggetto e non sono argomento di ereditarietà secondo 
        '.   il modello adottato
        '.   Le eventuali eccezioni alla regole (in queto caso: codice pannello e tipo disegno
        '.   vengono valutate qui
        If finalPropertyName.StartsWith("PR_") Then
            If finalPropertyName = PR_CODICE_PANNELLO Then Return True
            If finalPropertyName = PR_TIPO_DISEGNO Then Return True
            Return False
        Else
            '.   in tutti gli altri casi (le properties salvate) sono sempre linked
            Return True
        End If

    End Function

    '+
    '###################################################################################################
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Dim lista As New List(Of SerItem)

        ' The muntin grid is the only first-level sub-item.
        If Not IsNothing(inglesina) Then lista.Add(inglesina)
        '
        Return lista
    End Function

    '+
    '###################################################################################################
    '.  per override in Pannello
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As SerItem.TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        ' A panel holds no Luce, so the recursive Luce search ends here with an empty list.
        Return New List(Of Luce)
    End Function

    '+
    '###################################################################################################
    Friend Overrides Function getLivelloPerDisegno() As Integer
        '   Il pannello si trova direttamente nella luce, quindi:
        Return getParent.getLivelloPerDisegno - 2
    End Function
    '+
    '###################################################################################################
    Public Overrides Function getNumeroPezzi(Optional subComponente As String = Nothing) As Integer

        If Not String.IsNullOrEmpty(subComponente) AndAlso subComponente = "INGLESINA" Then
            ' The product term adds one piece per montante/traverso pair. Example: 2 montanti and
            ' 3 traversi give 2 + 3 + 6 = 11. A null, empty or other sub-component counts as 1
            ' piece.
            Return inglesina.numeroMontanti + inglesina.numeroTraversi + (inglesina.numeroMontanti * inglesina.numeroTraversi)
        ElseIf Not String.IsNullOrEmpty(subComponente) AndAlso subComponente = "INGLESINA.MONTANTI" Then
            Return inglesina.numeroMontanti
        ElseIf Not String.IsNullOrEmpty(subComponente) AndAlso subComponente = "INGLESINA.TRAVERSI" Then
            Return inglesina.numeroTraversi
        Else
            Return 1
        End If


    End Function

    '+
    '###################################################################################################
    Public Overrides Function getLunghezza(Optional subComponente As String = Nothing) As Decimal
        ' For the muntin grid, montanti span the max height and traversi the max width, and the
        ' sum is divided by 1000. Example: 2 × 1500 + 3 × 800 = 5400, returned as 5.4. Other
        ' sub-components go to the base length without the argument.
        If Not String.IsNullOrEmpty(subComponente) AndAlso subComponente = "INGLESINA" Then
            Dim tot_mt_montanti As Decimal = inglesina.numeroMontanti * getHMAX()
            Dim tot_mt_traversi As Decimal = inglesina.numeroTraversi * getLMAX()
            Dim lungh_tot_lineare As Decimal = (tot_mt_montanti + tot_mt_traversi) / 1000
            Return lungh_tot_lineare
        End If
        '
        Return MyBase.getLunghezza()
    End Function

    '+
    '###################################################################################################
    Public Overrides Function getPesoProprio() As Decimal
        '.  il peso proprio è sempre sviluppato con dati nominali
        Dim mm3 As Decimal = getPesoSpecifico() * getLMAX() * getHMAX()
        ' Specific weight times both maximum sizes, divided by 1000 twice. Example: 25 × 1000 ×
        ' 2000 / 1,000,000 = 50.
        Dim cm3 As Decimal = mm3 / 1000
        Dim kg As Decimal = cm3 / 1000

        Return kg
    End Function
    '+
    '###################################################################################################
    Public Function getPesoSpecifico() As Decimal
        ' Linked panels read tabled and stored values from the panel they are linked to, following
        ' a chain of links to its end.
        If IsNothing(_linkedPannello) Then
            Return getDataManager.getTabledData_PesoSpec(getDMPropertyName(PR_CODICE_PANNELLO))
            '
        Else
            Return _linkedPannello.getPesoSpecifico
        End If
    End Function
    '+
    '###################################################################################################
    Public Overrides Function getSezione() As Decimal
        Return Decimal.Zero
    End Function

    '+
    '###################################################################################################
    Public Overrides Function getSpessore() As Decimal
        If IsNothing(_linkedPannello) Then
            Dim value = getDataManager.getTabledData_Spessore(getDMPropertyName(PR_CODICE_PANNELLO))
            Return value
            '
        Else
            Return _linkedPannello.getSpessore
        End If
    End Function
    '+
    '###################################################################################################
    Public Function getUg() As Decimal
        If IsNothing(_linkedPannello) Then
            Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_UG))
            '
        Else
            Return _linkedPannello.getUg
        End If
    End Function
    Public Function getPsi() As Decimal
        If IsNothing(_linkedPannello) Then
            Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_PSI))
            '
        Else
            Return _linkedPannello.getPsi
        End If
    End Function
    Public Function getIGU_Rw() As Decimal
        If IsNothing(_linkedPannello) Then
            Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_IGU_RW))
        Else
            Return _linkedPannello.getIGU_Rw
        End If
    End Function
    Public Function getIGU_Rw_Ctr() As Decimal
        If IsNothing(_linkedPannello) Then
            Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_IGU_RW_CTR))
        Else
            Return _linkedPannello.getIGU_Rw_Ctr
        End If
    End Function

    '###################################################################################################
    Private ReadOnly Property incastro As Decimal?
        Get
            Return getParametroCostruttivo_NullableOfDEC(PAR_INCASTRO)
        End Get
    End Property
    '###################################################################################################
    Private Function getParametroIncastro_LatoINF() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_INCASTRO_INF)
    End Function
    '###################################################################################################
    Friend Function getCorrettivoIncastroPannello_LatoINF() As Decimal
        Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_INCASTRO_COR_INF))
    End Function
    '###################################################################################################
    Private Function getParametroIncastro_LatoSUP() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_INCASTRO_SUP)
    End Function
    '###################################################################################################
    Private Function getCorrettivoIncastroPannello_LatoSUP() As Decimal
        Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_INCASTRO_COR_SUP))
    End Function
    '###################################################################################################
    Friend Function getIncastroPannello() As Decimal
        ' The panel's own PAR_INCASTRO wins; otherwise the frame's value is used.
        If Not IsNothing(incastro) Then
            Return incastro
        Else
            '.  Nessun WARNING/CHECK circa l'assenza delle misure necesarie a 
            '.  valutare l'incastro; demandando queste verifiche solo all'esito 
            '.  della chiamata alla procedura seguente
            Return getParentTelaio.getIncastroPannello
        End If
    End Function
    '###################################################################################################
    Friend Function getIncastroPannello_LatoINF() As Decimal
        Dim incastro As Decimal? = getParametroIncastro_LatoINF()
        If incastro Is Nothing Then incastro = getIncastroPannello()

        ' Side value = side parameter, else the general value, minus the side correction. Example:
        ' 15 with correction 2 gives 13.
        Return incastro - getCorrettivoIncastroPannello_LatoINF()
    End Function
    '###################################################################################################
    Friend Function getIncastroPannello_LatoSUP() As Decimal
        Dim incastro As Decimal? = getParametroIncastro_LatoSUP()
        If incastro Is Nothing Then incastro = getIncastroPannello()

        Return incastro - getCorrettivoIncastroPannello_LatoSUP()
    End Function

    '###################################################################################################
    Public Property colore() As String
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.colore
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_COLORE))
            End If
        End Get
        Set(value As String)
            ' Writes always go to this panel's own data. While a link is set, the getter keeps
            ' returning the linked panel's value instead.
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_COLORE), value)
        End Set
    End Property
    '+
    '###################################################################################################
    Public Property riempimento() As String
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.riempimento
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_CODICE_PANNELLO))
            End If
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_CODICE_PANNELLO), value)
        End Set
    End Property
    '###################################################################################################
    Public Shared Sub NOTA_TipoDisegno()
        '.  La natura dell'oggetto non è adeguatamente tutelata da questi controlli
        '   che avvengono nel momento in cui si intende disegnare il pannello.
        '   
        '.  Si ritiene utile che vengano effettuati controlli su chi vuole che esista
        '   un Pannello con quella serie di attributi.
        '   Purtroppo allo stato questo significa delegare gli eventuali controlli 
        '   a una rifinitura interne al system che gestisce la comunicazione tra
        '   DataManager e SerItem
        '
        '.  Solo però che il SyStem non comunica immediatamente al Desktop gli eventi
        '   di modifica agli attributi, perchè deve prima trasferirli "sotto i ferri",
        '   procedere alla stabilizzazione, e solo al termine consentire la ripresa del
        '   dialogo Desktop-SerItem (ciclo di lettura attributi)
        '   Mettere le mani sotto i ferri vuole dire, concretamente mettere diversi "if",
        '   con le connesse complicazioni... in special modo poi per le modifiche 
        '   e cancellazioni, dato che dalla specifica dell'evento l'informazione relativa
        '   al previous (prima della modifica) è derivabile, ma non direttamente fornita.
        '.  Sempreche serva (cosa in fondo opinabile, a fronte di una maggiore complessità 
        '   dell'intera capacità di sviluppo dell'applicazione...)
        AAA_DaSistemareSubito()
    End Sub
    '===================================================================================================
    Private Property tipoDisegno() As String
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.GetTipoDisegno
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_TIPO_DISEGNO))
            End If
        End Get
        Set(ByVal value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_DISEGNO), value)
        End Set
    End Property
    Public Sub SetTipoDisegno(td As String)
        tipoDisegno = td
    End Sub
    Public Function GetTipoDisegno() As String
        Return tipoDisegno
    End Function
    '+
    '###################################################################################################
    Public Shared Sub NOTE_OpzioniPerDisegnoPannello()
    End Sub
    Private Property OpzioniDisegno() As String
        Get
            ' Not delegated: drawing options are read from this panel even when linked.
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_OPZ_DIS))
        End Get
        Set(ByVal value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_OPZ_DIS), value)
        End Set
    End Property
    Public Sub SetOpzioniDisegno(opz As String)
        OpzioniDisegno = opz
    End Sub
    Public Function GetOpzioniDisegno() As String
        Return OpzioniDisegno
    End Function

    '+
    '###################################################################################################
    '.  INGLESINA
    Public Property INGLESINA_CODICE() As String
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.INGLESINA_CODICE
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_INGLESINA_CODICE))
                '.  verificare se sul descriptor è ancora necessario
                '.  metterlo sul defaul perchè CODICE non è default, ma un campo specifico
                '.  Tuttavia inserendolo lì si ha un checkvalue che interviene prima sulla modifica
                '.  di un componente.
            End If
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_INGLESINA_CODICE), value)
        End Set
    End Property
    '+
    '###################################################################################################

    '.  INGLESINA
    Public Property INGLESINA_RIPARTIZIONE_RIGHE() As String
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.INGLESINA_RIPARTIZIONE_RIGHE
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_INGLESINA_RIP_RIGHE))
                '.  verificare se sul descriptor è ancora necessario
                '.  metterlo sul defaul perchè CODICE non è default, ma un campo specifico
                '.  Tuttavia inserendolo lì si ha un checkvalue che interviene prima sulla modifica
                '.  di un componente.
            End If
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_INGLESINA_RIP_RIGHE), value)
        End Set
    End Property

    '###################################################################################################
    '.  INGLESINA
    Public Property INGLESINA_RIPARTIZIONE_COLONNE() As String
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.INGLESINA_RIPARTIZIONE_COLONNE
            Else
                Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_INGLESINA_RIP_COLONNE))
                '.  verificare se sul descriptor è ancora necessario
                '.  metterlo sul defaul perchè CODICE non è default, ma un campo specifico
                '.  Tuttavia inserendolo lì si ha un checkvalue che interviene prima sulla modifica
                '.  di un componente.
            End If
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_INGLESINA_RIP_COLONNE), value)
        End Set
    End Property
    '###################################################################################################
    '.  INGLESINA
    Public Property INGLESINA_SEZIONE() As Integer
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.INGLESINA_SEZIONE
            Else
                Return getDataManager.getSerValoreINT(getDMPropertyName(PR_INGLESINA_SEZIONE))
            End If
        End Get
        Set(value As Integer)
            getDataManager.setSerValoreINT(getDMPropertyName(PR_INGLESINA_SEZIONE), value)
        End Set
    End Property


    '+
    '###################################################################################################
    '.  INGLESINA
    Private Property INGLESINA_COLORE() As String
        Get
            ' Not delegated either. getColoreInglesina is the delegating read.
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_INGLESINA_COLORE))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_INGLESINA_COLORE), value)
        End Set
    End Property
    '+
    '###################################################################################################
    Public Function getColoreInglesina() As String
        If Not IsNothing(_linkedPannello) Then
            Return _linkedPannello.getColoreInglesina
        Else
            Dim colore As String = INGLESINA_COLORE()

            If Not String.IsNullOrEmpty(colore) Then
                Return colore
            Else
                ' An empty muntin colour falls back to the frame colour.
                Return getParent.getParentTelaio.getColore
            End If
        End If
    End Function
    '+
    '###################################################################################################
    Private Function getProperty_StecchePasso() As Decimal?
        If Not IsNothing(_linkedPannello) Then
            Return _linkedPannello.getProperty_StecchePasso
        Else
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_STECCHE_PASSO))
        End If
    End Function
    '+
    '###################################################################################################
    Friend Sub setStecche_PassoOttimizzato(passoStecche As Decimal?)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_STECCHE_PASSO), passoStecche)
    End Sub
    Friend Sub setStecche_PassoOttimizzato_VerificandoMinMax(passoStecche As Decimal)
        '===============================================================================================
        '.  Lettura standard, che parrebbe poter migliorare con
        '.  chiamata a procedure che restituiscono min/max
        '.  Non implementata perchè quando si ragiona di min/max non è subito distinguibile (nel senso 'a vista'), ma tipo 
        '.  richiede una chiamata e una valutazione (lettura bloccante), se è presente
        Dim valoreDaImpostare As Decimal = passoStecche

        ' Min is applied before max, so if min exceeds max the max wins. An unset min or max falls
        ' back to the nominal pitch, pinning that side to nominal. When a bound resolves to
        ' Nothing the comparison is not True and the value passes unchanged.
        If valoreDaImpostare < getParametroStecche_PassoMin() Then valoreDaImpostare = getParametroStecche_PassoMin()
        If valoreDaImpostare > getParametroStecche_PassoMax() Then valoreDaImpostare = getParametroStecche_PassoMax()
        '===============================================================================================
        setStecche_PassoOttimizzato(valoreDaImpostare)
    End Sub
    '++++++++++++++++++++++++++++++++++++++++++++++++

    '+
    '###################################################################################################
    Friend Function getPassoStecche_DaProperty() As Decimal?
        Return getProperty_StecchePasso()
    End Function
    '+
    '###################################################################################################
    Public Function getStecche_Passo() As Decimal?
        ' The optimise test reads the stored expression, not the value. In the nominal pass the
        ' stored value is not yet usable.
        If isRichiestaOttimizzazionePassoStecche() Then
            '.  il valore proprio è con exp non-ottimizzabile, quindi non ancora restituito... faccio un giro
            If getSerramento.isInCorsoElaborazioneConMisureNominali Then
                '.  FASE: prima ottimizzazione (con misure NOMINALI)
                '.  Segnalo che vorrei ritornare di qua a breve... per la modifica..
                '.  La fail conseguente arriverà e di qua ri-passerò
                getSerramento.segnalaNecessitaDiPostOttimizzazione()

                ' In the nominal pass the nominal pitch parameter is returned instead of the
                ' stored pitch, and post-optimisation is requested, so a later pass reads the
                ' optimised property.
                Return getParametroStecche_PassoNominale()
            Else
                '.  FASE: post-ottimizzazione (tipo post populate, ... possibili altre)

                Return getProperty_StecchePasso()
                '
            End If
        Else
            '.  Mi hanno passato o un valore immutable o un M, ma senza alcun ottimizzatore da attivare
            getStecche_Passo = getProperty_StecchePasso()
            ' A pitch without the optimise marker also requests post-optimisation, on every read.
            getSerramento.segnalaNecessitaDiPostOttimizzazione()
        End If
    End Function
    '+
    '###################################################################################################
    Friend Function getParametroStecche_PassoNominale() As Decimal?
        Return getParametroCostruttivo_DEC(PAR_STECCHE_PASSO_NOMINALE)
    End Function
    '+
    '###################################################################################################
    Public Function getParametroStecche_PassoMax() As Decimal?
        Dim p As Decimal? = getParametroCostruttivo_DEC(PAR_STECCHE_PASSO_MAX)
        ' An unset max pitch means no expansion beyond nominal.
        If p Is Nothing Then p = getParametroStecche_PassoNominale()
        Return p
    End Function
    '+
    '###################################################################################################
    Public Function getParametroStecche_PassoMin() As Decimal?
        Dim p As Decimal? = getParametroCostruttivo_DEC(PAR_STECCHE_PASSO_MIN)
        ' An unset min pitch means no contraction below nominal.
        If p Is Nothing Then p = getParametroStecche_PassoNominale()
        Return p
    End Function
    ''' <summary>
    ''' Sets the slat pitch so the slats fill AltezzaDaOttenere. With a configured first-slat height
    ''' H1 the pitch is solved directly. Otherwise H1 depends on the pitch through the slat angle,
    ''' so height is not linear in pitch and the value is found by iteration.
    ''' </summary>
    Friend Sub ImpostaPassoStecche_da_MisuraDaOttenere(AltezzaDaOttenere As Decimal)
        '.  Andrebbe fatto all'interno, ma sfortunatamente il metodo 'getParametri....' è in questo SerItem
        Dim H1 As Decimal? = getParametro_HDellaPrimaStecca()
        Dim numStecche As Integer = getStecche_Numero()

        If H1 IsNot Nothing Then
            ' Direct case: pitch = (target - H1) / (n - 1), rounded to 4 decimals. Example: target
            ' 1200, H1 40 and 30 slats give 1160 / 29 = 40.0.
            Dim altezzaDaCoprireConLeStecche As Decimal = AltezzaDaOttenere - H1
            Dim nuovoPasso As Decimal
            If numStecche > 1 Then
                nuovoPasso = altezzaDaCoprireConLeStecche / (numStecche - 1)
                nuovoPasso = Math.Round(nuovoPasso, 4)
            Else
                ' With one slat there is no gap between slats to size, so the pitch is 0 before
                ' clamping. Clamping may still raise it to the minimum pitch.
                nuovoPasso = 0
            End If
            setStecche_PassoOttimizzato_VerificandoMinMax(nuovoPasso)
            Return
        End If
        '===============================================================================================
        Dim passoStecche As Decimal? = getParametroStecche_PassoNominale()
        If passoStecche Is Nothing Then
            Throw New Exception("Impossibile calcolare il passo delle stecche: impossibile determinare il valore nominale!")
        Else
            Dim numTentativi As Integer = 0
            ' nominPassoDif keeps the last pitch that gave a height above the target, and
            ' contrazPassoDif the last one below it. Zero means that side has not been met yet, so
            ' a pitch of exactly 0 can never act as a bound.
            Dim nominPassoDif As Decimal = 0
            Dim contrazPassoDif As Decimal = 0
            Do
                passoStecche = Math.Round(passoStecche.Value, 4)
                ' A positive deviation means the slats fall short of the target height. A negative
                ' one means they overshoot it.
                Dim scostamento As Decimal = AltezzaDaOttenere - getHConsiderandoStecche(numStecche, passoStecche)

                ' Stops when within tolerance, or when both bounds are known and lie less than
                ' 0.001 apart, since more halving would not move the result in any useful way.
                If Math.Abs(scostamento) < OttimizzatoreMisure.GetTolleranza() _
                OrElse (nominPassoDif > 0 AndAlso contrazPassoDif > 0 _
                        AndAlso Math.Abs(nominPassoDif - contrazPassoDif) < 0.001) Then
                    '.  Sono qua se il valore che ho trovato mi soddisfa oppure
                    '.  entro nel vicolo cieco che non rientro nel pettine
                    Exit Do
                Else
                    numTentativi += 1
                    ' The eleventh pass that still misses the tolerance throws, so a
                    ' non-converging case fails instead of looping.
                    If numTentativi > 10 Then
                        Throw New Exception("Impossibile calcolare il passo delle stecche: il dato non converge a un valore stabile!")
                    End If
                End If
                If numStecche = 1 Then
                    ' One slat leaves no gap to spread a deviation over: pitch 0 before clamping,
                    ' as in the direct case.
                    setStecche_PassoOttimizzato_VerificandoMinMax(0)
                    Return
                End If
                If scostamento > 0 Then
                    '.  Il valore calcolato è troppo basso: devo spandere la ripartizione 
                    '.  e quindi aumentare il passo per recuperare le ripartizioni 
                    '.  automaticamente viene restituito (by def) solo il PassoNominale da XML
                    contrazPassoDif = passoStecche
                    ' Until an upper bound exists, the shortfall is spread evenly over the n - 1
                    ' gaps. Example: nominal 50, 10 slats and deviation +9 give 50 + 9 / 9 = 51.
                    If nominPassoDif = 0 Then
                        Dim aggiunta As Decimal = scostamento / (numStecche - 1)
                        passoStecche += aggiunta
                    Else
                        ' Once both bounds exist the step becomes a bisection: the new pitch is
                        ' the midpoint of the current pitch and the opposite bound.
                        passoStecche += nominPassoDif
                        passoStecche /= 2
                    End If
                Else
                    '.  Il valore calcolato è troppo alto: devo restringere la ripartizione 
                    '.  e quindi decrementare il passo per contrarre le ripartizioni 
                    '.  automaticamente viene restituito (by def) solo il PassoNominale da XML
                    nominPassoDif = passoStecche
                    If contrazPassoDif = 0 Then
                        ' Same linear step as the upper branch. The deviation is negative here, so
                        ' the pitch shrinks.
                        Dim aggiunta As Decimal = scostamento / (numStecche - 1)
                        passoStecche += aggiunta
                    Else
                        passoStecche += contrazPassoDif
                        passoStecche /= 2
                    End If
                End If
            Loop
            ' Rounded and then clamped to the min/max pitch before storing, so the stored pitch
            ' can differ from the one that met the tolerance.
            passoStecche = Math.Round(passoStecche.Value, 4)
            setStecche_PassoOttimizzato_VerificandoMinMax(passoStecche)

        End If

    End Sub
    '++++++++++++++++++++++++++++++++++++++++++++++++
    ' NOTA: SONO ACCETTABILI I VALORI 0,1, 999
    Private Function getProperty_SteccheAngoloV() As Decimal?
        If Not IsNothing(_linkedPannello) Then
            Return _linkedPannello.getProperty_SteccheAngoloV
        Else
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_STECCHE_ANGOLOV))
        End If
    End Function
    '+
    '###################################################################################################
    Friend Sub setStecche_AngoloVerticaleOttimizzato(AngoloOttimizzato As Decimal)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_STECCHE_ANGOLOV), AngoloOttimizzato)
    End Sub
    '+
    '###################################################################################################
    Friend Function getParametroStecche_AngoloPerPassoNominale() As Decimal?
        Return getParametroCostruttivo_DEC(PAR_STECCHE_ANGOLOV_PASNOM)
    End Function
    '+
    '###################################################################################################
    Public Function getParametroStecche_AngoloPerPassoMax() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_STECCHE_ANGOLOV_PASMAX)
    End Function
    '+
    '###################################################################################################
    Public Function getParametroStecche_AngoloPerPassoMin() As Decimal?
        Return getParametroCostruttivo_NullableOfDEC(PAR_STECCHE_ANGOLOV_PASMIN)
    End Function
    '+
    '###################################################################################################
    Friend Function isRichiestaOttimizzazionePassoStecche() As Boolean
        ' True only when the pitch expression is EXP_VALORE_DA_OTTIMIZZARE or "=#OT"; any other
        ' expression or value counts as fixed.
        Dim expression As String = getDataManager.getSerExpression(getDMPropertyName(PR_STECCHE_PASSO))
        Dim exp As String = expression
        Return exp = EXP_VALORE_DA_OTTIMIZZARE Or exp = "=#OT"
    End Function

    '+
    '###################################################################################################
    Private Function getParametro_HDellaPrimaStecca() As Decimal?
        If Not IsNothing(_linkedPannello) Then
            Return _linkedPannello.getParametro_HDellaPrimaStecca
        Else
            Return getParametroCostruttivo_NullableOfDEC(PAR_STECCHE_H1)
        End If
    End Function
    '+
    '###################################################################################################
    Friend Function getHDellaPrimaStecca(paramPasso As Decimal) As Decimal
        '.  Distanza dell'asse della prima stecca dal bordo della luce
        '===============================================================================================
        NOTE_Stecche_AltezzaPrimaStecca()
        Dim H1 As Decimal? = getParametro_HDellaPrimaStecca()
        If H1.HasValue Then
            Return H1.Value
        Else
            '
            'Sezione variatore * senoT - Spessore variatore
            '
            Dim sezioneStecca As Decimal? = Sezione
            Dim spessoreVariatore As Decimal? = Spessore
            '
            '. utilizzo la formula del parametro pasnom
            '
            If (sezioneStecca Is Nothing OrElse spessoreVariatore Is Nothing) Then
                ' Without section or thickness, the pitch itself is returned as H1.
                ' getHConsiderandoStecche then yields pitch * n.
                Return paramPasso
                '
                '.  manca la sezione o lo spessore le stecche non hanno dimensione
                '.  restituisco il H come se non ci fossero le Stecche
            Else
                Dim angoloOttimizzato As Decimal?
                Dim angoloPasso_Nominale As Decimal = getParametroStecche_AngoloPerPassoNominale()
                '
                Dim passoNominale As Decimal? = getParametroStecche_PassoNominale()
                ' At exactly the nominal pitch the nominal angle is used unchanged.
                If paramPasso = passoNominale Then
                    angoloOttimizzato = getParametroStecche_AngoloPerPassoNominale()
                ElseIf paramPasso > passoNominale Then
                    '
                    Dim angoloPasso_Massimo_Imponibile As Decimal? = getParametroStecche_AngoloPerPassoMax()
                    ' A missing max angle, or one equal to the nominal angle, keeps the nominal
                    ' angle for every pitch above nominal.
                    If angoloPasso_Massimo_Imponibile IsNot Nothing AndAlso angoloPasso_Massimo_Imponibile <> angoloPasso_Nominale Then
                        Dim passoMaxImponibile As Decimal = getParametroStecche_PassoMax()
                        '
                        Dim DIFF_maxTmin As Decimal? = angoloPasso_Massimo_Imponibile - angoloPasso_Nominale
                        Dim incrDaRispettoPasNom As Decimal? = paramPasso - passoNominale
                        ' Linear interpolation between (nominal pitch, nominal angle) and (max
                        ' pitch, max angle). Example: nominal 50 at 30°, max 60 at 40°, pitch 55
                        ' gives 30 + 10 * 5 / 10 = 35°.
                        Dim deltaRP As Decimal? = (DIFF_maxTmin * incrDaRispettoPasNom) / (passoMaxImponibile - passoNominale)
                        angoloOttimizzato = angoloPasso_Nominale + deltaRP
                    Else
                        angoloOttimizzato = angoloPasso_Nominale
                        '.  nota: a quanto pare non esiste alcuna richiesta p contestazione circa la coincidenza tra l'angolo
                        '.  associato al passo massimo/minimo  e l'angolo associato al passo nominale 
                    End If
                Else
                    '
                    '.  il passo è inferiore a quello nominale (paramPasso < passoNominale)
                    '
                    Dim angoloPasso_Minimo_Imponibile As Decimal? = getParametroStecche_AngoloPerPassoMin()
                    ' A missing min angle, or one equal to the nominal angle, keeps the nominal
                    ' angle for every pitch below nominal.
                    If angoloPasso_Minimo_Imponibile IsNot Nothing AndAlso angoloPasso_Minimo_Imponibile <> angoloPasso_Nominale Then
                        Dim Min_Imponibile_Par_Pas As Decimal = getParametroStecche_PassoMin()
                        Dim DIFF_maxTmin As Decimal? = angoloPasso_Minimo_Imponibile - angoloPasso_Nominale
                        Dim incrDaRispdalPasNom As Decimal? = paramPasso - passoNominale
                        '
                        Dim deltaRP As Decimal? = (DIFF_maxTmin * incrDaRispdalPasNom) / (Min_Imponibile_Par_Pas - passoNominale)
                        angoloOttimizzato = angoloPasso_Nominale + deltaRP
                        '
                    Else
                        angoloOttimizzato = angoloPasso_Nominale
                        '.  nota: a quanto pare non esiste alcuna richiesta/verifica da contestazione circa la coincidenza
                        '.  tra l'angolo associato al passo massimo/minimo  e l'angolo associato al passo nominale 
                        '
                    End If
                End If
                ' The angle parameters are in degrees and are converted to radians here.
                Dim rad As Double? = angoloOttimizzato
                rad *= Math.PI
                rad /= 180
                '   NOTA - sezioneStecca è usata in formula nella parte OFFSET
                Dim seno As Decimal = rad
                '   H1
                '.  seno nome malvagio rispetto a ciò che fa sena la funzione matematica
                Dim valSEn As Double? = (sezioneStecca - spessoreVariatore) * Math.Cos(seno)
                Dim ultimaParte As Double? = valSEn + spessoreVariatore
                H1 = ultimaParte
                Return H1
            End If
        End If
    End Function

    '+
    '###################################################################################################
    Private Property Sezione As Decimal?
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.Sezione
            Else
                Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_STECCHE_SEZIONE))
            End If
        End Get
        Set(value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_STECCHE_SEZIONE), value)
        End Set
    End Property
    '+
    '###################################################################################################

    Private Property Spessore As Decimal?
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.Spessore
            Else
                Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_STECCHE_SPESSORE))
            End If
        End Get
        Set(value As Decimal?)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_STECCHE_SPESSORE), value)
        End Set
    End Property

    Private ReadOnly Property Stecche_Numero As Decimal?
        Get
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.Stecche_Numero
            Else
                '.  N.B. in questa sede si legge il dato property: ergo il dato potrebbe avere 
                '.  una espressione come WW
                '.  La chiamata proprietaria deve valutare se prevede o meno lo svolgimento di
                '.  operazioni in caso di espression ottimizzabile
                Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_STECCHE_NUM))
            End If
        End Get
    End Property
    Friend Function getNumeroSteccheOttimizzate() As Integer
        ' Decimal? to Integer conversion: a Nothing count throws, and a fractional value is
        ' rounded half to even.
        Return Stecche_Numero
    End Function
    Friend Sub setStecche_NumeroOttimizzato(numStecche As Integer)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_STECCHE_NUM), numStecche)
    End Sub

    '+
    '###################################################################################################

    Friend Sub setStecche_Scostamento(scostamento As Decimal)
        getDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(getDMPropertyName(PR_STECCHE_SCOST), scostamento)
    End Sub
    '+
    '###################################################################################################

    Friend Function getStecche_Scostamento() As Decimal
        Dim vv As Decimal = getDataManager.getSerValoreDEC(getDMPropertyName(PR_STECCHE_SCOST))
        Return vv
    End Function
    '+
    '###################################################################################################

    Friend Function hasSteccheConPassoVariabile() As Boolean
        ' Only STOF has a variable pitch. The two movable types are discretised but not
        ' variable-pitch.
        Return GetTipoDisegno() = STECCHE_ORIZZONTALI_FISSE_PASSO_VAR
    End Function
    '+
    '###################################################################################################
    '.  Discrimina quali sono i Pannelli con le Misure Discretizzate/Discretizzabili
    Friend Function isPannelloConMisureDiscretizzate() As Boolean
        Dim Her As String = GetTipoDisegno()
        Select Case Her
            '###################################################################################################
            Case STECCHE_ORIZZONTALI_FISSE_PASSO_VAR _
            , STECCHE_ORIZZONTALI_MOBILI _
            , STECCHE_ORIZZONTALI_MOBILI_ASTA_CENTRALE
                ' These three slat types are the only ones checked and optimised against the
                ' opening height.
                Return True
            Case Else
                Return False
        End Select
    End Function
    '###################################################################################################
    Public Function isPannelloStratoEsterno() As Boolean
        Dim luceParent As Luce
        Dim sParent As SerItem = getParent()

        If TypeOf (sParent) Is Luce Then
            luceParent = DirectCast(sParent, Luce)
        Else
            'AAA in realtà è un problema generabile in sede di impostazione misure
            '..... qui si potrebbe dare una risposta positiva accettando come 
            '.     come strato esterno lo strato corrente...
            '      (ciò perchè il 100% che il pannello corrente sia strato esterno: caso unico 'pannello nudo...')
            '
            Return False
        End If
        '
        Dim telaioParent As Telaio = getParentTelaio()
        If IsNothing(telaioParent) Then
            '
            '.   WARNING POSSIBILE 
            '.   Modifica prematura (telaio non ancora esistente)
            '.   VIETARE?
            Return False
        ElseIf Not IsNothing(telaioParent.getLuceStratoEsterno) _
        AndAlso telaioParent.getLuceStratoEsterno.Equals(luceParent) Then
            ' True only when the parent Luce is the frame's outer-layer Luce. A non-Luce parent or
            ' a missing frame gives False.
            Return True
        Else
            Return False
        End If

    End Function


    Friend Function isRichiestaOttimizzazioneStecche() As Boolean
        ' Same marker test as for the pitch, applied to the slat-count expression.
        Dim expression As String = getDataManager.getSerExpression(getDMPropertyName(PR_STECCHE_NUM))
        Dim exp As String = expression
        Return exp = EXP_VALORE_DA_OTTIMIZZARE Or exp = "=#OT"
    End Function
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Public Function getHBordo_su_LatoBasso() As Decimal
        Return getHLatoBasso()
    End Function
    '+
    '###################################################################################################
    Public Shared Sub NOTE_Stecche_HLatoBasso()
        ' FINO A CHE NON CI SONO INFORMAZIONI DIVERSE
    End Sub
    Public Shared Sub NOTE_Stecche_AltezzaPrimaStecca()
        '.  Il disegno della prima stecca imnplica che quest ultima sia spostata dall 
        '.  asse e riportata a un inizio giocosamente arrotondato,
        '.  Ciò non di meno bisogna tener conto della reale altezza per tenere conto
        '.  dello spazio totale occupato
    End Sub
    ''' <summary>
    ''' Uses the current count and pitch. In the nominal pass these are derived from the nominal
    ''' pitch, and reading them requests post-optimisation as a side effect.
    ''' </summary>
    Public Function getHConsiderandoStecche() As Decimal
        Return getHConsiderandoStecche(getStecche_Numero, getStecche_Passo)
    End Function

    Public Function getHConsiderandoStecche_ConsiderandoPassoNominale(paramNumStecche As Integer?) As Decimal
        Return getHConsiderandoStecche(paramNumStecche, getParametroStecche_PassoNominale)
    End Function

    ''' <summary>
    ''' Height taken by the slats: H = pitch * (n - 1) + H1, with H1 computed at that pitch.
    ''' Example: pitch 50, 10 slats and H1 30 give 480. A missing or zero pitch or count returns 0,
    ''' which a caller comparing against the opening sees as a full-height deviation.
    ''' </summary>
    Public Function getHConsiderandoStecche(paramNumStecche As Integer?, paramPassoStecche As Decimal?) As Decimal
        If paramPassoStecche Is Nothing OrElse paramPassoStecche = 0 Then
            Return 0
            '.  Se mi passano info con passo a Zero?
            '.  e' singifciativo o no?
            '.    A questo scopo non lo è
            '
        ElseIf paramNumStecche Is Nothing OrElse paramNumStecche = 0 Then
            Return 0
            '
        Else
            Dim H1 As Decimal? = getHDellaPrimaStecca(paramPassoStecche)
            If H1 Is Nothing Then
                Return 0
                '.    Se mi passano info il cui passo non è ricavabile di la da quanto riportato?
                '     Segnalo buco? o metto dento silenzioso?
                '     Lungi da me determinare, ma ritengo che tra i due sia preferibile
                '     un "silenzioso" interno
                '     Segnalo buco inefficace se chiamato più volte
                '.  X altro verso  sistematico senza CHECK nè WARNING dentro chi è interno (appena uscita la routine chiamante)
            Else
                Dim H As Decimal? = (paramPassoStecche * (paramNumStecche - 1)) + H1

                Return H
            End If
        End If
    End Function
    '+
    '###################################################################################################
    Public Function getStecche_Numero() As Integer?
        Dim numStecche? As Integer = 0
        If isRichiestaOttimizzazioneStecche() Then
            '.  Il dato su properties è ottimizzabile, ma non è ancora stimato:
            ' sono qua in 2 possibili casi:
            '   A   mentre si fa partire lo stimatore (numStecche era=M, di fatto non stimato)
            '   B   dopo che lo stimatore è partito... sono qua per dire di nuovo "usami" 
            If getSerramento.isInCorsoElaborazioneConMisureNominali Then
                '.  FASE: prima ottimizzazione (con misure NOMINALI)
                getSerramento.segnalaNecessitaDiPostOttimizzazione()
                ' In the nominal pass the count comes from the nominal pitch and the bottom-side
                ' height, and post-optimisation is requested.
                numStecche = getNumeroSteccheConPassoNominale()
            Else
                '.  FASE: post-ottimizzazione (tipo post populate, ... possibili altre)
                '
                numStecche = Stecche_Numero
            End If
        Else
            numStecche = Stecche_Numero
            ' A count without the optimise marker also requests post-optimisation, on every read.
            getSerramento.segnalaNecessitaDiPostOttimizzazione()
        End If
        '
        Return numStecche
    End Function
    '+
    '###################################################################################################
    Friend Function getNumeroSteccheConPassoNominale() As Integer
        '   h1 + (H-4)/ n-1  <= Pas Nom
        '   n <= + ((H - 4) / H1)/Pas Nom + 1
        '   n <= (h-4/H1*Pas Nom)+1
        Dim paramPassoNominale = getParametroStecche_PassoNominale()
        ' Count of slats that fit at the nominal pitch: n = floor((H + 0.2 - H1) / pitch) + 1,
        ' with H the bottom-side height and H1 taken at the nominal pitch. Example: H 1000, H1 40,
        ' pitch 48 give floor(960.2 / 48) + 1 = 21. A missing or non-positive nominal pitch gives
        ' one slat.
        If paramPassoNominale IsNot Nothing AndAlso paramPassoNominale > 0 Then
            '
            Dim Her As Decimal = getHLatoBasso()
            NOTE_Stecche_HLatoBasso()

            ' The 0.2 lets a height just short of a whole number of pitches still count the last
            ' slat. Example: with H1 40 and pitch 48, a height of 999.9 gives 21 slats, but 20
            ' without the offset.
            Dim offSet As Decimal = 0.2D
            '  Non ho modo di calcolare lo spessore della stecca (non documetato nelle misure)
            '  Di fatto è un bel problemino perchè:
            ' h1 (distanza asse prima stecca dall'asse primo incastro) e h2 (distanza filo superiore luce/pannello 
            ' e asse stecca indicato nella relazione degli alunni senza il reale ingombro della ALU 
            ' NB
            '1   h1 può essere o calcolata come funzione del disegno e delle sezioni (per nota lavoro)
            '2.  oppure assuanta in quanto hPrimoIncastro+Gioco non documentabile (in generale lo stesso 
            '. qando applicato al passo stecche). Da contestare...
            Dim numStecche As Integer = CInt(Math.Floor((((Her + offSet) - getHDellaPrimaStecca(paramPassoNominale.Value)) / paramPassoNominale.Value))) + 1
            Return numStecche
        Else
            Return 1
        End If
    End Function

    Friend Function getH_ConEspansioneMassima(NumStecche As Integer) As Decimal
        '.  determino la altezza occupata dalla luce/telaio/pannello/stecche considerando
        '.  l'altezza massima raggiungibile della stecca (SPREAD)
        '.  Dato restituito una altezza massima... vuole essere un acceptance test per
        '.  l'aver ipotizzato almeno il numero minimo di stecche

        Dim passoStecche As Decimal? = getParametroStecche_PassoMax()
        '.  il parametro da leggere è SEMPRE, IMMUTABLE
        If Not passoStecche Is Nothing AndAlso passoStecche < getParametroStecche_PassoNominale() Then
            '.  Magari sviluppare una versione d tono minore (WARNING in luogo di CHECK) 
            '.  I setaggi del parametro devono avvenire utilizand l'apposito input XML e 
            '.  mai a partire da altra fonte (versione DDX etc...)
            '.  
        Else
            passoStecche = getParametroStecche_PassoNominale()
        End If
        '
        Dim H1 As Decimal? = getHDellaPrimaStecca(passoStecche)
        If H1 Is Nothing Then
            Throw New Exception("Attenzione: non è possibile determina l'altezza della prima stecca (H1)!")
        Else
            Dim hUltimaStecca As Decimal? = H1
            Dim hStecche As Decimal? = passoStecche * (NumStecche - 1)
            Dim SommaParti As Decimal? = hUltimaStecca + hStecche

            Return SommaParti
        End If
    End Function
    '+
    '###################################################################################################
    Friend Function getH_ConContrazioneMassima(NumStecche As Integer) As Decimal
        Dim passoStecche As Decimal? = getParametroStecche_PassoMin()
        '
        '.  il parametro da leggere è SEMPRE, IMMUTABLE
        If Not passoStecche Is Nothing AndAlso passoStecche > getParametroStecche_PassoNominale() Then
            '.  Magari sviluppare una versione d tono minore (WARNING in luogo di CHECK) 
            '.  I setaggi del parametro devono avvenire utilizand l'apposito input XML e 
            '.  mai a partire da altra fonte (versione DDX etc...)
            '.  
        Else
            passoStecche = getParametroStecche_PassoNominale()
        End If


        Dim H1 As Decimal? = getHDellaPrimaStecca(passoStecche)
        If H1 Is Nothing Then
            Throw New Exception("Attenzione: non è possibile determina l'altezza della prima stecca (H1)!")
        Else
            Dim hUltimaStecca As Decimal? = H1
            Dim hStecche As Decimal? = passoStecche * (NumStecche - 1)
            Dim SommaParti As Decimal? = hUltimaStecca + hStecche

            Return SommaParti
        End If
    End Function

    '+
    '###################################################################################################
    Friend Sub VerificaStatoPostOttimizzazione()
        ' During the nominal-measure pass nothing is checked, and the stored deviation keeps its
        ' previous value.
        If getSerramento.isInCorsoElaborazioneConMisureNominali Then
            statoPostOttimizzazione = StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
            Return
        End If
        ' Only the three slat drawing types are compared against the opening. All others never
        ' need post-optimisation.
        If Not isPannelloConMisureDiscretizzate() Then
            statoPostOttimizzazione = StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta
            Return
        End If
        Dim hLuce As Decimal = getHMAX()
        Dim hStecche As Decimal = getHConsiderandoStecche()
        Dim scostamento As Decimal = hLuce - hStecche
        ' Deviation = opening height - slat height, rounded to 2 decimals before the tolerance
        ' test and stored rounded. Example: 1200 - 1199.996 = 0.004 is stored as 0.00 and marked
        ' optimised.
        scostamento = Math.Round(scostamento, 2)
        If Math.Abs(scostamento) > OttimizzatoreMisure.GetTolleranza() Then
            statoPostOttimizzazione = StatoPostOttimizzazioneENUM.daOttimizzare
        Else
            statoPostOttimizzazione = StatoPostOttimizzazioneENUM.ottimizzazioneEffettuata
        End If
        ' Stored in every checked case, also when within tolerance, so a stale deviation does not
        ' survive a successful check.
        setStecche_Scostamento(scostamento)
    End Sub

    '+
    '###################################################################################################
    Public Function getLuceParent() As Luce
        ' DirectCast throws InvalidCastException when the parent is not a Luce.
        Return DirectCast(getParent(), Luce)
    End Function

    '+
    '###################################################################################################
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)
        ' A leading identifier routes the rest of the command to the sub-item with that ID. An
        ' unknown ID throws.
        If mc.hasPrimoIdentificativo Then
            Dim chiave As String = mc.getPrimoIdentificativoToUpper
            '
            Dim sItem As SerItem = Me.getSubItemByID(chiave)
            If IsNothing(sItem) Then
                Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto)
            Else
                '
                '.  ok per la riga di comandi molto semplice ma non rapidissima
                '.  Soprattutto non rapidissima: c'è una chiamata in lettura a DESCRIPTOR EL che poteva essere evitata
                '.  facendo qui una specie di operazioni simil controValue
                Dim newMc As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo)
                sItem.applicaMC(newMc)
            End If
        Else
            If mc.getComandoCompleto_toUpper.StartsWith("addInglesina(".ToUpper) Then
                'addInglesina(ID=A, CODICE_INGLESINA=TEMPO, SEZIONE_INGLESINA=10, COLORE_INGLESINA=RAL9900, INGLESINA_RIP_COLONNE=RACON, INGLESINA_RIP_RIGHE=RARIG) 
            Else
                '.  A questo punto devono essere predisposti tutti i possibili comandi elementari
                Dim v = mc.getCommandBeforeEquals_ToUpper
                ' Keys are compared upper-cased. They match the keys written by getMacroComandi,
                ' so saved commands replay through this Select.
                Select Case v
                    Case "ID" : ID = mc.getValore
                    Case "COLORE" : colore = mc.getValore
                    Case "CODICE_PANNELLO" : riempimento = mc.getValore         '.  questi con stringa stessa del nome property... sarebbe sensato memorizzarli altrove
                    Case "TIPO_DISEGNO" : tipoDisegno = mc.getValore            '.  questi con stringa stessa del nome property... sarebbe sensato memorizzarli altrove
                    Case "INGLESINA_CODICE" : INGLESINA_CODICE = mc.getValore
                    ' CInt throws on a non-numeric value.
                    Case "INGLESINA_SEZIONE" : INGLESINA_SEZIONE = CInt(mc.getValore)
                    Case "INGLESINA_COLORE" : INGLESINA_COLORE = mc.getValore
                    Case "INGLESINA_RIP_COLONNE" : INGLESINA_RIPARTIZIONE_COLONNE = mc.getValore
                    Case "INGLESINA_RIP_RIGHE" : INGLESINA_RIPARTIZIONE_RIGHE = mc.getValore
                    Case Else
                        ' Any unrecognised key throws instead of being ignored.
                        Throw New Exception("Comando non riconosciuto in 'Pannello.ApplicaMC()':" & vbCrLf & mc.getComandoCompleto)
                End Select
            End If
        End If
        '
    End Sub

    '###################################################################################################
    Friend Overrides Function getMacroComandi() As String
        Dim macroComandi As New MacroComandi
        If Not IsNothing(_linkedPannello) Then
            ' A linked panel writes no commands. Its values come from the commands of the panel it
            ' is linked to.
            Return ""
            '.  il pannello non serve fare il comando d scrittura: viene fatto con la scrittura del pannello linkato.
        Else
            Dim mc As String

            ' Tested with IsNothing, not IsNullOrEmpty, so an empty code is still written as
            ' "CODICE_PANNELLO=".
            If Not IsNothing(riempimento) Then
                ' Each command has the form "<ID>.<KEY>=<value>".
                mc = getID() & "." & "CODICE_PANNELLO=" & riempimento
                macroComandi.addMC(mc)
            End If
            If Not String.IsNullOrEmpty(colore) Then
                mc = getID() & "." & "COLORE=" & colore
                macroComandi.addMC(mc)
            End If
            If Not String.IsNullOrEmpty(tipoDisegno) Then
                mc = getID() & "." & "TIPO_DISEGNO=" & tipoDisegno
                macroComandi.addMC(mc)
            End If
            '
            If Not IsNothing(inglesina) Then
                If Not String.IsNullOrEmpty(INGLESINA_CODICE) Then
                    mc = getID() & "." & "INGLESINA_CODICE=" & INGLESINA_CODICE
                    macroComandi.addMC(mc)
                End If
                ' INGLESINA_SEZIONE is an Integer, so IsNothing is never true and the section is
                ' always written, 0 included.
                If Not IsNothing(INGLESINA_SEZIONE) Then
                    mc = getID() & "." & "INGLESINA_SEZIONE=" & INGLESINA_SEZIONE
                    macroComandi.addMC(mc)
                End If
                ' This writes the panel's own stored muntin colour, not the frame fallback of
                ' getColoreInglesina.
                If Not String.IsNullOrEmpty(INGLESINA_COLORE) Then
                    mc = getID() & "." & "INGLESINA_COLORE=" & INGLESINA_COLORE
                    macroComandi.addMC(mc)
                End If
                If Not String.IsNullOrEmpty(INGLESINA_RIPARTIZIONE_COLONNE) Then
                    mc = getID() & "." & "INGLESINA_RIP_COLONNE=" & INGLESINA_RIPARTIZIONE_COLONNE
                    macroComandi.addMC(mc)
                End If
                If Not String.IsNullOrEmpty(INGLESINA_RIPARTIZIONE_RIGHE) Then
                    mc = getID() & "." & "INGLESINA_RIP_RIGHE=" & INGLESINA_RIPARTIZIONE_RIGHE
                    macroComandi.addMC(mc)
                End If
            End If
            '
            Return macroComandi.getMacroComandi
        End If
        '
    End Function
    '===============================================================================================
    '===============================================================================================
    '============ COMPONENTI PER DDX
    '+
    '###################################################################################################
    Public Function getComandiDDX(comandoParziale As String) As String
        Dim ComandiDDX As New ComandiDDX
        'property fill
        Dim comandoDDX As String

        Dim panID As String = getID()
        If Not IsNothing(_linkedPannello) Then
            ' The fill is looked up by the linked panel's ID.
            panID = _linkedPannello.getID()
        End If

        ' The ID is embedded in double quotes inside the expression text.
        Dim fill As String = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_GetFill(""" & panID & """)")
        If Not String.IsNullOrEmpty(fill) Then
            comandoDDX = comandoParziale & "_FILL=" & fill
            ComandiDDX.addCDDX(comandoDDX)
        End If

        '.   La descrizione non ha senso metterla per Pannello (meglio completare tutto al  "vetro campione") a dalle sue variazioni
        '.   Il metodo resta comunque qui in quanto nel caso di versioni DDX di vetri diversi dal tipo standard, conterrà
        '.   la descrizione estesa (sul DDX e fuori)
        'descrizione Fill
        Dim fillDescription As String = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_GetFillDesc(""" & panID & """)")
        ' The description is looked up by the same ID as the fill.
        If Not String.IsNullOrEmpty(fillDescription) Then
            comandoDDX = comandoParziale & "_FDES=" & fillDescription
            ComandiDDX.addCDDX(comandoDDX)
        End If


        Return ComandiDDX.getComandiDDX()
    End Function

    '+
    '###################################################################################################
    Public Function DDX_getParametroRiempimento() As String
        NOTA_TipoDisegno()
        Dim tipoDIS As String = GetTipoDisegno()
        ' A missing drawing type becomes empty and falls to the default "1".
        If IsNothing(tipoDIS) Then tipoDIS = ""

        ' The codes returned here are read back by DDX_getPannelloBaseName: 0 none, 1 and 3 VETRO,
        ' 2, 4 and 6 PANNELLO, 5 BUGNA.
        Select Case tipoDIS
            Case "VETR"
                Return "1"
            Case "X", "DIAM", "BUGN"
                Return "5"
            Case STECCHE_ORIZZONTALI_FISSE_PASSO_VAR
                Return "0"
            Case STECCHE_ORIZZONTALI_MOBILI, STECCHE_ORIZZONTALI_MOBILI_ASTA_CENTRALE
                Return "0"
            Case "PAN", "DECLV"
                Return "2"
            Case Else
                Return "1"  'PannelliRiempimento.PARETE
        End Select

    End Function
    '+
    '###################################################################################################
    Public Function DDX_getPannelloBaseName(fill As String) As String
        If String.IsNullOrEmpty(fill) Then Return ""
        Select Case fill 'non funziona se c'è un prefisso M-. per dire che è mobile, deve essere messo runtime prima di fill e fdes
            Case "0" : Return ""
            Case "1", "3" : Return "VETRO"
            Case "2", "4", "6" : Return "PANNELLO"
            Case "5" : Return "BUGNA"
            Case Else : Return "?"
        End Select
    End Function
    '+
    '###################################################################################################
    Public Overrides Function getColore() As String
        'se sono in fase di ottimizzazione e mi gira il flap colore non valido rosa :| 
        ' lascio il flasg colore verde su ottimizzata e rosso su non ottimizzata, tanto a regime il getmacrocomando non li mette in altri codici
        If getSerramento.isNecessariaPostOttimizzazione AndAlso statoPostOttimizzazione <> StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta AndAlso statoPostOttimizzazione <> StatoPostOttimizzazioneENUM.ottimizzazioneEffettuata Then
            ' This marker colour is tested before the link, so linked panels show it too. It
            ' applies while post-optimisation is pending and the panel is neither independent nor
            ' already optimised.
            Return "RGB: 222,2,242"
        Else
            If Not IsNothing(_linkedPannello) Then
                Return _linkedPannello.getColore
            Else
                If Not String.IsNullOrEmpty(colore) Then
                    ' The value "SER" takes the parent's colour instead of being used as a colour
                    ' code.
                    If colore = "SER" Then Return getParent.getColore
                    Return colore
                Else
                    AAA_DaSistemareSubito()
                    Dim fill = riempimento
                    Dim tp As String = GetTipoDisegno()
                    If String.IsNullOrEmpty(tp) Then tp = ""

                    ' With no colour set, an empty panel code gives white. A code starting with
                    ' PAN or B, or a drawing type starting with ST, takes the parent colour,
                    ' matched case-insensitively. Anything else gives light cyan.
                    If String.IsNullOrEmpty(fill) Then
                        Return "RGB: 255,255,255" 'bianco perchè mi sa che è un vetro con un errore e non vogliamo segnalarlo
                    ElseIf fill.ToUpper.StartsWith("PAN") OrElse fill.ToUpper.StartsWith("B") OrElse tp.ToUpper.StartsWith("ST") Then
                        Return getParent.getColore
                    Else
                        Return "RGB: 223,255,255" 'celeste classico
                    End If
                End If
            End If
        End If
    End Function
    '+
    '###################################################################################################
    Public Overrides Function getParentTelaio() As Telaio
        Return getParent.getParentTelaio
    End Function
    '+
    '###################################################################################################
    Public Overrides Function getInfo() As String
        Dim info As String
        If getSerramento.isNecessariaPostOttimizzazione Then
            If statoPostOttimizzazione = StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta _
            OrElse statoPostOttimizzazione = StatoPostOttimizzazioneENUM.ottimizzazioneEffettuata Then
                info = "Pannello ottimizzato:"
            Else
                info = "Pannello NON ottimizzato:"
            End If
        Else
            ' Returns Nothing when no post-optimisation is pending, so this info appears only in
            ' that phase.
            Return Nothing
        End If
        '.  Non mostra le info circa le stecche
        '.  se non è un pannello con stecche orizzontali
        '.  Evita la brutta sorpresa (codice che stava andando
        '.  in errore)
        If isPannelloConMisureDiscretizzate() Then
            '
            info &= vbCrLf & "H Prima Stecca = " & getHDellaPrimaStecca(getStecche_Passo.Value).ToString("#,##0.00")
            ' getStecche_Passo.Value throws when the pitch is Nothing. Reading the pitch can also
            ' request post-optimisation again.
            info &= vbCrLf & "Passo Stecche  = " & Me.getStecche_Passo.Value.ToString("#,##0.00")
            ' The slat count is shown with two decimals like the other values.
            info &= vbCrLf & "Num. Stecche  = " & Me.getNumeroSteccheOttimizzate.ToString("#,##0.00")
            info &= vbCrLf & "H Ottimizzata  = " & getHConsiderandoStecche().ToString("#,##0.00")
            '++++++++++++++++++++++++++++++++++++++++++

            info &= vbCrLf


            '++++++++++++++++++++++++++++++++++++++++++

            info &= vbCrLf & "Gioco Sup.  = " & getCorrettivoIncastroPannello_LatoSUP.ToString("#,##0.00")
            info &= vbCrLf & "Gioco Inf.  = " & getCorrettivoIncastroPannello_LatoINF.ToString("#,##0.00")
            '
            NOTE_Incastro_e_Gioco()
            '
        End If
        Return info
    End Function

    '#################################################################################################################################
End Class
