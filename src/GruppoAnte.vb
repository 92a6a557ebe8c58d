''' <summary>
''' Sash group inside an opening (Luce). Most settings live in the data manager under keys built by
''' getDMPropertyName, so properties hold no state of their own. A linked group supplies the sash
''' count, overlaps and clearances in place of this group's own values.
''' </summary>
Public Class GruppoAnte
    Inherits SerItem

    Private Const PR_SEZIONE As String = "PR_SEZIONE"
    Private Const PR_SPESSORE As String = "PR_SPESSORE"
    Private Const PR_NUMERO_ANTE As String = "PR_NUMERO_ANTE"
    Private Const PR_SISTEMA_APERTURA As String = "PR_SISTEMA_APERTURA"
    Private Const PR_APERTURA_ANTE As String = "PR_APERTURA_ANTE"
    Private Const PR_H_MANIGLIA As String = "PR_H_MANIGLIA"
    Private Const PR_ANTE_OMOGENEE As String = "PR_ANTE_OMOGENEE"
    Private Const PR_TIPO_TELAIO As String = "PR_TIPO_TELAIO"
    Private Const PR_LATO_MANIGLIA As String = "PR_LATO_MANIGLIA"
    Private Const PR_TIPO_DIS_MAN As String = "PR_TIPO_DIS_MAN"
    Private Const PR_ANTE_DELTA_L As String = "PR_ANTE_DELTA_L"
    Private Const PR_NODI_V As String = "PR_NODI_V"
    Private Const PR_BATTUTA As String = "PR_BATTUTA"
    Private Const PR_BATTUTA_DX As String = "PR_BATTUTA_DX"
    Private Const PR_BATTUTA_SX As String = "PR_BATTUTA_SX"
    Private Const PR_BATTUTA_INF As String = "PR_BATTUTA_INF"
    Private Const PR_BATTUTA_SUP As String = "PR_BATTUTA_SUP"
    Private Const PR_BATTUTA_CENT As String = "PR_BATTUTA_CENT"
    Private Const PR_BATTUTA_CENT_SEC As String = "PR_BATTUTA_CENT_SEC"
    ''' <summary>
    ''' Receives the resolved node overlaps written back by RefreshProperties_x_NodiVerticali.
    ''' </summary>
    Private Const PR_BATTUTE_NODI_V As String = "PR_BATTUTE_NV"
    Private Const PR_ARIABAT_DX As String = "PR_ARIABAT_DX"
    Private Const PR_ARIABAT_SX As String = "PR_ARIABAT_SX"
    Private Const PR_ARIABAT_INF As String = "PR_ARIABAT_INF"
    Private Const PR_ARIABAT_SUP As String = "PR_ARIABAT_SUP"
    Private Const PR_ARIABAT_CENT As String = "PR_ARIABAT_CENT"
    Private Const PR_TIPOINP_SORMINF As String = "PR_TIPOINP_SORMINF"
    Private Const PR_ARIA_SOTTOPORTA As String = "PR_ARIA_SOTTOPORTA"
    Private Const PR_BATTUTAFER_LAT As String = "PR_BATTUTAFER_LAT"
    Private Const PR_BATTUTAFER_INF As String = "PR_BATTUTAFER_INF"
    Private Const PR_BATTUTAFER_SUP As String = "PR_BATTUTAFER_SUP"
    Private Const PR_BATTUTAFER_CENT_RIC As String = "PR_BATTUTAFER_CENT_RIC"
    Private Const PR_BATTUTAFER_CENT_BAT As String = "PR_BATTUTAFER_CENT_BAT"
    Private Const PR_SCHEDA_FERRAMENTA As String = "PR_SCHEDA_FERRAMENTA"
    Private Const PR_SCHEDA_CTRLFER As String = "PR_SCHEDA_CTRLFER"
    ''' <summary>
    ''' This key and the next are parameter names inside the hardware check sheet, not group
    ''' properties.
    ''' </summary>
    Private Const PAR_PESO_MAX As String = "PESO_MAX"
    Private Const PAR_POLIGONO As String = "POLIGONO"
    Private Const PR_CORRETTIVO_L As String = "PR_CORRETTIVO_L"
    Private Const PR_CORRETTIVO_H As String = "PR_CORRETTIVO_H"
    Private Const OPT_ANTE_OMOGENEEE__SI As String = "S"
    Private Const OPT_ANTE_OMOGENEEE__NO As String = "N"
    Private Const OPT_ANTE_OMOGENEEE__SPECIALI_XA As String = "XA"
    Private Const OPT_ANTE_OMOGENEEE__SPECIALI_AX As String = "AX"
    Private Const OPT_ANTE_OMOGENEEE__SPECIALI_XAX As String = "XAX"
    ''' <summary>
    ''' Separates the opening-mode code from its options within one sash entry.
    ''' </summary>
    Private Const CARATTERE_OPZIONI_SPECIALI As String = "@"

    ''' <summary>
    ''' Nothing when no width corrections are configured; otherwise keys 1 to the sash count.
    ''' </summary>
    Private _dictDeltaAnte As Dictionary(Of Integer, Decimal)
    ''' <summary>
    ''' Nothing when vertical nodes are off; otherwise keys 0 to the sash count.
    ''' </summary>
    Private _dictNodiVerticali As Dictionary(Of Integer, GruppoAnte.NodoVerticale)

    ''' <summary>
    ''' This method and the other NOTE/NOTA methods hold notes only; calling them does nothing.
    ''' </summary>
    Public Shared Sub NOTE_ScuriAllaPadovana()
        'Scuri alla Padovana
        'Il modello prevede tre anta, ma solo 2 ante quando sono aperte.
        'In questo caso è necessario che l'anta centrale sia una simulante
        'La struttura delle ante prevede:
        '1) Anta finta centrale
        '2) anta DX ANTE
        '3) anta SX ANTE

        'Gestione delle Battute
        'Le battute dalle ante sono fisse... identiche al Telaio
        '
        'Ad eccezione delle Battute dell'anta finta, che sono lavorabili
    End Sub
    Public Shared Sub NOTE_ModelliStrutturaAnte()
        'Modello 2 ante con sormonto:
        'Le ante dovranno avere lo stesso riporto ed un leggero sormonto sulla parte centrale per limitare l'ingresso di acqua

        'La gestione è con 2 ante e 2 divisori. 
        'Il primo divisore è la coppia nodo SX / battuta ANTE SX
        'Il secondo divisore è la coppia nodo DX / Battuta ANTE DX
    End Sub
    Friend Shared Sub NOTA_ElaborazioneMisureLucePassante()
        'Attenzione:
        'è possibile che si sia deciso di modificare le misure ATTUALI rispetto a quelle CALCOLATE dopo l'elaborazione della "LP" del serramento.
        'Le misure attuali vengono applicate su quelle obsolete, e questo comporta un disallineamento in determinati casi e tra di essi:
        'Es.: 
        '1- l'applicazione del correttivo black (* 0.75)
        '2- l'imposizione manuale della misura "L" per ogni anta (ma non del totale!)
        '
        '
        'Quindi è necessario gestire delle soluzioni diverse in questi due casi.
        '
        'CASO 1: 
        'Il correttivo Black viene intercettato sul totale (è impossibile forzare una misura su ogni singola anta, è necessario un correttivo).
        'Il totale viens confiugato e scomposto nella "Luce Passante" (Lp).
        'La Lp viene usata per gestire le battute delle ante e delle varie barre ferramenta e guarniture.
        'Un tempo la Lp delle ante veniva aggiornata e riverificata dopo l'assegnazione della battuta "ββL"
        'Questa riverifica avveniva usando i cor
        '
        '
        'CASO 2:
        'Se viene assegnata una misura "L" all'anta, quest'ultima viene aggiornata e si entra nel caso 1.
        'Tuttavia se l'imposizione è avvenuta con la formula speciale "LP:" abbiamo come risultato di prendere 2 misure una Lp obsoleta gestita dalle bparre ferramenta e guarniture 
        'La soluzione consigliata è:
        '-> impedire le imposizioni di quote "L" su ogni singola anta che durino fino alla fine per aggiornare la L totale
        '-> impedire le imposizioni manuali della "Lp" durante l'elaborazione se ciò comporti il baltramento o il rallentamento 
        '   della gestione delle quote superiore ad 1 tentativo (attuale = calcolato).
        'Problemi causati dalle due soluzioni:
        '-> Trasformare a zero le ddx delle formule speciali "Lp:" e "L:" per le ante non significa prendere in considerazione le integrazioni 
        'richieste specificamente sui limiti e sulla ottimizzazione dello spreco.
        'Es.: l'anta non tiene il peso, o ha un lotto 4 in cui l'anta può arrivare con misura ridotta o addittura è una decisione progettuale 
        'impostare una misura ridotta.
        '
        'Soluzione provvisoria
        '1- impostazione delle imposizioni manuali di "L" se è presente una regola specifica per l'anta che impedisce di ottenreo.
        '   Es.: la regola impone la gestione del "Passivo Black" che modifica il risultato e non lo raggiunge.
        '   Attenzione: in questo modo le misure impostate vengono sovrascritte all'avvio se non sono bloccate.
        '2- Non è possibile modificare in manuale una "Lp" se ci sono vincoli che impediscono di raggiungere la richiesta.
        '   Perciò si fa una validazione totale usando la "L".
        '
    End Sub

    Friend Shared Sub NOTA_GestioneSormonti()
        'Nel caso dei Bordi standard l'estremo è sempre un vertice della battuta
        'Nel caso degli oscuranti l'estremo non è più la battuta, ma l'ingombro e la battuta passerà all'interno.
        'Sembra complicato, ma qui facciamo questa analisi in particolare per il caso delle imposte.


    End Sub

    Public Sub New(luceParent As Luce, grpAnteID As String)
        MyBase.New(luceParent.getSerramento())
        setParent(luceParent)
        setID(grpAnteID)
    End Sub

    ''' <summary>
    ''' Only the listed values are reset. The central clearance, section, thickness, hardware
    ''' overlaps and handle settings keep their stored values.
    ''' </summary>
    Private Sub clean()
        listaAnte.Clear()
        numeroAnte = 0
        sistemaApertura = Nothing
        aperturaAnte = Nothing

        battuta = Nothing
        battuta_SX = Nothing
        battuta_DX = Nothing
        battuta_INF = Nothing
        battuta_SUP = Nothing
        battuta_CENT = Nothing
        battuta_CENT_SEC = Nothing

        AriaBattuta_SX = Nothing
        AriaBat_DX = Nothing
        AriaBattuta_INF = Nothing
        AriaBattuta_SUP = Nothing

        aria_sottoporta = Nothing
    End Sub
    ''' <summary>
    ''' Stored values are cleared only when the ID actually changes. Reapplying the same ID keeps
    ''' them.
    ''' </summary>
    Private Sub setID(ID As String)
        If Me.ID <> ID Then
            Me.ID = ID
            clean()
        End If
    End Sub

    Public Overrides Function getShortID() As String
        Return getShortGruppoAnteID()
    End Function
    ''' <summary>
    ''' Example: "GRPANTE3" gives "G4". A suffix that is not a number is returned as it stands. A
    ''' missing external ID gives "G?".
    ''' </summary>
    Public Function getShortGruppoAnteID() As String
        'Raccorciamento dell'ID

        Dim ExtID As String = getDataManager().getExternalID_from_CADCAM(Me.ID)

        If String.IsNullOrEmpty(ExtID) Then
            Return "G?"
        End If
        If ExtID.StartsWith("GRPANTE") Then
            Try
                Dim n As Integer = CInt(ExtID.Substring("GRPANTE".Length)) + 1

                Return "G" & n.ToString
            Catch ex As Exception
                Return ExtID.Substring("GRPANTE".Length)
            End Try
        End If
        Return ExtID

    End Function

    Friend Function isLinked() As Boolean
        Return Not IsNothing(_linkedGruppoAnte)
    End Function
    Friend Function getLinkedGruppoAnte() As GruppoAnte
        Return _linkedGruppoAnte
    End Function
    Private _linkedGruppoAnte As GruppoAnte

    ''' <summary>
    ''' Order matters. The stored data is reloaded first, then the count is forced to at least 1,
    ''' then the sash list is resized to that count. Only then can the sashes be refreshed and the
    ''' node and delta lists, which are validated against the count, be parsed.
    ''' </summary>
    Public Sub RefreshDMProperties_e_VerificaCoerenzaDati()
        'IL METODO DEVE ESSERE CHIAMATO IMPORMULMENTE 
        'DOPO TUTTE LE MODIFICHE SUL DM

        developer.AAA_DaSistemareSubito()
        RefreshDMProperties()

        If numeroAnte < 1 Then
            numeroAnte = 1
        End If
        VerificaCoerenzaListaAnte()

        For Each anta As Anta In listaAnte
            anta.refresh()
            If Not String.IsNullOrEmpty(tipoTelaio) Then
                anta.telaio.setTipoTelaio(SerramentoTYPE.TipoTelaio.getTipoTelaioFromCodice(tipoTelaio))
            End If
        Next

        RefreshProperties_x_NodiVerticali()
        RefreshProperties_x_DeltaAnte()
    End Sub

    Public Shared Function getGrpAnteTypeCode() As String
        Return "#GRP_ANTE"
    End Function

    Public Overrides Function getItemTypeCode() As String
        Return "#GRP_ANTE"
    End Function

    '****************************************************************************************************************************************
    '****************************************************************************************************************************************
    '****************************************************************************************************************************************
    '
    '                                                  Gestione delle Ante
    '
    '****************************************************************************************************************************************
    '****************************************************************************************************************************************
    '****************************************************************************************************************************************

    Friend Sub setAsLinkedTo(linkedGruppoAnte As GruppoAnte)
        _linkedGruppoAnte = linkedGruppoAnte
    End Sub
    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedGruppoAnte
    End Function
    ''' <summary>
    ''' Only the sashes are listed; their own sub-items are not.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Dim list As New List(Of SerItem)
        For Each anta As SerItem In listaAnte
            list.Add(anta)
        Next
        Return list
    End Function
    ''' <summary>
    ''' Index 0 holds sash 1; every public accessor uses 1-based sash numbers.
    ''' </summary>
    Public listaAnte As New List(Of Anta)

    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As SerItem.TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Dim list As New List(Of Luce)
        For Each anta As Anta In listaAnte
            list.AddRange(anta.getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva))
        Next
        Return list
    End Function

    ''' <summary>
    ''' The sashes' elements come first, followed by this group's own drawing elements.
    ''' </summary>
    Friend Overrides Function getListOfElements_with_SubElements_DISMESSA(opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of Elemento)
        Dim list As New List(Of Elemento)
        For Each item As SerItem In getListOfSubItemsDiPrimoLivello(opzioni)
            list.AddRange(item.getListOfElements_with_SubElements_DISMESSA(opzioni))
        Next
        list.AddRange(listaElementiPerIlDisegno)
        Return list
    End Function

    ''' <summary>
    ''' Push-opening groups sit 4 levels below their parent in the drawing. All others sit 10 levels
    ''' above the frame.
    ''' </summary>
    Friend Overrides Function getLivelloPerDisegno() As Integer
        'Verifichiamo se il disegno comprende l'apertura a spingere
        If hasAperturaASpingere() Then
            Return getParent.getLivelloPerDisegno - 4
        Else
            Return getParentTelaio.getLivelloPerDisegno + 10
        End If
    End Function

    ''' <summary>
    ''' The getter reads the linked group's count when linked, but the setter always writes this
    ''' group's own key. Both the unset case and the value 0 read as 0 here.
    ''' </summary>
    Friend Property numeroAnte As Integer
        Get
            If Not IsNothing(_linkedGruppoAnte) Then
                Return getDataManager.getSerValoreDEC(_linkedGruppoAnte.getDMPropertyName(PR_NUMERO_ANTE))
            End If
            Return getDataManager.getSerValoreDEC(getDMPropertyName(PR_NUMERO_ANTE))
        End Get
        Set(value As Integer)
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_NUMERO_ANTE), value)
        End Set
    End Property
    Friend Property sistemaApertura As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_SISTEMA_APERTURA))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_SISTEMA_APERTURA), value)
        End Set
    End Property
    Private Property OpzioneAnteOmogenee As String
        Get
            Dim ret As String = getDataManager.getSerValoreSTR(getDMPropertyName(PR_ANTE_OMOGENEE))
            Return getOpzioneAnteOmogeneePulita(ret)
        End Get
        Set(value As String)
            Dim sValue As String = getOpzioneAnteOmogeneePulita(value)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_ANTE_OMOGENEE), sValue)
        End Set
    End Property

    ''' <summary>
    ''' Any other text, including an empty value or lower case, becomes "S", so the option always
    ''' reads as one of the five codes.
    ''' </summary>
    Private Function getOpzioneAnteOmogeneePulita(val As String) As String
        ' ante omogenee
        ' Possibili valori: "S" = ante omogenee
        '                   "N" = ante diverse
        '                   "XA" = ante speciali BIvalve a SX
        '                   "AX" = ante speciali BIvalve a DX
        '                   "XAX" = ante speciali TRIvalve             
        If val = "N" Then Return "N"
        If val = OPT_ANTE_OMOGENEEE__SPECIALI_XA Then Return OPT_ANTE_OMOGENEEE__SPECIALI_XA
        If val = OPT_ANTE_OMOGENEEE__SPECIALI_AX Then Return OPT_ANTE_OMOGENEEE__SPECIALI_AX
        If val = OPT_ANTE_OMOGENEEE__SPECIALI_XAX Then Return OPT_ANTE_OMOGENEEE__SPECIALI_XAX

        Return "S"
    End Function
    Private Property tipoTelaio As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_TIPO_TELAIO))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_TIPO_TELAIO), value)
        End Set
    End Property
    Private Property latoManiglia_SeNonStandard As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_LATO_MANIGLIA))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_LATO_MANIGLIA), value)
        End Set
    End Property
    ''' <summary>
    ''' False only for "N"; "S" and all special models count as linked sashes.
    ''' </summary>
    Friend Function hasAnteCollegate() As Boolean
        If OpzioneAnteOmogenee = "S" Then
            Return True
        ElseIf OpzioneAnteOmogenee = "N" Then
            Return False
        End If
        Return True
    End Function

    Friend Property aperturaAnte As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_APERTURA_ANTE))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_APERTURA_ANTE), value)
        End Set
    End Property


#Region "#ALTEZZA MANIGLIA"

    Friend Function hasAperturaASpingere() As Boolean

        For i As Integer = 1 To Me.getNumeroAnte

            Dim ma As SerramentoTYPE.TipoApertura = Me.getAnta(i).getModoApertura()

            If Not IsNothing(ma) Then

                If ma.isAperturaASpingere Then Return True

            End If

        Next

        Return False

    End Function
    Friend Function hasAperturaScorrevole() As Boolean
        For i As Integer = 1 To Me.getNumeroAnte

            Dim ma As SerramentoTYPE.TipoApertura = Me.getAnta(i).getModoApertura()

            If Not IsNothing(ma) Then
                If ma.IsAperturaScorrevole Then Return True
            End If
        Next

        Return False
    End Function
    Friend Shared Sub NOTE_HManiglia()
        'Catena di conversione
        'Quota comanda ("AbsoluteHManiglia") -> Quota Sistema Riferimento Assoluto Piano -> Quota sistema riferimento Telaio -> Quota Sistema Riferimento Bordo

    End Sub
    ''' <summary>
    ''' Nullable so that "no handle height" can be stored as a value distinct from 0.
    ''' </summary>
    Public Property hManiglia As Nullable(Of Decimal)
        Get
            NOTE_HManiglia()

            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_H_MANIGLIA))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_H_MANIGLIA), value)
        End Set
    End Property

#End Region

#Region "#Sormonti"
    ''' <summary>
    ''' Without an As clause this returns Object: the 0 branches give a boxed Integer, the others a
    ''' Decimal. A false sash or a sash fixed to the frame has no overlap.
    ''' </summary>
    Friend Function getSormontoSX()
        'Questa prorietà serve a GDI
        Dim ModoAperturaBattenteSX As SerramentoTYPE.TipoApertura = getModoApertura_by_AntaIndex(1)
        If ModoAperturaBattenteSX = SerramentoTYPE.TipoApertura.AperturaAntaFINTA Then Return 0
        If ModoAperturaBattenteSX = SerramentoTYPE.TipoApertura.AperturaLuceFissaTelaio Then Return 0
        Return getBattutaSX() - getAriaBattutaSX()
    End Function
    Friend Function getSormontoDX()
        'Questa prorietà serve a GDI
        Dim ModoAperturaBattenteSX As SerramentoTYPE.TipoApertura = getModoApertura_by_AntaIndex(getNumeroAnte)
        If ModoAperturaBattenteSX = SerramentoTYPE.TipoApertura.AperturaAntaFINTA Then Return 0
        If ModoAperturaBattenteSX = SerramentoTYPE.TipoApertura.AperturaLuceFissaTelaio Then Return 0
        Return getBattutaDX() - getAriaBattutaDX()
    End Function
    Friend Function getSormontoINF()
        Return getBattutaINF() - getAriaBattutaINF()
    End Function
    Friend Function getSormontoSUP()
        Return getBattutaSUP() - getAriaBattutaSUP()
    End Function
    Private Function getSormontoCENT_x_NodoDiChiusura()
        NOTA_GestioneSormonti()
        Return getBattutaCENT() - getAriaBattutaCENT()
    End Function
    ''' <summary>
    ''' Uses the secondary central overlap, which falls back to the closing one and then to the base
    ''' overlap. The central clearance is shared by both.
    ''' </summary>
    Private Function getSormontoCENT_x_NodoSecondario()
        NOTA_GestioneSormonti()
        Return getBattutaCENT_SEC() - getAriaBattutaCENT()
    End Function
    ''' <summary>
    ''' antaIndex names the left sash of a central node and must be below the sash count. With
    ''' vertical nodes the overlap is that node's value alone, with no clearance subtracted.
    ''' Otherwise the closing-node overlap is used when the left sash's mode is unknown, or when
    ''' either sash closes on this node; in every other case the secondary overlap is used.
    ''' </summary>
    Friend Function getSormontoCENT_DelLatoDX_ByAntaIndex(antaIndex As Integer) As Decimal
        'Sormonto del lato DX svolto dal traverso CENTRALE

        If antaIndex >= getNumeroAnte() Then
            Throw New Exception("Il nodo richiesto non è un nodo centrale: indice errato!")
        End If

        If Not IsNothing(_dictNodiVerticali) Then
            'Abbiamo i traversi con nodi verticali
            Return _dictNodiVerticali(antaIndex).Battuta
        End If

        'sistemiamo il legacy

        Dim BattutaAChiusura As Boolean = False
        Dim ModoAperturaBattenteSX As SerramentoTYPE.TipoApertura = getModoApertura_by_AntaIndex(antaIndex)
        If IsNothing(ModoAperturaBattenteSX) Then
            BattutaAChiusura = True
        Else
            If ModoAperturaBattenteSX.isNodoDX_BattenteAChiusura() Then
                BattutaAChiusura = True
            Else
                ' The right sash's mode is read only when the left sash is known and does not
                ' close on this node.
                Dim ModoAperturaBattenteDX As SerramentoTYPE.TipoApertura = getModoApertura_by_AntaIndex(antaIndex + 1)
                If ModoAperturaBattenteDX.isNodoSX_BattenteAChiusura() Then
                    BattutaAChiusura = True
                End If
            End If
        End If

        If BattutaAChiusura Then
            Return getSormontoCENT_x_NodoDiChiusura()
        Else
            Return getSormontoCENT_x_NodoSecondario()
        End If
    End Function

    ''' <summary>
    ''' Parses PR_NODI_V into one NodoVerticale per code, keyed from 0 in string order. With n
    ''' sashes the lookups need n+1 codes. Key 0 is the left edge (getBattutaSX), key i is the node
    ''' between sash i and i+1, and key n is the right edge (getBattutaDX). Example: two sashes and
    ''' "A;B;C" give keys 0, 1 and 2. With fewer codes those lookups throw KeyNotFoundException.
    ''' </summary>
    Private Sub RefreshProperties_x_NodiVerticali()
        Dim SerValoreNodiVerticali = getDataManager.getSerValoreSTR(getDMPropertyName(PR_NODI_V))
        ' An empty or missing value turns vertical-node handling off. HasGestioneNodiVerticali
        ' then returns False and overlaps fall back to the stored battute.
        If String.IsNullOrEmpty(SerValoreNodiVerticali) Then
            _dictNodiVerticali = Nothing
            Return
        End If

        'Lista costruita bene
        If IsNothing(_dictNodiVerticali) Then
            _dictNodiVerticali = New Dictionary(Of Integer, GruppoAnte.NodoVerticale)
        Else
            _dictNodiVerticali.Clear()
        End If

        Dim separatore As String
        ' ";" is used as the separator when present; otherwise the value is split on "-".
        If SerValoreNodiVerticali.Contains(";") Then
            separatore = ";"
        Else
            separatore = "-"
        End If

        Dim nuovoSerNodiVerticali As String = ""
        Dim antaIndex As Integer = 0

        For Each codiceNodo As String In SerValoreNodiVerticali.Split(separatore)

            Dim valoreBattuta As Nullable(Of Decimal) = Nothing
            Dim nodoV As New GruppoAnte.NodoVerticale

            nodoV.CodiceNodo = codiceNodo
            ' An empty code still takes a key, so the positions stay aligned with the nodes.
            If Not String.IsNullOrEmpty(codiceNodo) Then
                ' Each node's overlap is the construction parameter named after its code; a
                ' missing parameter counts as 0.
                Dim condNV_guarnizione As String = "PAR_BATTUTA_NODO_V_" & codiceNodo
                valoreBattuta = getParametroCostruttivo_NullableOfDEC(condNV_guarnizione)
            End If
            If Not valoreBattuta.HasValue Then
                valoreBattuta = 0
            End If

            nodoV.Battuta = valoreBattuta.Value

            _dictNodiVerticali.Add(antaIndex, nodoV)
            antaIndex += 1

            If Not String.IsNullOrEmpty(nuovoSerNodiVerticali) Then
                nuovoSerNodiVerticali &= ";"
            End If
            nuovoSerNodiVerticali &= MacroComandi.getString_FromDecimal_CultureEN(valoreBattuta.Value)
        Next

        ' The resolved overlaps are written back as a ";"-joined list in English number format,
        ' one entry per code, e.g. "12;0;12".
        BattuteNodiVerticali = nuovoSerNodiVerticali
    End Sub

    Friend Function HasGestioneNodiVerticali() As Boolean
        If IsNothing(_dictNodiVerticali) Then Return False
        Return True
    End Function
    Friend Function GetNodoVerticale(nodoIndex As Integer) As GruppoAnte.NodoVerticale
        If IsNothing(_dictNodiVerticali) Then Return Nothing
        Return _dictNodiVerticali(nodoIndex)
    End Function
    ''' <summary>
    ''' Parses PR_ANTE_DELTA_L as one ";"-separated width correction per sash, keyed from 1. There
    ''' must be exactly getNumeroAnte() entries and they must sum to zero, so width moves between
    ''' sashes while the total stays the same. Example: "5;-5" for two sashes. If either rule fails
    ''' this throws, and the refresh stops here.
    ''' </summary>
    Private Sub RefreshProperties_x_DeltaAnte()
        Dim SerValoreDeltaAnte = getDataManager.getSerValoreSTR(getDMPropertyName(PR_ANTE_DELTA_L))
        If String.IsNullOrEmpty(SerValoreDeltaAnte) Then
            _dictDeltaAnte = Nothing
            Return
        End If

        'Lista costruita bene
        If IsNothing(_dictDeltaAnte) Then
            _dictDeltaAnte = New Dictionary(Of Integer, Decimal)
        Else
            _dictDeltaAnte.Clear()
        End If

        Dim SommaDelta As Decimal = 0

        Dim separatore As String = ";"
        Dim splittedDeltaAnte() As String = SerValoreDeltaAnte.Split(separatore)
        ' Must run after the sash count is final; RefreshDMProperties_e_VerificaCoerenzaDati
        ' clamps it before calling this.
        If splittedDeltaAnte.Length <> getNumeroAnte() Then
            Throw New Exception("E' necessario verificare la configurazione dei correttivi per le ante: numero non corretto!")
        End If

        Dim AntaIndex = 1
        For Each delta As String In splittedDeltaAnte
            Dim ValoreDeltaAnta As Decimal = MacroComandi.ReadDecimalFromString(delta)
            _dictDeltaAnte.Add(AntaIndex, ValoreDeltaAnta)
            AntaIndex += 1
            SommaDelta += ValoreDeltaAnta
        Next

        If SommaDelta <> 0 Then
            Throw New Exception("E' necessario verificare la configurazione dei correttivi per le ante: la somma deve essere pari a zero!")
        End If
    End Sub


    ''' <summary>
    ''' When nothing is stored, the base overlap reads as 35, and every side overlap without its own
    ''' value inherits it.
    ''' </summary>
    Private Property battuta As Nullable(Of Decimal)
        Get
            Dim valoreSER As Nullable(Of Decimal) = getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA))

            If valoreSER.HasValue Then
                Return valoreSER
            Else
                Return 35
            End If
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA), value)
        End Set
    End Property
    Private Property battuta_DX As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_DX))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_DX), value)
        End Set
    End Property
    ''' <summary>
    ''' Source order: linked group, then the last vertical node, then the right overlap, then the
    ''' base overlap.
    ''' </summary>
    Private Function getBattutaDX() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getBattutaDX()

        If Not IsNothing(_dictNodiVerticali) Then Return _dictNodiVerticali(getNumeroAnte()).Battuta

        Return If(battuta_DX, battuta)

    End Function

    Private Property battuta_SX As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_SX))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_SX), value)
        End Set
    End Property
    ''' <summary>
    ''' Source order: linked group, then vertical node 0, then the left overlap, then the base
    ''' overlap.
    ''' </summary>
    Public Function getBattutaSX() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getBattutaSX()

        If Not IsNothing(_dictNodiVerticali) Then Return _dictNodiVerticali(0).Battuta

        Return If(battuta_SX, battuta)
    End Function

    Private Property battuta_INF As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_INF))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_INF), value)
        End Set
    End Property
    Private Function getBattutaINF() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getBattutaINF()

        Return If(battuta_INF, battuta)
    End Function

    Private Property battuta_SUP As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_SUP))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_SUP), value)
        End Set
    End Property
    Private Function getBattutaSUP() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getBattutaSUP()

        Return If(battuta_SUP, battuta)
    End Function

    Private Property battuta_CENT As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_CENT))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_CENT), value)
        End Set
    End Property
    Private Property battuta_CENT_SEC As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTA_CENT_SEC))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTA_CENT_SEC), value)
        End Set
    End Property
    Private Function getBattutaCENT() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getBattutaCENT()
        Return If(battuta_CENT, battuta)
    End Function
    Private Function getBattutaCENT_SEC() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getBattutaCENT_SEC()
        Return If(battuta_CENT_SEC, getBattutaCENT)
    End Function

    Private Property BattuteNodiVerticali As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_BATTUTE_NODI_V))
        End Get
        Set(value As String)
            getDataManager.setSerValoreSTR(getDMPropertyName(PR_BATTUTE_NODI_V), value)
        End Set
    End Property

    ''' <summary>
    ''' Both side clearances, plus one central clearance for each node between sashes. Example:
    ''' sides of 2 and 2, central 3, three sashes give 2 + 2 + 3 * 2 = 10.
    ''' </summary>
    Public Function getAriaL() As Decimal

        Dim aria_bat_sx As Decimal = getAriaBattutaDX()
        Dim Aria_bat_dx As Decimal = getAriaBattutaSX()

        Return aria_bat_sx + Aria_bat_dx + getAriaBattutaCENT() * (numeroAnte - 1)

    End Function
    Public Function getAriaH() As Decimal

        Dim aria_bat_sup As Decimal = getAriaBattutaSUP()
        Dim Aria_bat_inf As Decimal = getAriaBattutaINF()

        Return aria_bat_sup + Aria_bat_inf

    End Function
    ''' <summary>
    ''' All clearances default to 0 when not stored.
    ''' </summary>
    Private Function getAriaBattuta() As Nullable(Of Decimal)
        Return 0
    End Function
    Private Property AriaBat_DX As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_ARIABAT_DX))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_ARIABAT_DX), value)
        End Set
    End Property
    Private Function getAriaBattutaDX() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getAriaBattutaDX()
        Return If(AriaBat_DX, getAriaBattuta)
    End Function

    Private Property AriaBattuta_SX As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_ARIABAT_SX))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_ARIABAT_SX), value)
        End Set
    End Property
    Private Function getAriaBattutaSX() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getAriaBattutaSX()
        Return If(AriaBattuta_SX, getAriaBattuta)
    End Function
    Private Property AriaBattuta_INF As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_ARIABAT_INF))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_ARIABAT_INF), value)
        End Set
    End Property
    Private Function getAriaBattutaINF() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getAriaBattutaINF()
        Return If(AriaBattuta_INF, getAriaBattuta)
    End Function
    Private Property AriaBattuta_SUP As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_ARIABAT_SUP))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_ARIABAT_SUP), value)
        End Set
    End Property
    Private Function getAriaBattutaSUP() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getAriaBattutaSUP()
        Return If(AriaBattuta_SUP, getAriaBattuta)
    End Function
    Private Property AriaBattuta_CENT As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_ARIABAT_CENT))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_ARIABAT_CENT), value)
        End Set
    End Property
    Friend Function getAriaBattutaCENT() As Decimal
        If isLinked() Then Return _linkedGruppoAnte.getAriaBattutaCENT()
        Return If(AriaBattuta_CENT, getAriaBattuta)
    End Function

    ''' <summary>
    ''' Only the input type "B" turns the under-door gap off; an empty value keeps it on.
    ''' </summary>
    Friend Function isAttivaGestioneAriaSottoporta() As Boolean
        If getDataManager.getSerValoreSTR(getDMPropertyName(PR_TIPOINP_SORMINF)) = "B" Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Property aria_sottoporta As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_ARIA_SOTTOPORTA))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_ARIA_SOTTOPORTA), value)
        End Set
    End Property
    Friend Function getAriaSottoporta() As Decimal
        Dim v As Nullable(Of Decimal) = aria_sottoporta
        If v.HasValue Then Return v.Value

        Return 0
    End Function

    Private Property battutaFerramenta_LAT As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTAFER_LAT))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTAFER_LAT), value)
        End Set
    End Property
    Private Property battutaFerramenta_SUP As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTAFER_SUP))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTAFER_SUP), value)
        End Set
    End Property
    Private Property battutaFerramenta_INF As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTAFER_INF))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTAFER_INF), value)
        End Set
    End Property
    Private Property battutaFerramenta_CENT_BAT As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTAFER_CENT_BAT))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTAFER_CENT_BAT), value)
        End Set
    End Property
    Private Property battutaFerramenta_CENT_RIC As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_BATTUTAFER_CENT_RIC))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_BATTUTAFER_CENT_RIC), value)
        End Set
    End Property

    ''' <summary>
    ''' Although declared Nullable, these never return Nothing: an unset value gives 0.
    ''' </summary>
    Friend Function getBattutaFerramenta_LAT() As Nullable(Of Decimal)
        If Not battutaFerramenta_LAT.HasValue Then Return 0
        Return battutaFerramenta_LAT
    End Function
    Friend Function getBattutaFerramenta_SUP() As Nullable(Of Decimal)
        If Not battutaFerramenta_SUP.HasValue Then Return 0
        Return battutaFerramenta_SUP
    End Function
    Friend Function getBattutaFerramenta_INF() As Nullable(Of Decimal)
        If Not battutaFerramenta_INF.HasValue Then Return 0
        Return battutaFerramenta_INF
    End Function
    Friend Function getBattutaFerramenta_CENT_RIC() As Nullable(Of Decimal)
        If Not battutaFerramenta_CENT_RIC.HasValue Then Return 0
        Return battutaFerramenta_CENT_RIC
    End Function
    Friend Function getBattutaFerramenta_CENT_BAT() As Nullable(Of Decimal)
        If Not battutaFerramenta_CENT_BAT.HasValue Then Return 0
        Return battutaFerramenta_CENT_BAT
    End Function

    Public ReadOnly Property SchedaFerramenta As String
        Get
            Return getDataManager.getSerValoreSTR(getDMPropertyName(PR_SCHEDA_FERRAMENTA))
        End Get
    End Property

    ''' <summary>
    ''' One value applies to every sash; otherwise there must be one value per sash, taken by
    ''' 1-based AntaIndex. Any other count throws, and the error is rewrapped with this context. An
    ''' empty value gives 0.
    ''' </summary>
    Friend Function getCorrettivoAnta_L(AntaIndex As Integer) As Decimal
        Try
            Dim Correttivo As String = getDataManager.getSerValoreSTR(getDMPropertyName(PR_CORRETTIVO_L))
            If String.IsNullOrEmpty(Correttivo) Then Return Nothing
            Dim arrVals() As String = Correttivo.Split(";")
            Dim valInteressato As String
            If arrVals.Length = 1 Then
                valInteressato = arrVals(0)
            ElseIf arrVals.Length = getNumeroAnte() Then
                valInteressato = arrVals(AntaIndex - 1)
            Else
                Throw New Exception("Formato del correttivo non valido")
            End If

            Dim dblCorrettivo As Double = readDoubleFromString(valInteressato)
            Return dblCorrettivo
        Catch ex As Exception
            Throw New Exception("Errore durante la gestione del correttivo L sull'anta: " & vbCrLf & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' An empty value gives 0. The value is rounded by CInt, which rounds halves to even, e.g. 2.5
    ''' becomes 2.
    ''' </summary>
    Friend Function getCorrettivoAnta_H() As Integer
        Try
            Dim Correttivo As String = getDataManager.getSerValoreSTR(getDMPropertyName(PR_CORRETTIVO_H))
            If String.IsNullOrEmpty(Correttivo) Then Return Nothing
            Dim dblCorrettivo As Double = readDoubleFromString(Correttivo)
            Return CInt(dblCorrettivo)
        Catch ex As Exception
            Throw New Exception("Errore durante la gestione del correttivo H sull'anta: " & vbCrLf & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A zero quotaMinima means a door only when the inner border starts at Y = 0. Otherwise the
    ''' border must start below quotaMinima. Without an inner border, the result is False.
    ''' </summary>
    Public Function isPorta(Optional quotaMinima As Decimal = 0) As Boolean
        'Modo alternativo piu' veloce

        If IsNothing(getParent.getBordoInterno) Then
            developer.AAA_DaSistemareSubito()
            Return False
        End If
        If IsNothing(getParent.getBordoInterno) Then Throw New ApplicationException("Errore in 'GruppoAnte.isPorta': struttura non ancora definita!")

        If quotaMinima = 0 Then
            Return isEqual(getParent.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin.Value, 0)
        Else
            Return getParent.getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin < quotaMinima
        End If


    End Function
    ''' <summary>
    ''' True for any group whose parent frame is not the window's own frame.
    ''' </summary>
    Public Function isSportello()
        If getParentTelaio.isTelaioDelSerramento Then Return False
        Return True
    End Function


#End Region

    ''' <summary>
    ''' Trims from the end or appends new sashes numbered from the current count plus 1. Existing
    ''' sashes are kept, so their data survives a change of count.
    ''' </summary>
    Private Sub VerificaCoerenzaListaAnte()
        If listaAnte.Count = getNumeroAnte() Then Exit Sub

        If listaAnte.Count > getNumeroAnte() Then
            'Eliminiamo le ante in eccesso
            Do While listaAnte.Count > numeroAnte
                listaAnte.RemoveAt(listaAnte.Count - 1)
            Loop
            Exit Sub
        End If

        'Aggiungiamo le ante mancanti
        For i As Integer = listaAnte.Count + 1 To numeroAnte
            Dim nuovaAnta As New Anta(i, Me)
            listaAnte.Add(nuovaAnta)
        Next
    End Sub
    Public Function getNumeroAnte() As Integer
        Return numeroAnte
    End Function
    Public Function getNumeroAnteConDK() As Integer
        Dim ris As Integer = 0
        For i As Integer = 1 To getNumeroAnte()
            If Not IsNothing(getAnta(i).getModoApertura()) AndAlso getAnta(i).getModoApertura().isAperturaConDK() Then
                ris += 1
            End If
        Next
        Return ris
    End Function
    Friend Function HasDeltaL() As Boolean
        If IsNothing(_dictDeltaAnte) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns 0 when no corrections are configured. Keys are 1-based.
    ''' </summary>
    Friend Function GetDetaL_by_AntaIndex(antaIndex As Integer) As Decimal
        If IsNothing(_dictDeltaAnte) Then Return 0
        Return _dictDeltaAnte(antaIndex)
    End Function
    Public Function getLuceParent() As Luce
        Return DirectCast(getParent(), Luce)
    End Function

    Private Property sezione As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SEZIONE))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_SEZIONE), value)
        End Set
    End Property
    Private Property spessore As Nullable(Of Decimal)
        Get
            Return getDataManager.getSerValoreNullableOfDEC(getDMPropertyName(PR_SPESSORE))
        End Get
        Set(value As Nullable(Of Decimal))
            getDataManager.setSerValoreDEC(getDMPropertyName(PR_SPESSORE), value)
        End Set
    End Property
    ''' <summary>
    ''' The section comes from this group's input, or from the window frame when unset.
    ''' </summary>
    Public Overrides Function getSezione() As Decimal
        Return getSezioneTelaio()
    End Function
    Friend Function getSezioneTelaio() As Decimal
        If sezione.HasValue Then Return sezione.Value

        Return getSerramento.getTelaio.getSezione()
    End Function
    ''' <summary>
    ''' The thickness is taken from the first sash.
    ''' </summary>
    Public Overrides Function getSpessore() As Decimal
        Return getAnta(1).getSpessore()
    End Function
    Friend Function getSpessoreTelaio_da_Input() As Decimal
        If spessore.HasValue Then Return spessore.Value
        Return getSerramento.getTelaio.getSpessoreAnte
    End Function

    ''' <summary>
    ''' aperturaAnte takes precedence over sistemaApertura. Each is used only when it splits into
    ''' exactly one entry per sash in listaAnte; otherwise the next source is tried, and Nothing is
    ''' returned when neither fits. antaIndex is 1-based.
    ''' </summary>
    Friend Function getModoApertura_by_AntaIndex(antaIndex As Integer) As SerramentoTYPE.TipoApertura
        'Modalità di apertura delle varie ante dichiarate nella distinta  
        'DEMO in Bilico tra un Array e un Dictionary (anta index, codice apertura)

        'Verifichiamo se ci sono le informazioni sul valore "Apertura Ante"
        Dim serIDApertura As String = Me.aperturaAnte

        Dim arrTipoApertura() As SerramentoTYPE.TipoApertura
        If Not String.IsNullOrEmpty(serIDApertura) Then
            'verifichiamo se l'informazione è applicabile.
            arrTipoApertura = getVettoreModoApertura(serIDApertura)
            If (Not IsNothing(arrTipoApertura)) AndAlso arrTipoApertura.Length = listaAnte.Count Then
                Return arrTipoApertura(antaIndex - 1)
            End If
        End If

        'Verifichiamo se ci sono le informazioni sul sistema di apertura
        serIDApertura = Me.sistemaApertura

        If Not String.IsNullOrEmpty(serIDApertura) Then
            'verifichiamo se l'informazione è applicabile.
            arrTipoApertura = getVettoreModoApertura(serIDApertura)
            If (Not IsNothing(arrTipoApertura)) AndAlso arrTipoApertura.Length = listaAnte.Count Then
                Return arrTipoApertura(antaIndex - 1)
            End If
        End If
        '
        'Non abbiamo informazioni: all'utilizzatore verrà richiesta l'imposizione della misura.

        Return Nothing

    End Function
    ''' <summary>
    ''' Splits the value on "-", one entry per sash, and returns Nothing when the entry count
    ''' differs from listaAnte.Count. Any options after the first "@" are cut off. Example:
    ''' "AM@H:1000-AF" gives "AM" and "AF".
    ''' </summary>
    Friend Function getVettoreModoApertura(strModoApertura As String) As SerramentoTYPE.TipoApertura()
        'Esempi di stringhe aperta da convertire in vettore di modi di apertura
        'Anta SX [AM AF] + Anta DX [AF AM]
        'Anta SX [AM AF] + Anta DX [Antina PF]
        'Anta SX [AM] + Anta CENT [AF] + Anta DX [AM]
        'Anta SX [AM]=> Caso in cui abbiamo colonne stondate
        'Anta DX [AM] => Caso in cui abbiamo colonne stondate
        If String.IsNullOrEmpty(strModoApertura) Then Return Nothing

        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()

        Dim arr As String() = strModoApertura.Split("-")
        'Verifichiamo se abbia elementi compatibile con il numero di ante
        If arr.Length <> listaAnte.Count Then Return Nothing
        'Il numero di elementi sono compatibili elaboriamoli
        Dim ris(arr.Length - 1) As SerramentoTYPE.TipoApertura
        For i As Integer = 0 To arr.Length - 1
            Dim strModoApertura_singola As String = arr(i)
            Dim posizionePrimaEslamativo As Integer = strModoApertura_singola.IndexOf(CARATTERE_OPZIONI_SPECIALI)
            ' Only an "@" after the first character starts options. An entry that begins with "@"
            ' is looked up whole.
            If posizionePrimaEslamativo > 0 Then
                strModoApertura_singola = strModoApertura_singola.Substring(0, posizionePrimaEslamativo)
            End If
            ris(i) = SerramentoTYPE.TipoApertura.getTipoApertura_by_Codice(strModoApertura_singola)
        Next
        Return ris
    End Function

    ''' <summary>
    ''' Unlike the opening mode, this does not fall back. A non-empty aperturaAnte is used even when
    ''' its entry count does not match, and Nothing is returned in that case.
    ''' </summary>
    Friend Function getOpzioniSpecialiApertura_by_AntaIndex(antaIndex As Integer) As Dictionary(Of String, String)
        Dim serIDApertura As String = Me.aperturaAnte
        If Not String.IsNullOrEmpty(serIDApertura) Then
            'verifichiamo se l'informazione è applicabile.
            Return getOpzioniSpecialiApertura_by_AntaIndex(serIDApertura, antaIndex)
        End If

        'Verifichiamo se ci sono le informazioni sul sistema di apertura
        serIDApertura = Me.sistemaApertura

        If Not String.IsNullOrEmpty(serIDApertura) Then
            'verifichiamo se l'informazione è applicabile.
            Return getOpzioniSpecialiApertura_by_AntaIndex(serIDApertura, antaIndex)
        End If
        '
        'Non abbiamo informazioni: all'utilizzatore verrà richiesta l'imposizione della misura.
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads "key:value" pairs after "@" in this sash's entry. Example: "AM@H:1000@L:DX" gives
    ''' H=1000 and L=DX. A pair with no ":" or more than one is skipped, and for a repeated key the
    ''' first value wins. Nothing is returned when the entry has no options.
    ''' </summary>
    Friend Function getOpzioniSpecialiApertura_by_AntaIndex(strModoApertura As String, antaIndex As Integer) As Dictionary(Of String, String)
        'Esempi di stringhe aperta da convertire in vettore di modi di apertura
        'Anta SX [AM AF] + Anta DX [AF AM]
        'Anta SX [AM AF] + Anta DX [Antina PF]
        'Anta SX [AM] + Anta CENT [AF] + Anta DX [AM]
        'Anta SX [AM]=> Caso in cui abbiamo colonne stondate
        'Anta DX [AM] => Caso in cui abbiamo colonne stondate

        SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()

        Dim arr As String() = strModoApertura.Split("-")
        'Verifichiamo se abbia elementi compatibile con il numero di ante
        If arr.Length <> listaAnte.Count Then Return Nothing
        'Il numero di elementi sono compatibili elaboriamoli
        Dim strModoApertura_singola As String = arr(antaIndex - 1)
        Dim posizionePrimaEslamativo As Integer = strModoApertura_singola.IndexOf(CARATTERE_OPZIONI_SPECIALI)

        If posizionePrimaEslamativo <= 0 Then Return Nothing

        'Abbiamo opzioni speciali.
        Dim strOpzioniSpeciali As String = strModoApertura_singola.Substring(posizionePrimaEslamativo)
        Dim diz As New Dictionary(Of String, String)

        If String.IsNullOrEmpty(strOpzioniSpeciali) Then Return diz


        'Ciclo per leggere le opzioni impostate
        Try
            Dim arrOpzioni() As String = strOpzioniSpeciali.Split(CARATTERE_OPZIONI_SPECIALI)
            For Each strChiaveEValore As String In arrOpzioni
                Dim arrChiaveEValore() As String = strChiaveEValore.Split(":")
                If arrChiaveEValore.Length = 2 Then
                    If Not diz.ContainsKey(arrChiaveEValore(0)) Then
                        diz.Add(arrChiaveEValore(0), arrChiaveEValore(1))
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        Return diz
    End Function

    ''' <summary>
    ''' With no override, the handle side follows the sash's opening mode, and Nothing is returned
    ''' when the mode is unknown. An override containing "-" gives Nothing. Any other override is
    ''' applied only when the mode itself defines a handle side.
    ''' </summary>
    Friend Function getLatoManiglia(anta As Anta) As SerramentoTYPE.LatoManiglia
        'Il lato maniglia nrmalmente si calcola da solo
        'Vogliamo gestire delle eccezzioni

        SerramentoTYPE.LatoManiglia.NOTE_LatoManiglia()

        Dim valoreLatoManigliaSeNonStandard As String = latoManiglia_SeNonStandard

        Dim ris As SerramentoTYPE.LatoManiglia

        If String.IsNullOrEmpty(valoreLatoManigliaSeNonStandard) Then
            'il lato maniglia è standard è determinato dal settore di apertura

            If IsNothing(anta.getModoApertura()) Then
                Return Nothing
            End If

            'Abbiamo definito il modo di apertura (battente, vasistas, pivotante, traslante
            'Determnaiamo il Lato maniglia
            ris = anta.getModoApertura().LatoManiglia
            Return ris
        End If

        'abbiamo un'eccezzione
        If valoreLatoManigliaSeNonStandard.Contains("-") Then Return Nothing

        If IsNothing(anta.getModoApertura().LatoManiglia) Then
            Return Nothing
        Else
            ris = SerramentoTYPE.LatoManiglia.getLatoManiglia_by_Codice(valoreLatoManigliaSeNonStandard)
            Return ris
        End If
    End Function

    ''' <summary>
    ''' An empty or unknown code falls back to a horizontal handle.
    ''' </summary>
    Public Function getTipoDisegnoManiglia(anta As Anta) As SerramentoTYPE.TipoDisegnoManiglia

        SerramentoTYPE.TipoDisegnoManiglia.NOTE_TipoDisegnoManiglia()

        Dim valoreTipoManiglia As String = getDataManager.getSerValoreSTR(getDMPropertyName(PR_TIPO_DIS_MAN))

        Dim ris As SerramentoTYPE.TipoDisegnoManiglia = Nothing

        If Not String.IsNullOrEmpty(valoreTipoManiglia) Then
            ris = SerramentoTYPE.TipoDisegnoManiglia.getTipoDisegnoManiglia_by_Codice(valoreTipoManiglia)
        End If


        If IsNothing(ris) OrElse String.IsNullOrEmpty(ris.codice) Then
            ris = SerramentoTYPE.TipoDisegnoManiglia.Maniglia_Orizzontale
        End If

        Return ris

    End Function

    ' ******************* - FINE - PROPRIETA' "LATO MANIGLIA" ******************
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)
        '********** RICHIESTA CON SPECIFICHE ITEM 'INFERIORI' 
        'senza discriminante
        If mc.hasPrimoIdentificativo Then
            Dim strIdentificativo_ToUpper As String = mc.getPrimoIdentificativoToUpper
            If strIdentificativo_ToUpper.StartsWith("getAnta(".ToUpper) Then
                applicaMC_getAntaN(mc)
                Exit Sub
            End If
            'Vediamo se il serItem è presente nella sequenza 
            'della misurazione, è il caso delle ante
            Dim si As SerItem = Me.getSubItemByID(strIdentificativo_ToUpper)
            If IsNothing(si) Then
                Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto & vbCrLf &
                                    "Impossibile riconoscere questo identificativo:" & strIdentificativo_ToUpper)
            End If
            Dim newMC As New MacroComandiConParser.MacroComando(mc.getComandoSenzaPrimoIdentificativo)
            si.applicaMC(newMC)
            Exit Sub
        End If

        Select Case mc.getCommandBeforeEquals_ToUpper
            Case "ID" : setID(mc.getValore)
            Case "BATTUTA" : battuta = CDec(mc.getValore)
            Case "BATTUTA_SX" : battuta_SX = CDec(mc.getValore)
            Case "BATTUTA_DX" : battuta_DX = CDec(mc.getValore)
            Case "BATTUTA_INF" : battuta_INF = CDec(mc.getValore)
            Case "BATTUTA_SUP" : battuta_SUP = CDec(mc.getValore)
            Case "BATTUTA_CENT" : battuta_CENT = CDec(mc.getValore)
            Case "BATTUTA_CENT_SEC" : battuta_CENT_SEC = CDec(mc.getValore)

            Case "ARIABAT_SX" : AriaBattuta_SX = CDec(mc.getValore)
            Case "ARIABAT_DX" : AriaBat_DX = CDec(mc.getValore)
            Case "ARIABAT_INF" : AriaBattuta_INF = CDec(mc.getValore)
            Case "ARIABAT_SUP" : AriaBattuta_SUP = CDec(mc.getValore)
            Case "ARIABAT_CENT" : AriaBattuta_CENT = CDec(mc.getValore)

            Case "ARIA_SOTTOPORTA" : aria_sottoporta = CDec(mc.getValore)

            ' This only stores the count. The sash list is resized later by getAnta or the
            ' coherence refresh.
            Case "NUMERO_ANTE" : applicaMC_setNumeroAnte(mc.getValore)
            Case "SEZIONE_TELAIO" : applicaMC_setSezioneTelaio(mc.getValore)
            Case "SPESSORE_TELAIO" : applicaMC_setSpessoreTelaio(mc.getValore)
            Case "SISTEMA_APERTURA" : applicaMC_setSistemaApertura(mc.getValore)
            Case "LATO_MANIGLIA" : applicaMC_setLatoManiglia_SeNonStandard(mc.getValore)

            Case "APERTURA_ANTE" : applicaMC_setAperturaAnte(mc.getValore)
            Case "ANTE_OMOGENEE" : applicaMC_setAnteOmogenee(mc.getValore)
            Case Else : Throw New Exception("Comando non riconosciuto in 'GruppoAnte.ApplicaMC()':" & mc.getComandoCompleto)
        End Select
    End Sub

    ''' <summary>
    ''' With several sashes, the parent border is cut vertically at the midpoints between
    ''' neighbouring sashes and one piece is returned. The first sash gets piece 0 of a single cut
    ''' and the last sash gets piece 1 of a single cut. A middle sash gets piece 1 of three.
    ''' Example: with three sashes, sash 2 is bounded by node(1,2) and node(2,3).
    ''' </summary>
    Friend Overrides Function getBordoOfSubItem_Rif_EsternoTelaio(subItem As SerItem) As Bordo
        'Estraiamo il bordo di uno specifico subItem tra quelli richiesti
        'L'estensione di ogni anta va dal punto di mezzo di ogni divisore ai punti di mezzo dei due divisori adiacenti.

        'Determnaiamo se esiste
        Dim antaIndex = CType(subItem, Anta).getAntaIndex

        If getNumeroAnte() = 1 Then
            Return MyBase.getBordoOfSubItem_Rif_EsternoTelaio(subItem)
        End If

        'Caso bi-anta o piu' ante

        'Inserimento lista con i comandi di suddivisione verticale

        Dim list As New List(Of GeneratoreElementiSerramento.comandoSuddivisioneInVerticale)
        Dim indexBordoRichiesto As Integer
        If antaIndex = 1 Then
            Dim cmdX As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.quotaBordoDX = getQuotaNodoCentrale(1, 2)
            cmdX.isPrimoElementoSX = True
            list.Add(cmdX)

            'Ultimo lato DX
            cmdX = New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.isUltimoElementoDX = True
            list.Add(cmdX)
            indexBordoRichiesto = 0

        ElseIf antaIndex = getNumeroAnte() Then
            Dim cmdX As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.quotaBordoDX = getQuotaNodoCentrale(getNumeroAnte() - 1, getNumeroAnte())
            cmdX.isPrimoElementoSX = True
            list.Add(cmdX)

            'Ultimo lato DX
            cmdX = New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.isUltimoElementoDX = True
            list.Add(cmdX)
            indexBordoRichiesto = 1
        Else
            Dim cmdX As New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.quotaBordoDX = getQuotaNodoCentrale(antaIndex - 1, antaIndex)
            cmdX.isPrimoElementoSX = True
            list.Add(cmdX)

            cmdX = New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.quotaBordoSX = getQuotaNodoCentrale(antaIndex - 1, antaIndex)
            cmdX.quotaBordoDX = getQuotaNodoCentrale(antaIndex, antaIndex + 1)
            list.Add(cmdX)

            cmdX = New GeneratoreElementiSerramento.comandoSuddivisioneInVerticale
            cmdX.quotaBordoSX = getQuotaNodoCentrale(antaIndex, antaIndex + 1)
            cmdX.isUltimoElementoDX = True
            list.Add(cmdX)
            indexBordoRichiesto = 1
        End If

        Dim OpzioneIgnoraConflitti As Boolean = subItem.getSerramento.bOpzioneIgnoraConflittiSuddivisioneDivisori
        Return GeneratoreElementiSerramento.suddividiPoligonoInVerticale_e_ImpostaBordi(getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me), list, OpzioneIgnoraConflitti)(indexBordoRichiesto)

    End Function

    ''' <summary>
    ''' Midpoint between the right edge of the left sash and the left edge of the right sash.
    ''' Example: XMax 600 and XMin 620 give 610.
    ''' </summary>
    Private Function getQuotaNodoCentrale(antaSX_index As Integer, antaDX_index As Integer) As Decimal
        'antaSX
        Dim XMax_AntaSX As Decimal = getAnta(antaSX_index).getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax

        Dim XMin_AntaDX As Decimal = getAnta(antaDX_index).getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin

        Return (XMax_AntaSX + XMin_AntaDX) / 2

    End Function

    Friend Overrides Function getMacroComandi() As String
        '***************************************************************************************************************************************************
        '             MACRO COMANDI - GESTIONE DATI SPECIFICI
        '***************************************************************************************************************************************************
        'Aggiungere un macrocomandi contestuale a diversi items

        Dim mcDaAggiungere As String
        Dim mc As New MacroComandi
        ' Written whenever the value read is not 0. An unset base overlap reads as 35, so it is
        ' emitted as BATTUTA=35 and becomes a stored value when the commands are replayed.
        If Not (battuta = 0) Then
            ' Values are written with the current culture's ToString, and applicaMC reads them
            ' back with CDec, which also uses the current culture. The text round-trips only under
            ' the same culture settings.
            mcDaAggiungere = getID() & ".BATTUTA=" & battuta.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If battuta_SX IsNot Nothing Then
            mcDaAggiungere = getID() & ".BATTUTA_SX=" & battuta_SX.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If battuta_DX IsNot Nothing Then
            mcDaAggiungere = getID() & ".BATTUTA_DX=" & battuta_DX.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If battuta_INF IsNot Nothing Then
            mcDaAggiungere = getID() & ".BATTUTA_INF=" & battuta_INF.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If battuta_SUP IsNot Nothing Then
            mcDaAggiungere = getID() & ".BATTUTA_SUP=" & battuta_SUP.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If battuta_CENT IsNot Nothing Then
            mcDaAggiungere = getID() & ".BATTUTA_CENT=" & battuta_CENT.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If battuta_CENT_SEC IsNot Nothing Then
            mcDaAggiungere = getID() & ".BATTUTA_CENT_SEC=" & battuta_CENT_SEC.ToString
            mc.addMC(mcDaAggiungere)
        End If


        If AriaBattuta_SX IsNot Nothing Then
            mcDaAggiungere = getID() & ".ARIABAT_SX=" & AriaBattuta_SX.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If AriaBat_DX IsNot Nothing Then
            mcDaAggiungere = getID() & ".ARIABAT_DX=" & AriaBat_DX.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If AriaBattuta_INF IsNot Nothing Then
            mcDaAggiungere = getID() & ".ARIABAT_INF=" & AriaBattuta_INF.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If AriaBattuta_SUP IsNot Nothing Then
            mcDaAggiungere = getID() & ".ARIABAT_SUP=" & AriaBattuta_SUP.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If AriaBattuta_CENT IsNot Nothing Then
            mcDaAggiungere = getID() & ".ARIABAT_CENT=" & AriaBattuta_CENT.ToString
            mc.addMC(mcDaAggiungere)
        End If

        If aria_sottoporta IsNot Nothing Then
            mcDaAggiungere = getID() & ".ARIA_SOTTOPORTA=" & aria_sottoporta.ToString
            mc.addMC(mcDaAggiungere)
        End If

        '***************************************************************************************************************************************************
        '             MACRO COMANDI - NUMERO ANTE E PARAMETRI STRUTTURALI
        '***************************************************************************************************************************************************
        If listaAnte.Count > 0 Then
            mcDaAggiungere = getID() & ".NUMERO_ANTE=" & getNumeroAnte()
            mc.addMC(mcDaAggiungere)
        End If
        If sezione IsNot Nothing Then
            mcDaAggiungere = getID() & ".SEZIONE_TELAIO=" & sezione.Value.ToString
            mc.addMC(mcDaAggiungere)
        End If
        If spessore IsNot Nothing Then
            mcDaAggiungere = getID() & ".SPESSORE_TELAIO=" & spessore.Value.ToString
            mc.addMC(mcDaAggiungere)
        End If

        If Not String.IsNullOrEmpty(sistemaApertura) Then
            mcDaAggiungere = getID() & ".SISTEMA_APERTURA=" & sistemaApertura
            mc.addMC(mcDaAggiungere)
        End If
        If Not String.IsNullOrEmpty(latoManiglia_SeNonStandard) Then
            mcDaAggiungere = getID() & ".LATO_MANIGLIA=" & latoManiglia_SeNonStandard
            mc.addMC(mcDaAggiungere)
        End If

        ' Always emitted, in normalised form, so an unset option is written as "S".
        mcDaAggiungere = getID() & ".ANTE_OMOGENEE=" & OpzioneAnteOmogenee
        mc.addMC(mcDaAggiungere)


        ' *********************************  GESTIONE DELLE ANTE

        If Not IsNothing(aperturaAnte) Then
            'il serDescriptor è presente

            Dim arr As SerramentoTYPE.TipoApertura() = getVettoreModoApertura(aperturaAnte)

            ' Emitted only when the value splits into one entry per sash.
            If Not IsNothing(arr) AndAlso arr.Length = listaAnte.Count Then
                mcDaAggiungere = getID() & ".APERTURA_ANTE=" & aperturaAnte
                mc.addMC(mcDaAggiungere)
            End If

        End If


        '
        ' ********** AGGIUNTA  DATI ANTE
        '
        If listaAnte.Count > 0 Then
            For Each anta As Anta In listaAnte
                mcDaAggiungere = getID() & ".getAnta(" & anta.getAntaIndex & ").ID=" & anta.getID
                mc.addMC(mcDaAggiungere)
                mc.addMC(anta.getMacroComandi)
            Next
        End If
        Return mc.getMacroComandi

    End Function

    ''' <summary>
    ''' Returns "" when there are no sashes. Otherwise the group values come first, then one block
    ''' per sash.
    ''' </summary>
    Public Function getComandiDDX(comandoParziale As String) As String

        Dim ddx As New ComandiDDX

        If listaAnte.Count <= 0 Then Return ""

        '***************************************************************************************************************************************************
        '             DDX - GESTIONE DATI SPECIFICI
        '***************************************************************************************************************************************************
        'Aggiungere un comando ddx contestuale a diversi items

        Dim ddxDaAggiungere As String

        'Numero ante o classificazione del serramento.

        ddxDaAggiungere = comandoParziale & "_OPEN_NBR=" & getNumeroAnte()
        ddx.addCDDX(ddxDaAggiungere)

        'Verifichiamo se è presente una formula altezza maniglia
        Dim CDDX_HRD As String = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_GetHRD_x_GruppoAnte(""" & getID() & """)")
        ' The handle-height, automatic-handle and related commands are added only when their
        ' expression yields text.
        If Not String.IsNullOrEmpty(CDDX_HRD) Then
            'Abbiamo il comando di altezza maniglia.
            ddxDaAggiungere = comandoParziale & "_HRD=" & CDDX_HRD
            ddx.addCDDX(ddxDaAggiungere)
        End If

        '***** MANIGLIE AUTOMATICHE

        Dim CDDX_MW As String = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_GetMW_x_GruppoAnte(""" & getID() & """)")
        If Not String.IsNullOrEmpty(CDDX_MW) Then
            ddxDaAggiungere = comandoParziale & "_MW=" & CDDX_MW
            ddx.addCDDX(ddxDaAggiungere)
        End If

        Dim CDDX_MWOPT As String = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_GetMWOPT_x_GruppoAnte(""" & getID() & """)")
        If Not String.IsNullOrEmpty(CDDX_MWOPT) Then
            ddxDaAggiungere = comandoParziale & "_MWOPT=" & CDDX_MWOPT
            ddx.addCDDX(ddxDaAggiungere)
        End If

        Dim CDDX_SIEG As String = getSerramento.getGestore.getDataManager.evaluateExpression("DDX_GetSIEG_x_GruppoAnte(""" & getID() & """)")
        If Not String.IsNullOrEmpty(CDDX_SIEG) Then
            ddxDaAggiungere = comandoParziale & "_SIEG=" & CDDX_SIEG
            ddx.addCDDX(ddxDaAggiungere)
        End If

        '
        ' ********** CODICI E MODI DI APERTURA ANTE
        '

        'Attenzione: le ante vengono scritte nell'ordine inverso.  ANTA 2 -> ante 1 ( le ante sono sempre rappresentate in ordine da sinistra a destra guardando dall'interno. Anche nel caso degli scuri)

        '
        ' ********** AGGIUNTA  DATI ANTE
        '

        If hasAperturaASpingere() Then
            'Dobbiamo invertire la lista delle ante.
            Dim anta As Anta
            Dim antaIndex = 0
            For i As Integer = getNumeroAnte() - 1 To 0 Step -1
                anta = listaAnte(i)
                antaIndex += 1
                ddx.addCDDX(anta.getComandiDDX(comandoParziale, antaIndex))
            Next
        Else
            'Possiamo mantenere listaAnte dall'inizio alla fine. Dall'indice 0 fino all'ultimo elemento.
            Dim anta As Anta
            Dim antaIndex = 0
            For i As Integer = 0 To getNumeroAnte() - 1
                anta = listaAnte(i)
                antaIndex += 1
                ddx.addCDDX(anta.getComandiDDX(comandoParziale, antaIndex))
            Next
        End If


        Return ddx.getComandiDDX

    End Function

    Friend Sub applicaMC_setNumeroAnte(valoreMC As String)
        Dim nAnte As Integer
        nAnte = CInt(valoreMC)
        numeroAnte = nAnte
    End Sub
    Friend Sub applicaMC_setSezioneTelaio(valoreMC As String)

        ' Empty or "NULL" clears the value. Otherwise CInt rounds halves to even using the current
        ' culture, e.g. "68.5" becomes 68.
        If String.IsNullOrEmpty(valoreMC) OrElse valoreMC.ToUpper = "NULL" Then
            sezione = Nothing
            Exit Sub
        End If

        Dim nSezione As Integer
        nSezione = CInt(valoreMC)
        sezione = nSezione
    End Sub
    Friend Sub applicaMC_setSpessoreTelaio(valoreMC As String)
        ' Same rules as the frame section.
        If String.IsNullOrEmpty(valoreMC) OrElse valoreMC.ToUpper = "NULL" Then
            spessore = Nothing
            Exit Sub
        End If

        Dim nSezione As Integer
        nSezione = CInt(valoreMC)
        spessore = nSezione
    End Sub
    Friend Sub applicaMC_setSistemaApertura(valoreMC As String)
        sistemaApertura = valoreMC
    End Sub
    Friend Sub applicaMC_setLatoManiglia_SeNonStandard(valoreMC As String)
        latoManiglia_SeNonStandard = valoreMC
    End Sub
    Friend Sub applicaMC_setAperturaAnte(valoreMC As String)
        aperturaAnte = valoreMC
    End Sub
    Friend Sub applicaMC_setAnteOmogenee(valoreMC As String)
        OpzioneAnteOmogenee = valoreMC
    End Sub


    ''' <summary>
    ''' Example: "GETANTA(2)" selects sash 2. The text after "(" with ")" trimmed must convert with
    ''' CInt.
    ''' </summary>
    Private Sub applicaMC_getAntaN(mc As MacroComandiConParser.MacroComando)
        Dim strIdentificativo_ToUpper As String = mc.getPrimoIdentificativoToUpper
        'Es.: "getAnta(1)"
        'Isolamento il numero dell'anta
        Dim s As String = strIdentificativo_ToUpper
        Dim index As Integer = s.IndexOf("(")
        Dim nAnta As Integer = CInt(s.Substring(index + 1).Trim(")"c))

        Dim anta As Anta = Me.getAnta(nAnta)
        'Elaboriamo specificamente il comando della formula.
        Dim strSubComando As String = mc.getComandoSenzaPrimoIdentificativo
        Dim newMC As New MacroComandiConParser.MacroComando(strSubComando)
        anta.applicaMC(newMC)
    End Sub
    ''' <summary>
    ''' index is 1-based. Asking for a sash beyond the count raises and stores the count, then grows
    ''' the list, so a read can change persisted data. Values below 1 are out of range for the list.
    ''' </summary>
    Public Function getAnta(index As Integer) As Anta
        If index > numeroAnte Then
            developer.AAA_DaSistemareSubito()
            numeroAnte = index
        End If
        VerificaCoerenzaListaAnte()
        If listaAnte.Count >= index Then Return listaAnte(index - 1)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the sash whose model this sash copies, or Nothing when it has none. The rules are as
    ''' follows. For "S", false and frame-fixed sashes get none, and the others copy the first sash
    ''' that is neither. For "AX", the last sash gets none and the rest copy sash 1. For "XA", sash
    ''' 1 gets none and the rest copy sash 2. For "XAX", the first and last sashes get none and the
    ''' rest copy sash 2. For "N", every sash gets none.
    ''' </summary>
    Friend Function getAntaDiRiferimento(AntaIndex As Integer) As Anta
        'restituisce l'anta di riferimento considerando che la modalità di omogeneizzazione delle ante va ripristinata.
        'Analisi della soluzione:
        'Le ante si dividono in 4 categorie
        '1) ante standard "S":     
        '            ante tutte identiche a DX, tra l'anta finta a DX e l'anta finta a SX 
        'Nella variante IgnoraAnteFinte e AperturaLuceFissaTelaio non si considerano (pensiamo al caso di scuri alla padovana a DX e uno scuro "a tutto vetro" a SX
        '
        ' "L'anta standard o di riferimento è la PRIMA RILEVATA (in ordine crescente di numerazione) con qualsiasi apertura eccetto antina finta o fissa al telaio"
        '
        '2) ante fisse "SL":
        '            tutte le ante non richieste come di riferimento anche se la gestione è S
        '3) ante sono un riporto a X rispetto a S
        '3) ante sono un riporto a XA rispetto a S
        '4) ante sono un riporto a XAX rispetto a S


        'NOTE_ModelliStrutturaAnte
        'L'apertura ante senza riporto è oggetto delle specifiche, la gestione dei riporti è una modifica successiva.
        '
        NOTE_ScuriAllaPadovana()

        Dim IndexAntaDiRiferimento As Integer = 0

        If OpzioneAnteOmogenee = "S" Then
            'caso ante tutte uguali.

            Select Case getAnta(AntaIndex).getModoApertura

                Case SerramentoTYPE.TipoApertura.AperturaAntaFINTA, SerramentoTYPE.TipoApertura.AperturaLuceFissaTelaio
                    'Caso delle antefinte: NON SONO DA CONSIDERARE
                    Return Nothing
                Case Else
                    ''Caso delle ante standard
                    'Calcolo l'anta standard che corrisponde a quella sotto osservazione
                    For i As Integer = 1 To getNumeroAnte
                        Select Case getAnta(i).getModoApertura
                            Case SerramentoTYPE.TipoApertura.AperturaAntaFINTA, SerramentoTYPE.TipoApertura.AperturaLuceFissaTelaio
                                'Caso delle antefinte: NON SONO DA CONSIDERARE
                            Case Else
                                'Caso delle ante standard, la prima è la STANDARD.
                                IndexAntaDiRiferimento = i
                                Exit For
                        End Select
                    Next

            End Select

            'Nel caso di ante standard sotto soglia numerica o in caso di assenza "AperturaAntaFINTA o LuceFissa" cadiamo qui.

        ElseIf OpzioneAnteOmogenee = OPT_ANTE_OMOGENEEE__SPECIALI_AX Then
            If AntaIndex = getNumeroAnte() Then
                IndexAntaDiRiferimento = 0
            Else
                '"AX" =  Le ante speciale sono a DX del serramento è l'anta centrale
                IndexAntaDiRiferimento = 1
            End If

        ElseIf OpzioneAnteOmogenee = OPT_ANTE_OMOGENEEE__SPECIALI_XA Then

            If AntaIndex = 1 Then
                IndexAntaDiRiferimento = 0
            Else
                'XA = le ante speciali sono tutte rispetto all'anta a DX 
                IndexAntaDiRiferimento = 2
            End If

        ElseIf OpzioneAnteOmogenee = OPT_ANTE_OMOGENEEE__SPECIALI_XAX Then
            If AntaIndex = 1 Or AntaIndex = getNumeroAnte() Then
                IndexAntaDiRiferimento = 0
            Else
                'XA = le ante speciale sono tutte rispetto all'anta a DX 
                IndexAntaDiRiferimento = 2
            End If


        Else
            'NO = caso delle ante tutte diverse: se non sono di riferimento si prende l'anta SX come riferimento
            IndexAntaDiRiferimento = 0
        End If


        ' A reference beyond the count falls back to sash 1. Example: "XA" on a single sash asks
        ' for sash 2 and gets 1.
        If IndexAntaDiRiferimento > getNumeroAnte() Then
            'ANTA SOPRA SOGLIA
            'Anta SOPRA soglia 1 anta 
            IndexAntaDiRiferimento = 1
        End If

        ' A sash never refers to itself. Example: with "XA" and three sashes, sash 2 gets Nothing
        ' and sash 3 gets sash 2.
        If IndexAntaDiRiferimento = AntaIndex Then
            'L'anta richiesta è quella di riferimento!
            IndexAntaDiRiferimento = 0
        End If

        If IndexAntaDiRiferimento >= 1 Then
            Return getAnta(IndexAntaDiRiferimento)
        End If

        'NO ANTA di riferimento
        Return Nothing

    End Function

    ''' <summary>
    ''' Exactly the sashes that the special models leave without a reference: the last sash for
    ''' "AX", the first for "XA", and both ends for "XAX". Always False for "S" and "N".
    ''' </summary>
    Public Function isAntaConModelloSpeciale(AntaIndex As Integer) As Boolean
        'restituisce TRUE se l'anta ha un modello speciale con ante simulate !
        'Analisi della soluzione:
        'Le ante si dividono in 4 categorie
        '1) ante standard "S":     
        '            ante tutte identiche a DX, tra l'anta finta a DX e l'anta finta a SX 
        'Nella variante IgnoraAnteFinte e AperturaLuceFissaTelaio non si considerano (pensiamo al caso di scuri alla padovana a DX e uno scuro "a tutto vetro" a SX
        '
        ' "L'anta standard o di riferimento è la PRIMA RILEVATA (in ordine crescente di numerazione) con qualsiasi apertura eccetto antina finta o fissa al telaio"
        '
        '2) ante fisse "SL":
        '            tutte le ante non richieste come di riferimento anche se la gestione è S
        '3) ante sono un riporto a X rispetto a S
        '3) ante sono un riporto a XA rispetto a S
        '4) ante sono un riporto a XAX rispetto a S


        'NOTE_ModelliStrutturaAnte
        'L'apertura ante senza riporto è oggetto delle specifiche, la gestione dei riporti è una modifica successiva.
        '
        NOTE_ScuriAllaPadovana()

        If OpzioneAnteOmogenee = "S" Then
            Return False
        ElseIf OpzioneAnteOmogenee = OPT_ANTE_OMOGENEEE__SPECIALI_AX Then
            If AntaIndex = getNumeroAnte() Then
                'l'anta sotto osservazione è quella considerata come speciale
                Return True
            Else
                Return False
            End If
        ElseIf OpzioneAnteOmogenee = OPT_ANTE_OMOGENEEE__SPECIALI_XA Then
            If AntaIndex = 1 Then
                'L'anta sotto osservazione è quella considerata come speciale
                Return True
            Else
                Return False
            End If
        ElseIf OpzioneAnteOmogenee = OPT_ANTE_OMOGENEEE__SPECIALI_XAX Then
            If AntaIndex = 1 Or AntaIndex = getNumeroAnte() Then
                'L'anta sotto osservazione è quella considerata come speciale
                Return True
            Else
                Return False
            End If
        Else
            'Tutte le ante sono "different tra loro"
            Return False
        End If


    End Function

    Public Overrides Function getColore() As String
        Return getParent.getColore()
    End Function


    Public Overrides Function getParentTelaio() As Telaio
        Return getParent.getParentTelaio
    End Function

    Public Overrides Function getInfo() As String
        Dim ris As String = ""

        For Each anta As Anta In listaAnte
            ris = ris & anta.getInfo & vbCrLf
        Next

        Return ris

    End Function


    ''' <summary>
    ''' Checks each sash against the hardware sheet and keeps the result for
    ''' getLastVerificaFerramentaResult. An option text containing "ERR", in any case, turns an
    ''' exceeded limit into a blocking error; otherwise it is only a warning.
    ''' </summary>
    Public Function VerificaFerramenta(optCtrlPeso As String, optCtrlDimensioni As String) As GruppoAnte.VerificaFerramentaResult
        'opzione: ritorno l'oggetto con l'elenco delle ante e descrizione della verifica

        Dim res As New GruppoAnte.VerificaFerramentaResult

        Dim strMaxPeso As String = getDataManager.getTabledData_Parametro(getDMPropertyName(PR_SCHEDA_CTRLFER), PAR_PESO_MAX)
        Dim maxPeso As Decimal
        Dim poligono As List(Of System.Drawing.Point)
        Dim VerificaPeso As Boolean
        Dim VerificaDimensioni As Boolean

        ' PESO_MAX encodes the state of the weight check. Empty gives 0, which disables the check.
        ' Text that CDec cannot parse gives -1, which is reported as a sheet configuration error.
        If Not String.IsNullOrEmpty(strMaxPeso) Then

            Try
                maxPeso = CDec(strMaxPeso)
            Catch ex As Exception
                maxPeso = -1
            End Try
        Else
            maxPeso = 0
        End If
        res.PesoMaxFerramenta = maxPeso


        Try
            poligono = getDataManager.getTabledData_PolygonFromParameter(getDMPropertyName(PR_SCHEDA_CTRLFER), PAR_POLIGONO)
            ' A polygon with fewer than 3 points, or one that fails to load, disables the size
            ' check.
            If Not IsNothing(poligono) AndAlso poligono.Count < 3 Then poligono = Nothing
        Catch ex As Exception
            poligono = Nothing
        End Try
        res.PoligonoFerramenta = poligono

        'opzione: ERR = se deve essere generato un errore bloccante
        VerificaPeso = False 'default
        If Not String.IsNullOrEmpty(optCtrlPeso) Then
            If optCtrlPeso.ToUpper.Contains("ERR") Then VerificaPeso = True
        End If

        VerificaDimensioni = False 'default
        If Not String.IsNullOrEmpty(optCtrlDimensioni) Then
            If optCtrlDimensioni.ToUpper.Contains("ERR") Then VerificaDimensioni = True
        End If

        For index As Integer = 1 To getNumeroAnte()

            Dim datiAnte As New GruppoAnte.VerificaFerramentaResult.DatiAnta
            Dim ant As Anta = getAnta(index)
            Dim ret As String = ""

            datiAnte.AntaIndex = index

            Dim peso As Decimal = ant.getPeso

            datiAnte.PesoAnta = peso

            ' The weight verdicts are checked in priority order: sheet error, then zero sash
            ' weight, then check disabled, then over the limit.
            If maxPeso = -1 Then
                'caso con errore generico
                datiAnte.EsitoVerificaPeso = GruppoAnte.VerificaFerramentaResult.EsitoEnum.VerificaNonAbilitata
                ret = "Impossibile verificare il peso dell'anta a causa di un errore nella configurazione della scheda ferramenta."
            ElseIf peso = 0 Then
                'caso di eccezzione
                datiAnte.EsitoVerificaPeso = GruppoAnte.VerificaFerramentaResult.EsitoEnum.VerificaNonAbilitata
                ret = "Impossibile verificare il peso dell'anta a causa di un errore nella configurazione del serramento."
            ElseIf maxPeso = 0 Then
                'caso di verifica non attivata
                datiAnte.EsitoVerificaPeso = GruppoAnte.VerificaFerramentaResult.EsitoEnum.VerificaNonAbilitata
            ElseIf peso > maxPeso Then

                If VerificaPeso Then
                    datiAnte.EsitoVerificaPeso = GruppoAnte.VerificaFerramentaResult.EsitoEnum.ErroreBloccante
                    ret = "#ERRORE: "
                Else
                    datiAnte.EsitoVerificaPeso = GruppoAnte.VerificaFerramentaResult.EsitoEnum.AvvisoAnomalia
                    ret = "#AVVISO: "
                End If
                ' Weights are shown with at most one decimal, e.g. 52.46 becomes "52.5".
                ret = ret & " anta " & index.ToString & " pesa " & peso.ToString("0.#") & " kg e supera il peso massimo di " & maxPeso.ToString("0.#") & " kg!"
            Else
                datiAnte.EsitoVerificaPeso = GruppoAnte.VerificaFerramentaResult.EsitoEnum.FerramentaIdonea
            End If

            ' Without a hardware-channel border, L, H and the size verdict keep their defaults,
            ' and VerificaNonAbilitata is 0.
            If Not IsNothing(ant.bordoCanalinaFerramenta) Then
                Dim L As Decimal = ant.bordoCanalinaFerramenta.getLmax
                Dim H As Decimal = ant.bordoCanalinaFerramenta.getHMax

                datiAnte.L = L
                datiAnte.H = H

                If IsNothing(poligono) Then
                    datiAnte.EsitoVerificaDimensioni = GruppoAnte.VerificaFerramentaResult.EsitoEnum.VerificaNonAbilitata
                Else
                    ' L and H are rounded to whole numbers by CInt before the polygon test,
                    ' because System.Drawing.Point holds integers. CInt rounds halves to even,
                    ' e.g. 1200.5 becomes 1200.
                    If Not SOLVODORUtilityGeometria.PointInPolygon(poligono, New System.Drawing.Point(CInt(L), CInt(H))) Then
                        ' When both checks fail, the size message follows the weight message on a
                        ' new line.
                        If Not String.IsNullOrEmpty(ret) Then ret = ret & vbCrLf
                        If VerificaDimensioni Then
                            datiAnte.EsitoVerificaDimensioni = GruppoAnte.VerificaFerramentaResult.EsitoEnum.ErroreBloccante
                            ret = ret & "#ERRORE: "
                        Else
                            datiAnte.EsitoVerificaDimensioni = GruppoAnte.VerificaFerramentaResult.EsitoEnum.AvvisoAnomalia
                            ret = ret & "#AVVISO: "
                        End If
                        ret = ret & " anta " & index.ToString & " supera i limiti dimensionali definiti dalla scheda controllo della ferramenta!"
                    Else
                        datiAnte.EsitoVerificaDimensioni = GruppoAnte.VerificaFerramentaResult.EsitoEnum.FerramentaIdonea
                    End If
                End If


            End If


            datiAnte.Msg = ret

            res.DatiAnte.Add(datiAnte)

        Next

        ' Replaced on every call; it is never merged with earlier results.
        _lastVerificaFerramentaResult = res

        Return res

    End Function
    Private _lastVerificaFerramentaResult As GruppoAnte.VerificaFerramentaResult
    Public Function getLastVerificaFerramentaResult() As GruppoAnte.VerificaFerramentaResult
        Return _lastVerificaFerramentaResult
    End Function

    ''' <summary>
    ''' Result of VerificaFerramenta: the limits read from the sheet, plus one DatiAnta per sash in
    ''' index order.
    ''' </summary>
    Public Class VerificaFerramentaResult

        Public Property PesoMaxFerramenta As Decimal
        Public Property PoligonoFerramenta As List(Of System.Drawing.Point)
        Public Property DatiAnte As New List(Of GruppoAnte.VerificaFerramentaResult.DatiAnta)

        ''' <summary>
        ''' 0 is the default, so an unset verdict reads as "check not enabled".
        ''' </summary>
        Public Enum EsitoEnum

            VerificaNonAbilitata = 0
            FerramentaIdonea = 1
            AvvisoAnomalia = 2
            ErroreBloccante = 3

        End Enum

        ''' <summary>
        ''' Result for one sash. L and H are set only when the sash has a hardware-channel border.
        ''' </summary>
        Public Class DatiAnta
            'Descrive lo specifico risultato della verifica della ferramenta per l'anta
            Public Property AntaIndex As Integer
            Public Property PesoAnta As Decimal
            Public Property EsitoVerificaPeso As GruppoAnte.VerificaFerramentaResult.EsitoEnum
            Public Property EsitoVerificaDimensioni As GruppoAnte.VerificaFerramentaResult.EsitoEnum
            Public Property L As Decimal
            Public Property H As Decimal
            Public Property Msg As String
        End Class

    End Class

    ''' <summary>
    ''' Probes the midpoint of the bottom edge of this group's outer border. It returns the first
    ''' side-by-side element or divider of the same structure that contains the point, or Nothing.
    ''' </summary>
    Public Function getTraversoSottostante() As SerItem
        'Ipotesi #0:
        'ogni traverso non è suddivisibile con più elementi verticali e non può essere diviso con elementi traversi.
        'Verso la fine del processo di estrazione questa regola non è più rispettata


        'Ipotesi#1 stiamo trattando solo Affiancati e divisori verticali
        'Data limitazione della lista
        'Ottenere un baricentro x, y1  (estremo y basso)

        '              ____________
        '      x ---X _|       o    |
        '           |              |_____
        '           |_____o  O _________ |
        '                    | x,y1     |
        '                    |_____x____| 
        'ogni traverso non è suddivisibile con più elementi verticali e non può essere diviso con elementi traversi.
        '

        Dim ext As Estremi = getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
        Dim punto As New myPoint
        punto.X = (ext.XMax + ext.XMin) / 2
        punto.Y = ext.YMin

        For Each subItem As SerItem In getParentTelaio.getListaSubItemsDellaStessaStruttura(TipoDiEsplorazioneDellaStruttura.EsploraFinoA_GruppoAnte_Incluso)
            If TypeOf subItem Is Affiancato OrElse TypeOf subItem Is Divisore Then
                If isPuntoNelBordo(punto, subItem.getBordoEsterno) Then
                    Return subItem
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The overlap is 0 when the code is empty or has no matching parameter.
    ''' </summary>
    Friend Class NodoVerticale
        Friend CodiceNodo As String
        Friend Battuta As Decimal
    End Class

    ''' <summary>
    ''' Sums one trapezoid per pair of neighbouring sashes. The height is the mean of the two
    ''' divider side lengths, and the width runs from the left divider's XMin to the right divider's
    ''' XMax. The division by 1,000,000 gives the _MQ value. Example: sides of 1000 and 1000 with a
    ''' width of 80 give (2000 * 80 / 2) / 1,000,000 = 0.08.
    ''' </summary>
    Friend Function getAreaNodiCentrali_MQ() As Decimal
        'Calcolo la superficie dei Nodi centrali

        '       | 1    | 2      |3       |
        '       |      |        |        |
        'Nodo  |      Nodo     Nodo     |
        '  1   |      |        |        | ______
        '      |      |        |        | DY1
        '      |      |        |        | _______
        '      |      |        |        | DY2
        '______|______|________|________| _______
        '      | DX1  |  DX2   |        |
        '----------------------------------------
        '
        '

        Dim ris As Decimal = 0

        For anta_DX_index As Integer = 2 To numeroAnte
            Dim anta_SX_index As Integer = anta_DX_index - 1

            Dim AntaSX As Anta = getAnta(anta_SX_index)
            Dim AntaDX As Anta = getAnta(anta_DX_index)

            ' Returning Nothing from a Decimal function gives 0, so one missing sash or divider
            ' drops the whole sum, including pairs already added.
            If IsNothing(AntaSX) OrElse IsNothing(AntaDX) Then
                'Non ci sono i nodi tra le ante
                Return Nothing

            End If

            'Gruppo di ante collegate (Definisco le caratteristiche del Nodo)
            Dim divisoreDX As Affiancato = AntaSX.getTelaio.getAffiancato_by_Pos("DX")
            Dim divsioreSX As Affiancato = AntaDX.getTelaio.getAffiancato_by_Pos("SX")

            If IsNothing(divisoreDX) OrElse IsNothing(divsioreSX) Then
                'Non ci sono i nodi tra le ante
                Return Nothing
            End If

            '______________  CALCOLO SUPERFICI NODI

            'DY1
            Dim DY1 As Decimal = divisoreDX.getBordoEsterno.getLungezzaDelLato("SX")
            Dim DY2 As Decimal = divsioreSX.getBordoEsterno.getLungezzaDelLato("DX")
            Dim Xmin As Decimal = divisoreDX.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin.Value
            Dim varXNodo As Decimal = divsioreSX.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax.Value - Xmin

            'Area Nodo [MQ]
            Dim AreaNodo_MQ As Decimal = (DY1 + DY2) * varXNodo / 2 / 1000000

            ris += AreaNodo_MQ
        Next

        Return ris

    End Function


End Class
