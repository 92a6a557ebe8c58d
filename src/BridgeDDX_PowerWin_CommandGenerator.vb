''' <summary>
''' Converts a window structure (StrutturaSerramento) into a text command for an external design
''' program: a list of named sections, each holding ordered name/value pairs, written as nested
''' braces such as {{"GENERALE",{{"Configurazione","..."}}},...}. getDDXCommands_x_PowerWinAPI
''' stores the structure and its helpers in fields and maps the main frame to "TELAIO". It then
''' appends sections in a fixed order: general data, frame and joints, frame divisions, sash groups
''' with their sashes, threshold, profiles and project info. CommandStringBuilder_ForAPI flattens
''' the collected DDX_DefinizioneDelSerramento into the string. StrutturaSerramento_ConInfoDDX
''' records which item ID became which section name, and later builders read those names back, so
''' each mapping must be registered before the sections that use it. getComandiDDX_x_FileLOG builds
''' a separate key=value list and reads the bridge created by a previous generation run.
''' </summary>
Public Class BridgeDDX_PowerWin_CommandGenerator

    Private DEV_MODE As Boolean = True

    ''' <summary>
    ''' Structure being converted. It is replaced at the start of each generation run and read by
    ''' every section builder, directly and through getDataManager.
    ''' </summary>
    Private _Serramento As StrutturaSerramento

    ''' <summary>
    ''' Recreated on each run. It collects the item-ID to section-name pairs that later builders
    ''' look up through getDdxID_x_SerItem, and that are handed back to the caller in the result.
    ''' </summary>
    Private _StrutturaSerramento_ConInfoDDX As StrutturaSerramento_ConInfoDDX
    ''' <summary>
    ''' Site position and quantity passed by the caller. They are read only when the PRJINFO section
    ''' is written, where the position becomes the Commessa value.
    ''' </summary>
    Private _posizioneInCantiere As String
    ''' <summary>
    ''' When True, the serializer inserts CRLF breaks between sections and between properties. It
    ''' changes layout only. The value is copied into the builder at the end of the run, so it must
    ''' be set before calling the generation method.
    ''' </summary>
    Private _OpzioneGeneraTestoLeggibile As Boolean = False
    Private _qta As Integer

    ''' <summary>
    ''' Created per run from the structure. It supplies configuration, hardware, material, profile
    ''' and customer values. getComandiDDX_x_FileLOG also reads this field, so that method needs a
    ''' previous generation run on the same instance, otherwise the field is Nothing.
    ''' </summary>
    Private _BridgeDDX As BridgeDDX
    ''' <summary>
    ''' Ordered section list for the current run. The order in which sections are added here is
    ''' exactly their order in the output string.
    ''' </summary>
    Private _DDX_Definition As DDX_DefinizioneDelSerramento

#Region "Costanti"

    ''' <summary>
    ''' Side keys passed to getLato_by_NomeIndice, getAffiancato_by_Pos and getSezioneLatoDelTelaio.
    ''' They are also appended to property names, so SX gives SezSX in a frame section and
    ''' TEL_MURO_SX in PROFILE.
    ''' </summary>
    Private Const POSIZIONE_SX As String = "SX"
    Private Const POSIZIONE_SUP As String = "SUP"
    Private Const POSIZIONE_DX As String = "DX"
    Private Const POSIZIONE_INF As String = "INF"

#End Region

#Region "Modifiche e Note degli Sviluppatori"

    ''' <summary>
    ''' Holds only example command strings as comments; its body runs no statements.
    ''' </summary>
    Private Sub NOTE_GenerazioneStringheDiEsempio()
        '=========================================================================================================================
        'ID GIRD->: 2196 3425282
        '=========================================================================================================================
        '‰{{"GENERALE",{{"Configurazione","13_VENT_E9_ACUSTIC"},{"SetMateriali","1_ABETE"},{"Gruppi ante","0200000"},{"Riempimento","102"},{"Tipologia","0"}}},{"ANTA1",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","101"},{"Riempimento","12"}}},{"ANTA2",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","5"},{"Verso","2"},{"Riempimento","12"}}},{"GRPANTE1",{{"Type","0"},{"StessaLuce","0"}}},{"ANTA1_MONTANTINO1",{{"FreeRgn","2"},{"MainType","0"},{"Direzione","0"},{"SubType","0"},{"Riportato","0"},{"Gruppo","0"},{"Grid","0"},{"LuceGlob","0"},{"NextTo","0"},{"GiParamDx","24"},{"GiParamSx","24"},{"Numero","1"},{"Riferimento","0"},{"Sezione","80.000000"},{"Angolo","0"},{"Distanza","0.000000abs"},{"CopyTrav","0"}}},{"ANTA2_MONTANTINO1",{{"FreeRgn","2"},{"MainType","0"},{"Direzione","0"},{"SubType","0"},{"Riportato","0"},{"Gruppo","0"},{"Grid","0"},{"LuceGlob","0"},{"NextTo","0"},{"GiParamDx","24"},{"GiParamSx","24"},{"Numero","1"},{"Riferimento","0"},{"Sezione","80.000000"},{"Angolo","0"},{"Distanza","0.000000abs"},{"CopyTrav","0"}}},{"TELAIO_MONTANTINO1",{{"FreeRgn","1"},{"MainType","0"},{"Direzione","0"},{"SubType","0"},{"Riportato","0"},{"Gruppo","0"},{"Grid","0"},{"LuceGlob","0"},{"NextTo","0"},{"GiParamDx","24"},{"GiParamSx","24"},{"Numero","1"},{"Riferimento","0"},{"Sezione","80.000000"},{"Angolo","0"},{"Distanza","360.000000abs"},{"CopyTrav","0"}}},{"TELAIO_MONTANTINO1",{{"FreeRgn","1"},{"MainType","0"},{"Direzione","0"},{"SubType","0"},{"Riportato","0"},{"Gruppo","0"},{"Grid","0"},{"LuceGlob","0"},{"NextTo","0"},{"GiParamDx","24"},{"GiParamSx","24"},{"Numero","1"},{"Riferimento","1"},{"Sezione","80.000000"},{"Angolo","0"},{"Distanza","500.000000abs"},{"CopyTrav","0"}}},{"TELAIO",{{"Altezza","2000"},{"AltezzaSx","2000"},{"AltezzaDx","2000"},{"Larghezza","1400"},{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"}}},{"PRJINFO",{{"Quantita","1"},{"Cliente","Falegnameria Esempio"},{"Commessa"," A"}}}}‰

        'RINOMINARE SOTTO AL "TELAIO" LA LUCE COME ANTA...?
        '{{"TELAIO_GIUNZIONI",{{"Inferiore Destra","0"},{"Inferiore Sinistra","0"},{"Superiore Destra","0"},{"Superiore Sinistra","0"},{"Profilo Inferiore Dx","1"},{"Profilo Inferiore Sx","1"},{"Profilo Superiore Dx","1"},{"Profilo Superiore Sx","1"},{"JunParInfDx","32"},{"JunParInfSx","32"},{"JunParSupDx","44"},{"JunParSupSx","44"}}},{"TELAIO",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"TagliAllineati","0"},{"Split","0000"},{"CorrettivoSup","0"},{"CorrettivoInf","0"},{"CorrettivoSx","0"},{"CorrettivoDx","0"},{"Speciale","0"},{"Speciale1","0"},{"Fuori squadra","0"},{"Altezza","1200"},{"AltezzaSx","1200"},{"AltezzaDx","1200"},{"Larghezza","1000"},{"Raggio","0"},{"Corda","0"},{"CordaInf","0"},{"CordaSx","0"},{"CordaDx","0"},{"Extra","0"},{"LenSx","0"},{"LenDx","0"}}},{"MONTANTINO",{{"FreeRgn","2"},{"MainType","0"},{"Direzione","0"},{"SubType","0"},{"Riportato","0"},{"Gruppo","0"},{"Grid","0"},{"LuceGlob","0"},{"NextTo","0"},{"TipoGiunzione","0"},{"GiParamDx","24"},{"GiParamSx","24"},{"Numero","1"},{"Riferimento","0"},{"Sezione","102 "},{"Angolo","0"},{"Distanza","50.000000"},{"CopyTrav","0"}}},{"ZOCCOLETTI",{{"FreeRgn","1"},{"MainType","4"},{"Direzione","4"},{"Numero","3"},{"Sezione","50 50 50"}}},{"PROFILE",{{"TEL_MURO","014"},{"TEL_MURO_INF","015"},{"TEL_MURO_SUP","-------------"},{"TEL_MURO_SX","-------------"},{"TEL_MURO_DX","-------------"},{"TEL_TEL","-------------"},{"TEL_ANT","009"},{"TEL_ANT_INF","010"},{"TEL_ANT_SUP","-------------"},{"TEL_ANT_MB","-------------"},{"TEL_ANT_MR","-------------"},{"TEL_V","066"},{"TEL_V_INF","-------------"},{"TEL_P","-------------"},{"TEL_P_INF","-------------"},{"TEL_B","-------------"},{"TEL_B_INF","-------------"},{"TEL_ZOC","-------------"},{"TEL_AFF","-------------"},{"ANT_NODE","-------------"},{"ANT_NODE_P","-------------"},{"ANT_NODE_UL","-------------"},{"ANT_V","049"},{"ANT_V_INF","-------------"},{"ANT_P","-------------"},{"ANT_P_INF","-------------"},{"ANT_B","-------------"},{"ANT_B_INF","-------------"},{"ANT_ZOC","049"},{"ANT_AFF","-------------"},{"ANT_MOADDEXT","-------------"},{"SOGLIA","SOGLIA_VENTURA_EVO"},{"TEL_COR","-------------"},{"ANT_COR","-------------"},{"SCU_PAN_I","-------------"},{"SCU_PAN_E","-------------"},{"ANT_INC_V_I","-------------"},{"ANT_INC_V_E","-------------"},{"ANT_INC_FV_I","-------------"},{"ANT_INC_FV_E","-------------"},{"ANT_INC_B_I","-------------"},{"ANT_INC_B_E","-------------"},{"ANT_INC_FU_I","-------------"},{"ANT_INC_FU_E","-------------"},{"VETRO","-------------"},{"PANNELLO","-------------"},{"BUGNA","-------------"},{"BUGNA_MB","-------------"},{"PER_MONT","-------------"},{"PER_TRAV_S","-------------"},{"PER_TRAV_S_NRM","-------------"},{"PER_TRAV_S_LMB","-------------"},{"PER_TRAV_S_DBL","-------------"},{"PER_TRAV_I","-------------"},{"PER_TRAV_I_NRM","-------------"},{"PER_TRAV_I_LMB","-------------"},{"PER_TRAV_I_DBL","-------------"},{"GOCC_ANTA","-------------"},{"TEL_AFF_EXT","-------------"},{"ANT_AFF_EXT","-------------"}}},{"PRJINFO",{{"Quantita","1"},{"CostoML","0"},{"Cliente",""},{"Commessa",""},{"Note",""},{"BMP1",""},{"BMP2",""},{"GlassType",""}}}}

        'ESEMPI AL LINK:
        ' https://www.cad98.it/forum/index.php?threads/task-di-stampa-nel-formato-xxx.18865/page-5

    End Sub

    ''' <summary>
    ''' Empty marker method: the calls to it from the filling and sash builders have no effect at
    ''' run time.
    ''' </summary>
    Private Sub NOTE_Gestione_Vetri_e_Pannelli()
    End Sub

    Private Shared Sub NOTE_TelaioFissoProfiloAnta()
    End Sub

#End Region

#Region "Costanti per la sintassi dei Comandi DDX da passare a PowerWin"

    Private Shared Sub NOTE_SintassiDeiComandiDaPassare()
        'ESEMPIO STRINGA API + FILE LOG:
        '%API_DATA%;"{"GENERALE",{{"Configurazione","11_VENT_E9"},{"HardwareCfgExtra","AGILE_ADJ"},{"SetMateriali","STD"},{"FinInt","REX_LEGNO"},{"FinExt","REX_METAL"},{"Gruppi ante","01033000"}}},{"TELAIO_GIUNZIONI",{{"Profilo Inferiore Dx","1"},{"Profilo Inferiore Sx","1"},{"Profilo Superiore Dx","1"},{"Profilo Superiore Sx","1"}}},{"TELAIO",{{"Altezza","900"},{"AltezzaSx","900"},{"AltezzaDx","900"},{"Larghezza","2000"},{"Raggio","0"},{"Corda","0"},{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"}}},{"ANTA1",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","8"},{"Verso","1"},{"Larghezza","300"}}},{"ANTA2",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","8"},{"Verso","1"},{"Larghezza","300"}}},{"ANTA3",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","8"},{"Verso","1"},{"Larghezza","200"}}},{"ANTA4",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","8"},{"Verso","1"},{"Larghezza","200"}}},{"ANTA5",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","8"},{"Verso","1"},{"Larghezza","300"}}},{"ANTA6",{{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"},{"Apertura","8"},{"Verso","1"},{"Larghezza","300"}}},{"GRPANTE1",{{"SiegSol","SOLO_BAS"}}},{"TELAIO_GIUNZIONI",{{"JunParInfDx","32"},{"JunParInfSx","32"},{"JunParSupDx","1"},{"JunParSupSx","1"}}},{"TELAIO",{{"Altezza","900"},{"AltezzaSx","900"},{"AltezzaDx","900"},{"Larghezza","2000"},{"Raggio","0"},{"Corda","0"},{"SezSup","80"},{"SezInf","80"},{"SezSx","80"},{"SezDx","80"}}},{"PRJINFO",{{"Quantita","1"},{"Commessa","Esempio"},{"Note","Esempio"}}}}
        'ESEMPIO STRINGA TRONCHETTI:
        'TRONCHETTI=%SMD%;{"TELAIO",{{"Gruppo","TELAIO"},{"Nome","TRAVERSO_SUP"},{"PezzoArco","1"},{"Tipo","0"},{"Numero","1"},{"Forzatura","0"},{"Numero Minimo","0"},{"Allineamento","0"},{"TagliLatOrto","0"},{"Sezione Fissata","80"},{"Grezzo Esterno","0"},{"Grezzo Interno","0"},{"Percentuali","0"}}},{"TRONCHETTI 2",{{"Gruppo","ANTA1"},{"Nome","TRAVERSO_SUP"},{"PezzoArco","1"},{"Tipo","0"},{"Numero","2"},{"Forzatura","0"},{"Numero Minimo","0"},{"Allineamento","0"},{"TagliLatOrto","0"},{"Sezione Fissata","80"},{"Grezzo Esterno","0"},{"Grezzo Interno","0"},{"Percentuali","0"}}}}
        'ESEMPIO STRINGA PARAMETRI ELEMENTI CENTRALI: (traverso, montante e traverso doppio con Gruppo e Grid):000*
        'PARAMETRI_ELEMENTI_CENTRALI={{"GaP_SXO_SX_Riportato","{0}"},{"GaP_SXO_SX_Marcatura","801000000880"}},{"GaP_SXO_TVR_Riportato","{2}"},{"GaP_SXO_TVR_Marcatura","SXO_TVR3080"}},{"GaP_SXO_MNT_Riportato","{2}"},{"GaP_SXO_MNT_Marcatura","SXO_MNT3080"}},{"GaP_TVR_DBL_Gruppo","{1}"},{"GaP_TVR_DBL_Griglia","{1}"},{"GaP_TVR_DBL_Riportato","{1}"},{"GaP_TVR_DBL_Marcatura","DOPPIO_TCS_INTERR_PVC"}}}
    End Sub

#End Region

#Region "Note e Info per la Gestione di PowerWin, delle Commesse e degli Accessori delle Commesse"

    ''' <summary>
    ''' Contains only commented sample lines in the key=value format; the call from
    ''' getComandiDDX_x_FileLOG does nothing.
    ''' </summary>
    Private Sub NOTE_GestioneInformazioniAccessoriePerLaCommessa()
        '=========================================================================================================================
        'ID GIRD->: ?
        '=========================================================================================================================
        'ESEMPIO COMANDI DDX PER FILE LOG:

        ' [PRJINFO]
        ' BMP1=PrjMatrix\0
        ' CUST=Cliente
        ' FINE=1200
        ' HRD=STD_PfB
        ' JOB=Esempio
        ' LAV=FINESTRA
        ' LOG=VENTURA_EVO_9_PLUS
        ' MAC=Fin_Pfin
        ' MAT_ADV1=Material_STDLib\200\100
        ' NOTES=Note di esempio
        ' ORD=B01000
        ' PRJPATH=Project
        ' QNT=1
        ' SUP1=Insertion Accessory\TYPE1\200\100
        ' SUP2=Insertion Accessory\TYPE2\1000\200\20\44\12
        ' SUP3=Insertion Accessory\TYPE2\1000\200\20\44\12
        ' WDT=502

        'ESEMPIO TESI DDX PER LA GESTIONE DEGLI ACCESSORI:

        '[ACCPRFA1]
        'ART=010
        'LEN=500
        'BMP1=PrjMatrix\7
        '
        '[ACCPRFA2]
        'ART=012
        'LEN_SX=1000
        'LEN_IN=0
        'LEN_OUT=0
        'LEN_TOT=1000
        'BMP3=PrjMatrix\9
    End Sub

#End Region

#Region "Generazione dei comandi DDX per generare un'API"

    ''' <summary>
    ''' Stores the readability flag that the next generation run hands to the serializer. Strings
    ''' already returned are not affected.
    ''' </summary>
    Public Sub setOpzione_GeneraTestoLeggibile(OpzioneGeneraTestoLeggibile As Boolean)
        _OpzioneGeneraTestoLeggibile = OpzioneGeneraTestoLeggibile
    End Sub

    ''' <summary>
    ''' Result of a generation run: the serialized command plus the map from structure item IDs to
    ''' the section names (TELAIO, ANTA1, GRPANTE0, TELAIO_X1 and so on) used in it. Callers can use
    ''' the map to relate output sections back to items. The constructor supplies an empty map,
    ''' which generation replaces with the run's own map.
    ''' </summary>
    Public Class DDXCommandsResult
        Public CommandString As String
        Public MappingAgileToDDX As Dictionary(Of String, String)

        Public Sub New()
            Me.MappingAgileToDDX = New Dictionary(Of String, String)
        End Sub

    End Class

    ''' <summary>
    ''' Builds the full command for one structure. Data flows from the structure through BridgeDDX
    ''' and data-manager expressions into DDX_Section objects, which the builder then joins into one
    ''' string. Each section builder wraps its failures in an exception with a context line, so the
    ''' first error aborts the whole run. In that case no partial string is returned, but the fields
    ''' keep the partly built state until the next call.
    ''' </summary>
    Public Function getDDXCommands_x_PowerWinAPI(
                            ser As StrutturaSerramento,
                            posizioneInCantiere As String, qta As Integer) As DDXCommandsResult

        ' Both checks run before any field is assigned, so a rejected call leaves the previous
        ' run's state untouched.
        If (utility.IsNothing(ser) OrElse utility.IsNothing(ser.getTelaio())) Then Throw New Exception("Impossibile generare i comandi per DDX: il serramento non è correttamente definito!")
        If (utility.IsNothing(ser.getDataManager())) Then Throw New Exception("Impossibile generare i comandi per DDX: il DataManager non è stato istanziato!")

        '================================================================================================


        _Serramento = ser

        ' All per-run state is rebuilt from here on, so one instance can serve successive runs.
        ' Calls on one instance must not overlap, because every builder shares these fields.
        _StrutturaSerramento_ConInfoDDX = New StrutturaSerramento_ConInfoDDX(_Serramento)

        _posizioneInCantiere = posizioneInCantiere
        _qta = qta

        _BridgeDDX = New BridgeDDX(_Serramento)
        _DDX_Definition = New DDX_DefinizioneDelSerramento()

        ' Must come before every builder. addInfo_x_RiempimentoLuciFinali and getNomeTelaio_x_DDX
        ' look up the main frame's name here; without the mapping, panel IDs and section names
        ' would start with "???" instead of "TELAIO".
        _StrutturaSerramento_ConInfoDDX.AddMapping(_Serramento.getTelaio.ID, "TELAIO")
        addDDXSection_x_DatiGenerali()

        ' This call order fixes the section order in the output: GENERALE first, then the whole
        ' frame and sash structure, then PROFILE, then PRJINFO.
        addDDXSections_x_StrutturaDelSerramento()
        addDDXSection_x_Profili()
        addDDXSection_x_PrjInfo()

        ' With the flag off and two sections A and B, the result is {A,B}, where each section
        ' reads like {"PRJINFO",{{"Quantita","1"},{"Commessa","A"}}}.
        Dim CommandStringBuilder_ForAPI As CommandStringBuilder_ForAPI = New CommandStringBuilder_ForAPI(_OpzioneGeneraTestoLeggibile)
        Dim commandString = CommandStringBuilder_ForAPI.getCmdString_from_Definizione(_DDX_Definition)
        ' The map handed back is the helper's own dictionary returned by getDDXMappingDictionary,
        ' not a copy of it.
        Return New DDXCommandsResult With {.CommandString = commandString, .MappingAgileToDDX = _StrutturaSerramento_ConInfoDDX.getDDXMappingDictionary()}

    End Function

    ''' <summary>
    ''' Returns a fixed command string in the same nested-brace layout the serializer produces; no
    ''' structure data is read.
    ''' </summary>
    Private Function getTestWithError() As String
        Return "{{""GENERALE"",{{""Configurazione"",""13_VENT_E9_ACUSTIC""},{""SetMateriali"",""1_ABETE""},{""Gruppi ante"",""0200000""},{""Riempimento"",""102""},{""Tipologia"",""0""}}},{""ANTA1"",{{""SezSup"",""80""},{""SezInf"",""80""},{""SezSx"",""80""},{""SezDx"",""80""},{""Apertura"",""101""},{""Riempimento"",""12""}}},{""ANTA2"",{{""SezSup"",""80""},{""SezInf"",""80""},{""SezSx"",""80""},{""SezDx"",""80""},{""Apertura"",""5""},{""Verso"",""2""},{""Riempimento"",""12""}}},{""GRPANTE1"",{{""Type"",""0""},{""StessaLuce"",""0""}}},{""ANTA1_MONTANTINO1"",{{""FreeRgn"",""2""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""80.000000""},{""Angolo"",""0""},{""Distanza"",""0.000000abs""},{""CopyTrav"",""0""}}},{""ANTA2_MONTANTINO1"",{{""FreeRgn"",""2""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""80.000000""},{""Angolo"",""0""},{""Distanza"",""0.000000abs""},{""CopyTrav"",""0""}}},{""TELAIO_MONTANTINO1"",{{""FreeRgn"",""1""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""80.000000""},{""Angolo"",""0""},{""Distanza"",""360.000000abs""},{""CopyTrav"",""0""}}},{""TELAIO_MONTANTINO1"",{{""FreeRgn"",""1""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""1""},{""Sezione"",""80.000000""},{""Angolo"",""0""},{""Distanza"",""500.000000abs""},{""CopyTrav"",""0""}}},{""TELAIO"",{{""Altezza"",""2000""},{""AltezzaSx"",""2000""},{""AltezzaDx"",""2000""},{""Larghezza"",""1400""},{""SezSup"",""80""},{""SezInf"",""80""},{""SezSx"",""80""},{""SezDx"",""80""}}},{""PRJINFO"",{{""Quantita"",""1""},{""Cliente"",""Falegnameria Esempio""},{""Commessa"","" A""}}}}"
    End Function

    Private Function getTest2() As String
        Return "{{""GENERALE"",{{""Versione"",""6.2f1""},{""GenLevel"",""10""},{""Coprifilo Interno"",""0""},{""Coprifilo Esterno"",""0""},{""Configurazione"",""11_VENT_E9""},{""HardwareCfg"",""STD""},{""HardwareCfgExtra"",""STD_FIX""},{""SubFrameCfg"",""-------------""},{""DoublageCfg"",""-------------""},{""PrfCodeSetDef"",""""},{""MaicoWinCfg"",""""},{""FileLav"",""FINESTRA""},{""FileLog"",""VENTURA_EVO_9_PLUS""},{""FileMac"",""Fin_Pfin""},{""CfgPins"",""STD""},{""CfgAlu"",""-------------""},{""CfgCertEn"",""-------------""},{""CfgAgb"",""-------------""},{""CfgHrdLib"",""EXTRA""},{""Nome"",""""},{""CNGenerated"",""0""},{""SetMateriali"",""Standard""},{""FinInt"",""-------------""},{""FinExt"",""-------------""},{""IDOffset"",""0""},{""Spalla"",""0""},{""Gruppi ante"",""""},{""Riempimento"",""""},{""SpessoriRiempimento"",""""},{""Tipologia"",""0""},{""Outline"",""""},{""XRef"",""0""},{""YRef"",""0""}}},{""TELAIO_GIUNZIONI"",{{""Inferiore Destra"",""0""},{""Inferiore Sinistra"",""0""},{""Superiore Destra"",""0""},{""Superiore Sinistra"",""0""},{""Profilo Inferiore Dx"",""1""},{""Profilo Inferiore Sx"",""1""},{""Profilo Superiore Dx"",""1""},{""Profilo Superiore Sx"",""1""},{""JunParInfDx"",""32""},{""JunParInfSx"",""32""},{""JunParSupDx"",""44""},{""JunParSupSx"",""44""}}},{""TELAIO"",{{""SezSup"",""80""},{""SezInf"",""80""},{""SezSx"",""80""},{""SezDx"",""80""},{""TagliAllineati"",""0""},{""Split"",""0000""},{""CorrettivoSup"",""0""},{""CorrettivoInf"",""0""},{""CorrettivoSx"",""0""},{""CorrettivoDx"",""0""},{""Speciale"",""0""},{""Speciale1"",""0""},{""Fuori squadra"",""0""},{""Altezza"",""1200""},{""AltezzaSx"",""1200""},{""AltezzaDx"",""1200""},{""Larghezza"",""1000""},{""Raggio"",""0""},{""Corda"",""0""},{""CordaInf"",""0""},{""CordaSx"",""0""},{""CordaDx"",""0""},{""Extra"",""0""},{""LenSx"",""0""},{""LenDx"",""0""}}},{""TELAIO_MONTANTINO1"",{{""FreeRgn"",""1""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""TipoGiunzione"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""102 ""},{""Angolo"",""0""},{""Distanza"",""50.000000""},{""CopyTrav"",""0""}}},{""TELAIO_MONTANTINO2"",{{""FreeRgn"",""1""},{""MainType"",""1""},{""Direzione"",""1""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""TipoGiunzione"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""102 ""},{""Angolo"",""0""},{""Distanza"",""50.000000""},{""CopyTrav"",""0""}}},{""TELAIO_MONTANTINO3"",{{""FreeRgn"",""2""},{""MainType"",""1""},{""Direzione"",""1""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""TipoGiunzione"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""102 ""},{""Angolo"",""0""},{""Distanza"",""50.000000""},{""CopyTrav"",""0""}}},{""SOGLIA"",{{""Enable"",""1""},{""Through"",""1""},{""Height"",""3""}}},{""PROFILE"",{{""TEL_MURO"",""014""},{""TEL_MURO_INF"",""015""},{""TEL_MURO_SUP"",""-------------""},{""TEL_MURO_SX"",""-------------""},{""TEL_MURO_DX"",""-------------""},{""TEL_TEL"",""-------------""},{""TEL_ANT"",""009""},{""TEL_ANT_INF"",""010""},{""TEL_ANT_SUP"",""-------------""},{""TEL_ANT_MB"",""-------------""},{""TEL_ANT_MR"",""-------------""},{""TEL_V"",""066""},{""TEL_V_INF"",""-------------""},{""TEL_P"",""-------------""},{""TEL_P_INF"",""-------------""},{""TEL_B"",""-------------""},{""TEL_B_INF"",""-------------""},{""TEL_ZOC"",""-------------""},{""TEL_AFF"",""-------------""},{""ANT_NODE"",""-------------""},{""ANT_NODE_P"",""-------------""},{""ANT_NODE_UL"",""-------------""},{""ANT_V"",""049""},{""ANT_V_INF"",""-------------""},{""ANT_P"",""-------------""},{""ANT_P_INF"",""-------------""},{""ANT_B"",""-------------""},{""ANT_B_INF"",""-------------""},{""ANT_ZOC"",""049""},{""ANT_AFF"",""-------------""},{""ANT_MOADDEXT"",""-------------""},{""SOGLIA"",""SOGLIA_VENTURA_EVO""},{""TEL_COR"",""-------------""},{""ANT_COR"",""-------------""},{""SCU_PAN_I"",""-------------""},{""SCU_PAN_E"",""-------------""},{""ANT_INC_V_I"",""-------------""},{""ANT_INC_V_E"",""-------------""},{""ANT_INC_FV_I"",""-------------""},{""ANT_INC_FV_E"",""-------------""},{""ANT_INC_B_I"",""-------------""},{""ANT_INC_B_E"",""-------------""},{""ANT_INC_FU_I"",""-------------""},{""ANT_INC_FU_E"",""-------------""},{""VETRO"",""-------------""},{""PANNELLO"",""-------------""},{""BUGNA"",""-------------""},{""BUGNA_MB"",""-------------""},{""PER_MONT"",""-------------""},{""PER_TRAV_S"",""-------------""},{""PER_TRAV_S_NRM"",""-------------""},{""PER_TRAV_S_LMB"",""-------------""},{""PER_TRAV_S_DBL"",""-------------""},{""PER_TRAV_I"",""-------------""},{""PER_TRAV_I_NRM"",""-------------""},{""PER_TRAV_I_LMB"",""-------------""},{""PER_TRAV_I_DBL"",""-------------""},{""GOCC_ANTA"",""-------------""},{""TEL_AFF_EXT"",""-------------""},{""ANT_AFF_EXT"",""-------------""}}},{""PRJINFO"",{{""Quantita"",""1""},{""CostoML"",""0""},{""Cliente"",""""},{""Commessa"",""""},{""Note"",""""},{""BMP1"",""""},{""BMP2"",""""},{""GlassType"",""""}}}}"
    End Function

    Private Function getTest3() As String
        Return "{{""GENERALE"",{{""Versione"",""6.2f1""},{""GenLevel"",""1""},{""Coprifilo Interno"",""0""},{""Coprifilo Esterno"",""0""},{""Configurazione"",""11_VENT_E9""},{""HardwareCfg"",""STD""},{""HardwareCfgExtra"",""STD_FIX""},{""SubFrameCfg"",""-------------""},{""DoublageCfg"",""-------------""},{""PrfCodeSetDef"",""""},{""MaicoWinCfg"",""""},{""FileLav"",""FINESTRA""},{""FileLog"",""VENTURA_EVO_9_PLUS""},{""FileMac"",""Fin_Pfin""},{""CfgPins"",""STD""},{""CfgAlu"",""-------------""},{""CfgCertEn"",""-------------""},{""CfgAgb"",""-------------""},{""CfgHrdLib"",""EXTRA""},{""Nome"",""""},{""CNGenerated"",""0""},{""SetMateriali"",""Standard""},{""FinInt"",""-------------""},{""FinExt"",""-------------""},{""IDOffset"",""0""},{""Spalla"",""0""},{""Gruppi ante"",""""},{""Riempimento"",""""},{""SpessoriRiempimento"",""""},{""Tipologia"",""0""},{""Outline"",""""},{""XRef"",""0""},{""YRef"",""0""}}},{""TELAIO_GIUNZIONI"",{{""Inferiore Destra"",""0""},{""Inferiore Sinistra"",""0""},{""Superiore Destra"",""0""},{""Superiore Sinistra"",""0""},{""Profilo Inferiore Dx"",""1""},{""Profilo Inferiore Sx"",""1""},{""Profilo Superiore Dx"",""1""},{""Profilo Superiore Sx"",""1""},{""JunParInfDx"",""32""},{""JunParInfSx"",""32""},{""JunParSupDx"",""44""},{""JunParSupSx"",""44""}}},{""TELAIO"",{{""SezSup"",""80""},{""SezInf"",""80""},{""SezSx"",""80""},{""SezDx"",""80""},{""TagliAllineati"",""0""},{""Split"",""0000""},{""CorrettivoSup"",""0""},{""CorrettivoInf"",""0""},{""CorrettivoSx"",""0""},{""CorrettivoDx"",""0""},{""Speciale"",""0""},{""Speciale1"",""0""},{""Fuori squadra"",""0""},{""Altezza"",""1200""},{""AltezzaSx"",""1200""},{""AltezzaDx"",""1200""},{""Larghezza"",""1000""},{""Raggio"",""0""},{""Corda"",""0""},{""CordaInf"",""0""},{""CordaSx"",""0""},{""CordaDx"",""0""},{""Extra"",""0""},{""LenSx"",""0""},{""LenDx"",""0""}}},{""TELAIO_MONTANTINO1"",{{""FreeRgn"",""1""},{""MainType"",""1""},{""Direzione"",""1""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""TipoGiunzione"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""102 ""},{""Angolo"",""0""},{""Distanza"",""50.000000""},{""CopyTrav"",""0""}}},{""TELAIO_MONTANTINO2"",{{""FreeRgn"",""1""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""TipoGiunzione"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""102 ""},{""Angolo"",""0""},{""Distanza"",""50.000000""},{""CopyTrav"",""0""}}},{""TELAIO_MONTANTINO3"",{{""FreeRgn"",""3""},{""MainType"",""0""},{""Direzione"",""0""},{""SubType"",""0""},{""Riportato"",""0""},{""Gruppo"",""0""},{""Grid"",""0""},{""LuceGlob"",""0""},{""NextTo"",""0""},{""TipoGiunzione"",""0""},{""GiParamDx"",""24""},{""GiParamSx"",""24""},{""Numero"",""1""},{""Riferimento"",""0""},{""Sezione"",""102 ""},{""Angolo"",""0""},{""Distanza"",""50.000000""},{""CopyTrav"",""0""}}},{""SOGLIA"",{{""Enable"",""1""},{""Through"",""1""},{""Height"",""3""}}},{""PROFILE"",{{""TEL_MURO"",""014""},{""TEL_MURO_INF"",""015""},{""TEL_MURO_SUP"",""-------------""},{""TEL_MURO_SX"",""-------------""},{""TEL_MURO_DX"",""-------------""},{""TEL_TEL"",""-------------""},{""TEL_ANT"",""009""},{""TEL_ANT_INF"",""010""},{""TEL_ANT_SUP"",""-------------""},{""TEL_ANT_MB"",""-------------""},{""TEL_ANT_MR"",""-------------""},{""TEL_V"",""066""},{""TEL_V_INF"",""-------------""},{""TEL_P"",""-------------""},{""TEL_P_INF"",""-------------""},{""TEL_B"",""-------------""},{""TEL_B_INF"",""-------------""},{""TEL_ZOC"",""-------------""},{""TEL_AFF"",""-------------""},{""ANT_NODE"",""-------------""},{""ANT_NODE_P"",""-------------""},{""ANT_NODE_UL"",""-------------""},{""ANT_V"",""051""},{""ANT_V_INF"",""-------------""},{""ANT_P"",""-------------""},{""ANT_P_INF"",""-------------""},{""ANT_B"",""-------------""},{""ANT_B_INF"",""-------------""},{""ANT_ZOC"",""051""},{""ANT_AFF"",""-------------""},{""ANT_MOADDEXT"",""-------------""},{""SOGLIA"",""-------------""},{""TEL_COR"",""-------------""},{""ANT_COR"",""-------------""},{""SCU_PAN_I"",""-------------""},{""SCU_PAN_E"",""-------------""},{""ANT_INC_V_I"",""-------------""},{""ANT_INC_V_E"",""-------------""},{""ANT_INC_FV_I"",""-------------""},{""ANT_INC_FV_E"",""-------------""},{""ANT_INC_B_I"",""-------------""},{""ANT_INC_B_E"",""-------------""},{""ANT_INC_FU_I"",""-------------""},{""ANT_INC_FU_E"",""-------------""},{""VETRO"",""-------------""},{""PANNELLO"",""-------------""},{""BUGNA"",""-------------""},{""BUGNA_MB"",""-------------""},{""PER_MONT"",""-------------""},{""PER_TRAV_S"",""-------------""},{""PER_TRAV_S_NRM"",""-------------""},{""PER_TRAV_S_LMB"",""-------------""},{""PER_TRAV_S_DBL"",""-------------""},{""PER_TRAV_I"",""-------------""},{""PER_TRAV_I_NRM"",""-------------""},{""PER_TRAV_I_LMB"",""-------------""},{""PER_TRAV_I_DBL"",""-------------""},{""GOCC_ANTA"",""-------------""},{""TEL_AFF_EXT"",""-------------""},{""ANT_AFF_EXT"",""-------------""}}},{""PRJINFO"",{{""Quantita"",""1""},{""CostoML"",""0""},{""Cliente"",""""},{""Commessa"",""""},{""Note"",""""},{""BMP1"",""""},{""BMP2"",""""},{""GlassType"",""""}}}}"
    End Function

    ''' <summary>
    ''' Reads the data manager from the current structure on each call, so it works only after a
    ''' generation run has set _Serramento.
    ''' </summary>
    Private Function getDataManager() As IDataManager
        Return _Serramento.getDataManager()
    End Function

    ''' <summary>
    ''' Writes the GENERALE section. Configuration, hardware, pins, file names, materials and
    ''' finishes are written even when the bridge returns an empty value. MaicoWinCfg is the one
    ''' optional entry. Tipologia gives the shape code, and the filling strings for the main frame's
    ''' final lights are appended last.
    ''' </summary>
    Private Sub addDDXSection_x_DatiGenerali()
        Try
            Dim DDX_SectionGenerale As New DDX_Section("GENERALE")
            DDX_SectionGenerale.addProprieta("Configurazione", _BridgeDDX.getCFG())
            DDX_SectionGenerale.addProprieta("HardwareCfg", _BridgeDDX.getHRD())
            DDX_SectionGenerale.addProprieta("HardwareCfgExtra", _BridgeDDX.getHRDCfgExtra())
            DDX_SectionGenerale.addProprieta("CfgHrdLib", _BridgeDDX.getHRDLIB())
            DDX_SectionGenerale.addProprieta("CfgPins", _BridgeDDX.getCfgPins())
            DDX_SectionGenerale.addProprieta("FileLav", _BridgeDDX.getFileLAV())
            DDX_SectionGenerale.addProprieta("FileLog", _BridgeDDX.getFileLOG())

            ' A failure in getMW is swallowed and the property is left out, as it is for an empty
            ' result. Any other failure in this method aborts generation.
            Try
                Dim strMW As String = _BridgeDDX.getMW()
                If Not String.IsNullOrEmpty(strMW) Then DDX_SectionGenerale.addProprieta("MaicoWinCfg", strMW)
            Catch ex As Exception
            End Try

            DDX_SectionGenerale.addProprieta("SetMateriali", _BridgeDDX.getMateriale())
            DDX_SectionGenerale.addProprieta("FinInt", _BridgeDDX.getFinituraInterna())
            DDX_SectionGenerale.addProprieta("FinExt", _BridgeDDX.getFinituraEsterna())
            ' getCodiceForma yields "0", "1", "4", "5", or "?" for shapes it does not handle and
            ' for a trapezoid with equal heights.
            DDX_SectionGenerale.addProprieta("Tipologia", getCodiceForma(_Serramento))

            NOTE_Gestione_Vetri_e_Pannelli()
            ' Adds Gruppi ante and Riempimento for the main frame. It also registers panel
            ' mappings named after the frame's mapped name, which is why "TELAIO" was mapped
            ' before this section was built.
            addInfo_x_RiempimentoLuciFinali(_Serramento.getTelaio(), DDX_SectionGenerale)

            _DDX_Definition.addDDXSection(DDX_SectionGenerale)

        Catch ex As Exception
            ' Only the inner message is kept, so an error reads as this context line, a line
            ' break, then the original text. Outer builders may prepend further lines in the same
            ' way.
            Throw New Exception("Errore durante l'impostazione dei dati 'GENERALI':" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the frame's final lights in BridgeDDX order and builds two strings, one entry per
    ''' light. For example, a light holding a two-sash group, then a panel whose parameter is 12,
    ''' then an empty light give Gruppi ante "200" and Riempimento "0120". Each panel is also mapped
    ''' to a section name made from the frame's mapped name, a base name and a running number.
    ''' </summary>
    Private Sub addInfo_x_RiempimentoLuciFinali(Telaio As Telaio, DDX_SectionTelaio As DDX_Section)
        NOTE_Gestione_Vetri_e_Pannelli()

        ' The list order decides the position of each light's character in both strings, so it
        ' must match the order the receiving side numbers its lights.
        Dim listaLuci = BridgeDDX.getListaOrdinata_LuciFinaliDelTelaio_ConIndiceDDX(Telaio)
        Dim strGruppiAnte As String = ""
        Dim strRiempimento As String = ""
        ' Counts panels per base name within this frame only; the dictionary is local, so
        ' numbering restarts at 1 for each frame.
        Dim contatorePannelli As New Dictionary(Of String, Integer)

        For Each LuceWithIndex In listaLuci
            Dim gruppo As GruppoAnte = LuceWithIndex.Luce.gruppoAnte
            ' A light without a group contributes "0" to Gruppi ante and then has its panel
            ' inspected below.
            If utility.IsNothing(gruppo) Then
                strGruppiAnte &= "0"
            Else
                ' A light with a group contributes its sash count and "0" to Riempimento. Continue
                ' For skips the panel lookup, so such lights never get a panel mapping here.
                strGruppiAnte &= gruppo.getNumeroAnte().ToString()
                strRiempimento &= "0"
                Continue For
            End If

            Dim pannelloLuce As Pannello = LuceWithIndex.Luce.getPannello()
            If utility.IsNothing(pannelloLuce) Then
                strRiempimento &= "0"
            Else
                ' The parameter is appended as returned and may be longer than one character, so
                ' Riempimento positions are not one character per light in general.
                Dim parametroRiempimento As String = pannelloLuce.DDX_getParametroRiempimento()
                strRiempimento &= parametroRiempimento

                Dim nomeBase As String = pannelloLuce.DDX_getPannelloBaseName(parametroRiempimento)
                ' An empty base name is replaced by "???", so such panels still get a unique
                ' numbered ID such as TELAIO_???1.
                If String.IsNullOrEmpty(nomeBase) Then nomeBase = "???"

                Dim indicePannello As Integer
                ' First panel with base name X gets 1 and the second gets 2, giving TELAIO_X1 and
                ' TELAIO_X2 in the main frame, or ANTA1_X1 in the first sash.
                If contatorePannelli.ContainsKey(nomeBase) Then
                    indicePannello = contatorePannelli(nomeBase) + 1
                    contatorePannelli(nomeBase) = indicePannello
                Else
                    indicePannello = 1
                    contatorePannelli.Add(nomeBase, indicePannello)
                End If

                ' getDdxID_x_SerItem returns "???" when the frame has not been mapped, which is
                ' why frames are mapped before their fillings are processed.
                Dim DDX_ID As String = _StrutturaSerramento_ConInfoDDX.getDdxID_x_SerItem(Telaio) & "_" & nomeBase & indicePannello.ToString()
                _StrutturaSerramento_ConInfoDDX.AddMapping(pannelloLuce.getID(), DDX_ID)
            End If
        Next

        ' Only the main frame writes Gruppi ante; sash sections receive just Riempimento.
        If Telaio.isTelaioDelSerramento() Then
            DDX_SectionTelaio.addProprieta("Gruppi ante", strGruppiAnte)
        End If
        DDX_SectionTelaio.addProprieta("Riempimento", strRiempimento)
    End Sub

    ''' <summary>
    ''' Writes PROFILE with the wall-side profile of each main-frame side in the order SX, SUP, DX,
    ''' INF, followed by the glass profiles. Every entry is optional, so the section can be written
    ''' with no properties.
    ''' </summary>
    Private Sub addDDXSection_x_Profili()
        Try
            Dim DDX_SectionProfili As New DDX_Section("PROFILE")
            addInfo_x_ProfiloEsternoDelTElaio(_Serramento.getTelaio(), POSIZIONE_SX, DDX_SectionProfili)
            addInfo_x_ProfiloEsternoDelTElaio(_Serramento.getTelaio(), POSIZIONE_SUP, DDX_SectionProfili)
            addInfo_x_ProfiloEsternoDelTElaio(_Serramento.getTelaio(), POSIZIONE_DX, DDX_SectionProfili)
            addInfo_x_ProfiloEsternoDelTElaio(_Serramento.getTelaio(), POSIZIONE_INF, DDX_SectionProfili)

            ' The expression result goes through CStr; an empty or Nothing result leaves VETRO
            ' out. VETRO_VAR is handled the same way.
            Dim strProfilo As String = CStr(getDataManager().evaluateExpression("DDX_GetProfiloVetro()"))
            If Not String.IsNullOrEmpty(strProfilo) Then DDX_SectionProfili.addProprieta("VETRO", strProfilo)

            strProfilo = CStr(getDataManager().evaluateExpression("DDX_GetProfiloVetro_VAR()"))
            If Not String.IsNullOrEmpty(strProfilo) Then DDX_SectionProfili.addProprieta("VETRO_VAR", strProfilo)

            _DDX_Definition.addDDXSection(DDX_SectionProfili)

        Catch ex As Exception
            Throw New Exception("Errore durante l'impostazione dei dati 'PROFILE':" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes TEL_MURO_ plus the side key (for example TEL_MURO_INF) when the side exists, has a
    ''' non-empty ID and the bridge returns a profile. Otherwise it writes nothing and raises no
    ''' error.
    ''' </summary>
    Private Sub addInfo_x_ProfiloEsternoDelTElaio(Telaio As Telaio, Posizione As String, DDX_Section_Profili As DDX_Section)
        Dim Lato As LatoDelTelaio = Telaio.getLato_by_NomeIndice(Posizione)
        Dim strProfilo As String = Nothing

        If Not utility.IsNothing(Lato) AndAlso Not String.IsNullOrEmpty(Lato.ID) Then
            strProfilo = _BridgeDDX.getProfiloTelaioMuro(Lato.ID)
        End If

        If Not String.IsNullOrEmpty(strProfilo) Then
            DDX_Section_Profili.addProprieta("TEL_MURO_" & Posizione, strProfilo)
        End If
    End Sub

    ''' <summary>
    ''' Builds the main frame, its joints, its internal divisions, then every sash group with its
    ''' sashes, then the threshold. Errors from any of these, including sash errors already wrapped
    ''' once, get this context line prepended, so a sash failure reads as three stacked lines.
    ''' </summary>
    Private Sub addDDXSections_x_StrutturaDelSerramento()
        Try
            Dim TelaioPrincipale As Telaio = _Serramento.getTelaio()
            addSection_x_TelaioPrincipale(TelaioPrincipale)
            addSection_x_GiunzioniDelTelaioPrincipale(TelaioPrincipale)
            ' Frame divisions are emitted before the groups. The groups' sashes then map their own
            ' IDs and emit their sections after the main frame's internal sections.
            addDDXSections_x_StrutturaInternaDelTelaio(_Serramento.getTelaio())
            addDDXSections_x_GruppiAnte()
            addDDXSections_x_SogliaSerramento()

        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per il Telaio Principale:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks a script expression to prepare the threshold parameters. If evaluation throws, the
    ''' SOGLIA section is skipped silently and generation goes on.
    ''' </summary>
    Private Sub addDDXSections_x_SogliaSerramento()
        Try
            getDataManager().evaluateExpression("DDX_SetParametriPerSOGLIA()")
        Catch ex As Exception
            Return
        End Try

        ' The dictionary is read right after the expression. The same getter also serves the
        ' hardware library variables in each sash-group section, so what it returns depends on the
        ' expression evaluated just before it. An empty or Nothing dictionary writes no SOGLIA
        ' section.
        Dim parametriSoglia As Dictionary(Of String, String) = getDataManager().getParametriGenerici_da_VBS()
        If Not utility.IsNothing(parametriSoglia) AndAlso parametriSoglia.Count > 0 Then
            Dim DDX_SectionSoglia As New DDX_Section("SOGLIA")
            For Each kvp In parametriSoglia
                DDX_SectionSoglia.addProprieta(kvp.Key, kvp.Value)
            Next
            _DDX_Definition.addDDXSection(DDX_SectionSoglia)
        End If
    End Sub

    ''' <summary>
    ''' Writes the TELAIO section: width, then heights by shape, then the side sections. Rectangles
    ''' and trapezoids write Altezza, AltezzaSx and AltezzaDx, with Altezza taken from the left
    ''' height. Both arc shapes also write Corda. Any other shape writes no height at all.
    ''' </summary>
    Private Sub addSection_x_TelaioPrincipale(TelaioPrincipale As Telaio)
        Try
            Dim DDX_SectionTelaio As New DDX_Section("TELAIO")
            DDX_SectionTelaio.addProprieta("Larghezza", _Serramento.getL)

            Dim H_SX As Decimal = _Serramento.getH_SX
            Dim H_DX As Decimal = _Serramento.getH_DX
            Dim Corda As Decimal
            ' A missing FRECCIA becomes 0, so an arc without a rise value writes Corda 0 instead
            ' of failing.
            Corda = If(utility.IsNothing(_Serramento.FRECCIA), New Nullable(Of Decimal)(0D), _Serramento.FRECCIA).Value

            Select Case _Serramento.forma
                Case SerramentoTYPE.FormaSerramento.Rettangolare, SerramentoTYPE.FormaSerramento.Trapezio
                    DDX_SectionTelaio.addProprieta("Altezza", H_SX)
                    DDX_SectionTelaio.addProprieta("AltezzaSx", H_SX)
                    DDX_SectionTelaio.addProprieta("AltezzaDx", H_DX)

                Case SerramentoTYPE.FormaSerramento.ArcoRegolare, SerramentoTYPE.FormaSerramento.ArcoRibassato
                    DDX_SectionTelaio.addProprieta("Altezza", H_SX)
                    DDX_SectionTelaio.addProprieta("AltezzaSx", H_SX)
                    DDX_SectionTelaio.addProprieta("AltezzaDx", H_DX)
                    DDX_SectionTelaio.addProprieta("Corda", Corda)
            End Select

            ' The side sections are added after the sizes, so they appear after Larghezza and the
            ' heights in the output.
            AddProprietaDelTelaio(TelaioPrincipale, DDX_SectionTelaio)

            _DDX_Definition.addDDXSection(DDX_SectionTelaio)

        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per il Telaio Principale:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the main frame and the sash frames. It writes up to four Sez properties in the
    ''' order SX, SUP, DX, INF, each one optional.
    ''' </summary>
    Private Sub AddProprietaDelTelaio(Telaio As Telaio, DDX_SectionTelaio As DDX_Section)
        AddProprietaDelTelaio_Sezione(Telaio, POSIZIONE_SX, DDX_SectionTelaio)
        AddProprietaDelTelaio_Sezione(Telaio, POSIZIONE_SUP, DDX_SectionTelaio)
        AddProprietaDelTelaio_Sezione(Telaio, POSIZIONE_DX, DDX_SectionTelaio)
        AddProprietaDelTelaio_Sezione(Telaio, POSIZIONE_INF, DDX_SectionTelaio)
    End Sub

    ''' <summary>
    ''' Picks one side's section by priority. First comes a numeric value from the bridge. Next, 0
    ''' if the side has no attached element. Next, the attached element's own section, unless it
    ''' comes from configuration. Last, the frame's section, unless that comes from configuration.
    ''' "From configuration" leaves the property out. Example: no bridge value, an attached element
    ''' with section 68 not from configuration gives Sez plus the side key with 68.
    ''' </summary>
    Private Sub AddProprietaDelTelaio_Sezione(Telaio As Telaio, Posizione As String, DDX_SectionTelaio As DDX_Section)
        Dim Sezione As Decimal? = Nothing

        Dim affiancatoLato As Affiancato = Telaio.getAffiancato_by_Pos(Posizione)
        Dim SezioneDaBridge As Object = _BridgeDDX.getSezioneLatoDelTelaio(Telaio.ID, Posizione)

        ' The bridge value must convert to a numeric string; a non-numeric value falls through to
        ' the element-based rules instead of raising an error.
        If Not utility.IsNothing(SezioneDaBridge) AndAlso utility.IsNumeric(CStr(SezioneDaBridge)) Then
            Sezione = CDec(SezioneDaBridge)

        ElseIf utility.IsNothing(affiancatoLato) Then
            Sezione = 0

        Else
            Dim SezioneAffiancato As Decimal? = Nothing
            SezioneAffiancato = affiancatoLato.getValorePropertySezione_or_NullSeNonSpecificata()

            If SezioneAffiancato.HasValue Then
                ' An element that has a section value but takes it from configuration suppresses
                ' the property; the frame's section is not used as a fallback.
                If affiancatoLato.isSezioneDaConfigurazione() Then
                    Sezione = Nothing
                Else
                    Sezione = SezioneAffiancato
                End If
            ElseIf Telaio.isSezioneDaConfigurazione() Then
                Sezione = Nothing
            Else
                Sezione = Telaio.getSezione()
            End If
        End If

        ' Only a resolved value is written. A Nothing result leaves the side to whatever the
        ' receiving configuration supplies.
        If Sezione.HasValue Then
            DDX_SectionTelaio.addProprieta("Sez" & Posizione, Sezione.Value)
        End If
    End Sub

    ''' <summary>
    ''' Walks the main frame's final lights in BridgeDDX order and, for each light holding a group,
    ''' writes its GRPANTE section and then its sashes. Groups are numbered from 0 and sashes from
    ''' 1, the sash count running across groups. Example: a two-sash group then a one-sash group
    ''' give GRPANTE0 with ANTA1 and ANTA2, then GRPANTE1 with ANTA3.
    ''' </summary>
    Private Sub addDDXSections_x_GruppiAnte()
        Dim listaLuci = BridgeDDX.getListaOrdinata_LuciFinaliDelTelaio_ConIndiceDDX(_Serramento.getTelaio())
        Dim indiceGruppoAnte As Integer = -1
        Dim indiceAnta As Integer = 0

        For Each LuceWithIndex In listaLuci
            Dim gruppo As GruppoAnte = LuceWithIndex.Luce.getGruppoAnte()
            If Not utility.IsNothing(gruppo) Then
                indiceGruppoAnte += 1
                addDDXSection_x_GruppoAnte(gruppo, indiceGruppoAnte)

                Dim DDX_ID As String = "GRPANTE" & indiceGruppoAnte.ToString()
                _StrutturaSerramento_ConInfoDDX.AddMapping(gruppo.ID, DDX_ID)

                ' getAnta is indexed from 1 up to the sash count. Both mappings are registered
                ' before addDDXSections_x_Anta because that method names the sash's panels, joints
                ' and divisions through them.
                For i As Integer = 1 To gruppo.getNumeroAnte()
                    Dim antaGruppo As Anta = gruppo.getAnta(i)
                    indiceAnta += 1
                    DDX_ID = "ANTA" & indiceAnta.ToString()
                    _StrutturaSerramento_ConInfoDDX.AddMapping(antaGruppo.ID, DDX_ID)
                    ' Mapping the sash's frame as well lets addInfo_x_RiempimentoLuciFinali, which
                    ' receives the frame and not the sash, name panels ANTAn_X1 instead of
                    ' "???_X1".
                    _StrutturaSerramento_ConInfoDDX.AddMapping(antaGruppo.getTelaio().ID, DDX_ID)
                    addDDXSections_x_Anta(antaGruppo, indiceAnta)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes GRPANTEn with fixed Type and Stessa Luce, then optional hardware, MW and SiegSol
    ''' values from script expressions called with the group ID, then indexed option and variable
    ''' pairs, then an optional bottom profile. Any failure outside the hardware library step aborts
    ''' generation.
    ''' </summary>
    Private Sub addDDXSection_x_GruppoAnte(GruppoAnte As GruppoAnte, DDXGruppoAnteID As Integer)
        Try
            Dim DDX_SectionGruppo As New DDX_Section("GRPANTE" & DDXGruppoAnteID.ToString())
            ' The section is registered before its properties are added. The list holds the object
            ' itself, so later properties still appear, and the section keeps its place ahead of
            ' the sashes written after it.
            _DDX_Definition.addDDXSection(DDX_SectionGruppo)

            DDX_SectionGruppo.addProprieta("Type", 0)
            DDX_SectionGruppo.addProprieta("Stessa Luce", 0)

            ' The group ID is embedded between double quotes, giving an expression text of the
            ' form DDX_GetHRD_x_GruppoAnte("id"). An empty result leaves CfgHrd out.
            Dim strValore As String = CStr(getDataManager().evaluateExpression("DDX_GetHRD_x_GruppoAnte(""" & GruppoAnte.getID() & """)"))
            If Not String.IsNullOrEmpty(strValore) Then DDX_SectionGruppo.addProprieta("CfgHrd", strValore)

            strValore = CStr(getDataManager().evaluateExpression("DDX_GetMW_x_GruppoAnte(""" & GruppoAnte.getID() & """)"))
            If Not String.IsNullOrEmpty(strValore) Then DDX_SectionGruppo.addProprieta("MWCfg", strValore)

            'OPZIONI DI MAICOWIN
            strValore = CStr(getDataManager().evaluateExpression("DDX_SetMWOPT_x_GruppoAnte(""" & GruppoAnte.getID() & """)"))
            ' The return value of the expression above is not used; the options come from this
            ' dictionary. Two entries give MWOpt_0_Par, MWOpt_0_Val, MWOpt_1_Par, MWOpt_1_Val in
            ' the dictionary's order.
            Dim parametriMW As Dictionary(Of String, String) = getDataManager().getParametriPerMaicoWin_da_VBS()
            If Not utility.IsNothing(parametriMW) Then
                Dim indiceOpzione As Integer = 0
                For Each kvp In parametriMW
                    DDX_SectionGruppo.addProprieta("MWOpt_" & indiceOpzione.ToString() & "_Par", kvp.Key)
                    DDX_SectionGruppo.addProprieta("MWOpt_" & indiceOpzione.ToString() & "_Val", kvp.Value)
                    indiceOpzione += 1
                Next
            End If

            strValore = CStr(getDataManager().evaluateExpression("DDX_GetSIEG_x_GruppoAnte(""" & GruppoAnte.getID() & """)"))
            If Not String.IsNullOrEmpty(strValore) Then DDX_SectionGruppo.addProprieta("SiegSol", strValore)

            'VARIABILI DELLA LIBRERIA HARDWARE
            Try
                strValore = CStr(getDataManager().evaluateExpression("DDX_SetHRDLIB_OPT_x_GruppoAnte(""" & GruppoAnte.getID() & """)"))
            Catch ex As Exception
            End Try

            Dim parametriHRDLIB As Dictionary(Of String, String) = getDataManager().getParametriGenerici_da_VBS()
            If Not utility.IsNothing(parametriHRDLIB) Then
                Dim indiceVariabile As Integer = 0
                For Each kvp In parametriHRDLIB
                    ' Pairs are numbered from 0 as VARHRDLIB0_Name and VARHRDLIB0_Val, and so on,
                    ' in the dictionary's order.
                    DDX_SectionGruppo.addProprieta("VARHRDLIB" & indiceVariabile.ToString() & "_Name", kvp.Key)
                    DDX_SectionGruppo.addProprieta("VARHRDLIB" & indiceVariabile.ToString() & "_Val", kvp.Value)
                    indiceVariabile += 1
                Next
            End If

            ' The bridge value is converted with CStr and written only when non-empty.
            strValore = CStr(_BridgeDDX.GrpAnte_getPrf_TEL_ANT_INF(GruppoAnte.getID()))
            If Not String.IsNullOrEmpty(strValore) Then DDX_SectionGruppo.addProprieta("Prf_TEL_ANT_INF", strValore)

        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per l'anta:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes ANTAn (side sections, filling, optional width, opening, handle side and height), then
    ''' ANTAn_GIUNZIONI, then the sash frame's divisions. This order depends on the mappings made in
    ''' addDDXSections_x_GruppiAnte.
    ''' </summary>
    Private Sub addDDXSections_x_Anta(Anta As Anta, DDXAntaID As Integer)
        Try
            Dim DDX_SectionAnta As New DDX_Section("ANTA" & DDXAntaID.ToString())

            AddProprietaDelTelaio(Anta.telaio, DDX_SectionAnta)

            NOTE_Gestione_Vetri_e_Pannelli()
            addInfo_x_RiempimentoLuciFinali(Anta.getTelaio(), DDX_SectionAnta)

            ' Larghezza is written only for a non-zero width, using the sash's own string form of
            ' the value.
            If Anta.L <> 0 Then
                DDX_SectionAnta.addProprieta("Larghezza", Anta.getL_as_String())
            End If

            ' Handle side and height are read only when an opening mode exists, so a sash without
            ' one gets neither Apertura nor Verso nor Maniglia.
            If Not utility.IsNothing(Anta.getModoApertura()) Then
                DDX_SectionAnta.addProprieta("Apertura", Anta.getModoApertura().DDX_aperturaType)

                Dim latoManigliaAnta As SerramentoTYPE.LatoManiglia = Anta.getLatoManiglia()
                If Not utility.IsNothing(latoManigliaAnta) Then
                    ' Handle sides without a code give Nothing, and Verso is then left out.
                    Dim strVerso As String = getVersoAperturaDDX_da_LatoManiglia(latoManigliaAnta)
                    If Not String.IsNullOrEmpty(strVerso) Then DDX_SectionAnta.addProprieta("Verso", strVerso)
                End If

                If Not utility.IsNothing(latoManigliaAnta) Then
                    GruppoAnte.NOTE_HManiglia()

                    Dim HManiglia As Decimal? = Nothing
                    Try
                        ' Any failure, including a result that CInt cannot convert, is swallowed
                        ' and leaves the height unset. The expression is called with the parent
                        ' group's ID, so all sashes of one group read the same height.
                        Dim valoreHManiglia As Integer = CInt(getDataManager().evaluateExpression("DDX_GetHManiglia_x_GruppoAnte(""" & Anta.getParentGruppoAnte().getID() & """)"))
                        HManiglia = valoreHManiglia
                    Catch ex As Exception
                    End Try

                    If HManiglia.HasValue Then
                        ' Only a positive height is written, together with bEditMan set to 1. A
                        ' zero or negative height writes neither.
                        If HManiglia > 0 Then
                            DDX_SectionAnta.addProprieta("Maniglia", HManiglia.Value)
                            DDX_SectionAnta.addProprieta("bEditMan", 1)
                        End If
                    End If
                End If
            End If

            ' The sash section is added before its joints and divisions, so the output reads
            ' ANTAn, ANTAn_GIUNZIONI, then ANTAn_MONTANTINO sections.
            _DDX_Definition.addDDXSection(DDX_SectionAnta)

            addSection_x_GiunzioniDelTelaio(Anta.getTelaio(), DDXAntaID)
            addDDXSections_x_StrutturaInternaDelTelaio(Anta.getTelaio())

        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per l'anta:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For the main frame the index is irrelevant, because the section name becomes
    ''' TELAIO_GIUNZIONI.
    ''' </summary>
    Private Sub addSection_x_GiunzioniDelTelaioPrincipale(Telaio As Telaio)
        addSection_x_GiunzioniDelTelaio(Telaio, 0)
    End Sub

    ''' <summary>
    ''' Reads the four corner joints with indices 0 to 3 as bottom-left, top-left, top-right and
    ''' bottom-right. An undefined joint is replaced by a diagonal joint with the vertical member
    ''' prevailing when the frame type code is "NO_TEL". Otherwise it stops generation. The section
    ''' name is TELAIO_GIUNZIONI for the main frame and ANTAn_GIUNZIONI for a sash frame.
    ''' </summary>
    Private Sub addSection_x_GiunzioniDelTelaio(Telaio As Telaio, DDXAntaID As Integer)
        Try
            Dim NomeSezione As String
            If Telaio.isTelaioDelSerramento() Then
                NomeSezione = "TELAIO_GIUNZIONI"
            Else
                NomeSezione = "ANTA" & DDXAntaID.ToString() & "_GIUNZIONI"
            End If

            Dim GiunzioneInfDx As BridgeDDX.TipoGiunzioneDDX

            Dim GiunzioneInfSx As BridgeDDX.TipoGiunzioneDDX = BridgeDDX.getTipoGiunzioneDDX(Telaio.getTipoGiunzione(0))
            If GiunzioneInfSx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.NonDefinita Then
                If Telaio.tipoTelaio.getCodice() = "NO_TEL" Then
                    GiunzioneInfSx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.DiagonaleMinizinchen
                    GiunzioneInfSx.TipoProfilo = BridgeDDX.TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
                Else
                    Throw New Exception("Errore: è necessario verificare le giunzioni!")
                End If
            End If

            Dim GiunzioneSupDx As BridgeDDX.TipoGiunzioneDDX

            Dim GiunzioneSupSx As BridgeDDX.TipoGiunzioneDDX = BridgeDDX.getTipoGiunzioneDDX(Telaio.getTipoGiunzione(1))
            If GiunzioneSupSx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.NonDefinita Then
                If Telaio.tipoTelaio.getCodice() = "NO_TEL" Then
                    GiunzioneSupSx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.DiagonaleMinizinchen
                    GiunzioneSupSx.TipoProfilo = BridgeDDX.TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
                Else
                    Throw New Exception("Errore: è necessario verificare le giunzioni!")
                End If
            End If

            GiunzioneSupDx = BridgeDDX.getTipoGiunzioneDDX(Telaio.getTipoGiunzione(2))
            If GiunzioneSupDx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.NonDefinita Then
                If Telaio.tipoTelaio.getCodice() = "NO_TEL" Then
                    GiunzioneSupDx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.DiagonaleMinizinchen
                    GiunzioneSupDx.TipoProfilo = BridgeDDX.TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
                Else
                    Throw New Exception("Errore: è necessario verificare le giunzioni!")
                End If
            End If

            GiunzioneInfDx = BridgeDDX.getTipoGiunzioneDDX(Telaio.getTipoGiunzione(3))
            If GiunzioneInfDx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.NonDefinita Then
                If Telaio.tipoTelaio.getCodice() = "NO_TEL" Then
                    GiunzioneInfDx.TipoGiunzione = BridgeDDX.TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.DiagonaleMinizinchen
                    GiunzioneInfDx.TipoProfilo = BridgeDDX.TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
                Else
                    Throw New Exception("Errore: è necessario verificare le giunzioni!")
                End If
            End If

            Dim DDX_SectionGiunzioni As New DDX_Section(NomeSezione)
            ' All four joint types are written first, then the four profile choices, each group in
            ' the order bottom-left, top-left, top-right, bottom-right.
            DDX_SectionGiunzioni.addProprieta("Inferiore Sinistra", GiunzioneInfSx.TipoGiunzione)
            DDX_SectionGiunzioni.addProprieta("Superiore Sinistra", GiunzioneSupSx.TipoGiunzione)
            DDX_SectionGiunzioni.addProprieta("Superiore Destra", GiunzioneSupDx.TipoGiunzione)
            DDX_SectionGiunzioni.addProprieta("Inferiore Destra", GiunzioneInfDx.TipoGiunzione)

            DDX_SectionGiunzioni.addProprieta("Profilo Inferiore Sx", GiunzioneInfSx.TipoProfilo)
            DDX_SectionGiunzioni.addProprieta("Profilo Superiore Sx", GiunzioneSupSx.TipoProfilo)
            DDX_SectionGiunzioni.addProprieta("Profilo Superiore Dx", GiunzioneSupDx.TipoProfilo)
            DDX_SectionGiunzioni.addProprieta("Profilo Inferiore Dx", GiunzioneInfDx.TipoProfilo)

            _DDX_Definition.addDDXSection(DDX_SectionGiunzioni)

        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per le giunzioni dell'anta:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts a handle side into the Verso code: right "3", left "2", top "1", bottom "4". Any
    ''' other value gives Nothing, which callers treat as "write no Verso".
    ''' </summary>
    Private Function getVersoAperturaDDX_da_LatoManiglia(LatoManiglia As SerramentoTYPE.LatoManiglia) As String
        Dim strVerso As String

        If utility.IsNothing(LatoManiglia) Then
            strVerso = Nothing
        Else
            Select Case LatoManiglia
                Case SerramentoTYPE.LatoManiglia.ManigliaDestra
                    strVerso = "3"
                Case SerramentoTYPE.LatoManiglia.ManigliaSinistra
                    strVerso = "2"
                Case SerramentoTYPE.LatoManiglia.ManigliaSopra
                    strVerso = "1"
                Case SerramentoTYPE.LatoManiglia.ManigliaSotto
                    strVerso = "4"
                Case Else
                    strVerso = Nothing
            End Select
        End If

        Return strVerso
    End Function

    ''' <summary>
    ''' Processes one frame's interior. A fresh Telaio_ConInfoDDX per frame restarts divider
    ''' numbering (MONTANTINO1 and up) and light numbering. The list of current lights is seeded
    ''' with the frame's first light, and the light tree is then walked from it.
    ''' </summary>
    Private Sub addDDXSections_x_StrutturaInternaDelTelaio(Telaio As Telaio)
        Dim TelaioDDX As New Telaio_ConInfoDDX(Telaio, _StrutturaSerramento_ConInfoDDX)

        Dim Luce1 As Luce = Telaio.getLuce1()
        TelaioDDX.lista_SubLuci.Add(Luce1)

        addDDXSections_x_Luce(TelaioDDX, Luce1)
    End Sub

    ''' <summary>
    ''' For one light, writes in this order: plinths if any, glazing bars when the panel has a code
    ''' other than empty or "NO", then what the filling type needs. A panel drawn as "STOF" gets
    ''' slats, a divided light recurses into its sub-lights, and empty or sash-filled lights add
    ''' nothing.
    ''' </summary>
    Private Sub addDDXSections_x_Luce(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce)
        If Not utility.IsNothing(Luce.listaZoccoli) AndAlso Luce.listaZoccoli.Count > 0 Then
            addDDXSections_x_ZoccoliDelTelaio_Type4(TelaioDDX, Luce)
        End If

        If Not utility.IsNothing(Luce.getPannello()) Then
            Dim pannelloLuce As Pannello = Luce.getPannello()
            If Not String.IsNullOrEmpty(pannelloLuce.INGLESINA_CODICE) AndAlso pannelloLuce.INGLESINA_CODICE <> "NO" Then
                addDDXSections_x_InglesineDelTelaio(TelaioDDX, Luce)
            End If
        End If

        Pannello.NOTA_TipoDisegno()

        Select Case Luce.getTipoRiempimento()
            Case Luce.TipoRiempimentoENUM.Pannello
                If Luce.getPannello().GetTipoDisegno() = "STOF" Then
                    addDDXSections_x_LuceConStecche(TelaioDDX, Luce)
                End If

            Case Luce.TipoRiempimentoENUM.LuceConSubLuci
                addDDXSections_x_LuceConDivisori(TelaioDDX, Luce)

            Case Luce.TipoRiempimentoENUM.Vuota, Luce.TipoRiempimentoENUM.Ante
                'nessuna sezione da aggiungere

            Case Else
                ' A filling type outside the four handled ones stops generation.
                Throw New Exception("Errore durante la generazione dei comandi per la luce: tipo di riempimento non gestito!")
        End Select
    End Sub

    ''' <summary>
    ''' Supports exactly one divider per light, vertical or horizontal. More than one divider, or a
    ''' special divider, stops generation.
    ''' </summary>
    Private Sub addDDXSections_x_LuceConDivisori(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce)
        If Luce.listaDivisori().Count > 1 Then
            Throw New Exception("Opzione non ancora supportata: luce con più divisori!")
        End If

        Dim Div As Divisore = Luce.listaDivisori()(0)

        If Div.getTipoDivisore() = Divisore.tipoDivisoreENUM.Montante Then
            addDDXSections_x_LuceConMontante(TelaioDDX, Luce, Div)
        ElseIf Div.getTipoDivisore() = Divisore.tipoDivisoreENUM.Traverso Then
            addDDXSections_x_LuceConTraverso(TelaioDDX, Luce, Div)
        Else
            Throw New Exception("Opzione non supportata: luce con divisore speciale!")
        End If

        ' The divided light is replaced in the list of current lights by its sub-lights, appended
        ' at the end. With lights [L1], splitting L1 into A and B gives [A, B], and later lookups
        ' number these according to BridgeDDX ordering.
        TelaioDDX.lista_SubLuci.Remove(Luce)
        For Each SubLuce In Luce.listaSubLuci
            TelaioDDX.lista_SubLuci.Add(SubLuce)
        Next

        ' Recursion runs only after the list is updated, so sub-lights can find their own number
        ' when their sections are written.
        For Each SubLuce In Luce.listaSubLuci
            addDDXSections_x_Luce(TelaioDDX, SubLuce)
        Next
    End Sub

    ''' <summary>
    ''' The divider is added to lista_Montantini before its section is built, so the section name
    ''' uses the updated count.
    ''' </summary>
    Private Sub addDDXSections_x_LuceConMontante(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce, Div As Divisore)
        TelaioDDX.lista_Montantini.Add(Div)
        addDDXSections_x_DivisoreVerticale(TelaioDDX, Luce, Div)
    End Sub

    ''' <summary>
    ''' A horizontal divider uses type 3 only when it splits the frame's first light and is measured
    ''' from the bottom edge or from the outer bottom. Every other horizontal divider goes to the
    ''' type 0 builder.
    ''' </summary>
    Private Sub addDDXSections_x_LuceConTraverso(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce, Div As Divisore)
        TelaioDDX.lista_Montantini.Add(Div)

        Dim isTraversoType3 As Boolean = False
        If Not Luce.isLuce1DelTelaio() Then
            isTraversoType3 = False
        ElseIf Div.getRiferimento() = SerramentoTYPE.TipoRiferimento.TelaioBordoINF OrElse Div.getRiferimento() = SerramentoTYPE.TipoRiferimento.EsternoTelaioINF Then
            isTraversoType3 = True
        Else
            isTraversoType3 = False
        End If

        If isTraversoType3 Then
            addDDXSections_x_TraversoDelTelaio_Type3(TelaioDDX, Luce, Div)
        Else
            addDDXSections_x_TraversoDelTelaio_Type0(TelaioDDX, Luce, Div)
        End If
    End Sub

    ''' <summary>
    ''' Writes a slat section named after the frame with a counter starting at 0, for example
    ''' TELAIO_STECCHE0 and then TELAIO_STECCHE1. FreeRgn holds the light's number in this frame.
    ''' </summary>
    Private Sub addDDXSections_x_LuceConStecche(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce)
        Dim NomeSezione As String = TelaioDDX.getNomeTelaio_x_DDX() & "_STECCHE" & TelaioDDX.indiceInserimentoStecche.ToString()
        TelaioDDX.indiceInserimentoStecche += 1

        Dim DDX_SectionStecche As New DDX_Section(NomeSezione)
        DDX_SectionStecche.addProprieta("FreeRgn", TelaioDDX.getNumeroDellaLuce_x_DDX(Luce))

        _DDX_Definition.addDDXSection(DDX_SectionStecche)
    End Sub

    ''' <summary>
    ''' One bar in total gives a single bar, and bars in both directions give a grid. Other
    ''' combinations, such as two verticals only, write nothing. Any exception here stops
    ''' generation with an error.
    ''' </summary>
    Private Sub addDDXSections_x_InglesineDelTelaio(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce)
        Try
            Dim inglesinaPannello As Inglesina = Luce.getPannello().inglesina
            ' A panel without an inglesina object writes nothing, even though its code passed the
            ' check in addDDXSections_x_Luce.
            If utility.IsNothing(inglesinaPannello) Then Return

            If inglesinaPannello.numeroTraversi + inglesinaPannello.numeroMontanti = 1 Then
                addDDXSection_x_InglesinaSingola_DelTelaio(TelaioDDX, Luce)
            ElseIf inglesinaPannello.numeroTraversi > 0 And inglesinaPannello.numeroMontanti > 0 Then
                addDDXSection_x_InglesineMultiple_DelTelaio(TelaioDDX, Luce)
            End If
        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per le inglesine:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one glazing bar as a MONTANTINO section. MainType is 1 for a vertical bar and 0 for a
    ''' horizontal one, with Riportato and Gruppo set to 1 and Grid to 0. The bar is added to
    ''' lista_Montantini first, so in a frame with one earlier divider it becomes
    ''' TELAIO_MONTANTINO2.
    ''' </summary>
    Private Sub addDDXSection_x_InglesinaSingola_DelTelaio(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce)
        TelaioDDX.lista_Montantini.Add(Luce.getPannello().inglesina)

        Dim inglesinaPannello As Inglesina = Luce.getPannello().inglesina
        Dim NomeSezione As String = TelaioDDX.getNomeTelaio_x_DDX() & "_MONTANTINO" & TelaioDDX.lista_Montantini.Count.ToString()

        Dim DDX_SectionInglesina As New DDX_Section(NomeSezione)
        DDX_SectionInglesina.addProprieta("FreeRgn", TelaioDDX.getNumeroDellaLuce_x_DDX(Luce))
        If inglesinaPannello.numeroMontanti = 1 Then
            DDX_SectionInglesina.addProprieta("MainType", 1)
        Else
            DDX_SectionInglesina.addProprieta("MainType", 0)
        End If
        DDX_SectionInglesina.addProprieta("Riportato", 1)
        DDX_SectionInglesina.addProprieta("Gruppo", 1)
        DDX_SectionInglesina.addProprieta("Grid", 0)

        ' The section value is repeated once per bar, each copy followed by a space; one bar of
        ' section 20 gives "20 ".
        Dim strSezioni As String = ""
        For i As Integer = 1 To inglesinaPannello.numeroMontanti + inglesinaPannello.numeroTraversi
            strSezioni = strSezioni & inglesinaPannello.sezione.ToString() & " "
        Next
        DDX_SectionInglesina.addProprieta("Sezione", strSezioni)

        If inglesinaPannello.numeroMontanti > 0 Then
            ' Column criteria have each ":" replaced by a space, so "1:1" becomes "1 1".
            DDX_SectionInglesina.addProprieta("Luci", inglesinaPannello.criterioRipartizioneColonne.Replace(":", " "))
        End If

        If inglesinaPannello.numeroTraversi > 0 Then
            Dim strLuci As String = ""
            ' Row criteria are split on ":", reversed and joined with trailing spaces, so "1:2"
            ' becomes "2 1 ". The row order is therefore inverted relative to the stored
            ' criterion.
            Dim righe As String() = inglesinaPannello.criterioRipartizioneRighe.Split(":")
            Array.Reverse(righe)
            For Each riga As String In righe
                strLuci = strLuci & riga & " "
            Next
            DDX_SectionInglesina.addProprieta("Luci", strLuci)
        End If

        _DDX_Definition.addDDXSection(DDX_SectionInglesina)
    End Sub

    ''' <summary>
    ''' Writes a grid of glazing bars as one MONTANTINO section with Grid 1, fixed DispType and
    ''' FirstOnX, and the bar counts. Column spacing goes to StepX and reversed row spacing to
    ''' StepY, converted the same way as for a single bar.
    ''' </summary>
    Private Sub addDDXSection_x_InglesineMultiple_DelTelaio(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce)
        TelaioDDX.lista_Montantini.Add(Luce.getPannello().inglesina)

        Dim inglesinaPannello As Inglesina = Luce.getPannello().inglesina
        Dim NomeSezione As String = TelaioDDX.getNomeTelaio_x_DDX() & "_MONTANTINO" & TelaioDDX.lista_Montantini.Count.ToString()

        Dim DDX_SectionInglesina As New DDX_Section(NomeSezione)
        DDX_SectionInglesina.addProprieta("FreeRgn", TelaioDDX.getNumeroDellaLuce_x_DDX(Luce))
        DDX_SectionInglesina.addProprieta("MainType", 0)
        DDX_SectionInglesina.addProprieta("Riportato", 1)
        DDX_SectionInglesina.addProprieta("Grid", 1)
        DDX_SectionInglesina.addProprieta("DispType", 1)
        DDX_SectionInglesina.addProprieta("FirstOnX", 0)
        DDX_SectionInglesina.addProprieta("Mont", inglesinaPannello.numeroMontanti)
        DDX_SectionInglesina.addProprieta("Trav", inglesinaPannello.numeroTraversi)

        Dim strSezioni As String = ""
        ' Example: 2 vertical and 1 horizontal bars of section 20 give "20 20 20 ".
        For i As Integer = 1 To inglesinaPannello.numeroMontanti + inglesinaPannello.numeroTraversi
            strSezioni = strSezioni & inglesinaPannello.sezione.ToString() & " "
        Next
        DDX_SectionInglesina.addProprieta("Sezione", strSezioni)

        If inglesinaPannello.numeroMontanti > 0 Then
            DDX_SectionInglesina.addProprieta("StepX", inglesinaPannello.criterioRipartizioneColonne.Replace(":", " "))
        End If

        If inglesinaPannello.numeroTraversi > 0 Then
            Dim strLuci As String = ""
            Dim righe As String() = inglesinaPannello.criterioRipartizioneRighe.Split(":")
            Array.Reverse(righe)
            For Each riga As String In righe
                strLuci = strLuci & riga & " "
            Next
            DDX_SectionInglesina.addProprieta("StepY", strLuci)
        End If

        _DDX_Definition.addDDXSection(DDX_SectionInglesina)
    End Sub

    Private Sub addDDXSections_x_TraversoDelTelaio_Type0(TelaioDDX As Telaio_ConInfoDDX, Luce As Luce, Div As Divisore)
    End Sub

    ''' <summary>
    ''' Writes a vertical divider as MainType 1 and Direzione 1. The name suffix is the count of
    ''' lista_Montantini, which the caller has already increased, so the first divider in a sash is
    ''' ANTA1_MONTANTINO1.
    ''' </summary>
    Private Sub addDDXSections_x_DivisoreVerticale(TelaioDDX As Telaio_ConInfoDDX, LuceDaDividere As Luce, Div As Divisore)
        ' When the divider is linked to another one, section and distance are taken from the
        ' linked divider.
        If Not utility.IsNothing(Div.getLinkedDivisore()) Then Div = Div.getLinkedDivisore()

        Dim NomeSezione As String = TelaioDDX.getNomeTelaio_x_DDX() & "_MONTANTINO" & TelaioDDX.lista_Montantini.Count.ToString()

        Dim DDX_SectionDivisore As New DDX_Section(NomeSezione)
        DDX_SectionDivisore.addProprieta("FreeRgn", TelaioDDX.getNumeroDellaLuce_x_DDX(LuceDaDividere))
        DDX_SectionDivisore.addProprieta("MainType", 1)
        DDX_SectionDivisore.addProprieta("Direzione", 1)
        DDX_SectionDivisore.addProprieta("Sezione", Div.getSezione())

        ' For the left-edge reference, the frame's minimum X is subtracted so the distance becomes
        ' relative to the frame. When the dimension is not taken from the left, the divider's
        ' delta to its left edge is added. Example: 400 with XMin 20 and quota from the left gives
        ' 380.
        Dim Distanza As Decimal = Div.getDistanza_Riferimento_Quota()
        If Div.getRiferimento() = SerramentoTYPE.TipoRiferimento.TelaioBordoSX Then
            Distanza -= TelaioDDX.getTelaio().getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().XMin.Value
            If Div.getTipoQuota() <> SerramentoTYPE.TipoQuota.Sinistra Then
                Distanza += Div.getDelta_DaQuota_ABordoSX()
            End If
            ' The "#abs" format rounds to a whole number and appends the literal text "abs", so
            ' 380 gives "380abs". A zero distance gives just "abs", since # prints no digit for
            ' zero.
            DDX_SectionDivisore.addProprieta("Distanza", Distanza.ToString("#abs"))

        ElseIf Div.getRiferimento() = SerramentoTYPE.TipoRiferimento.AdattaAllaLuce_DEPRECATO Then
            ' The old "adapt to light" reference always writes a plain distance of 50, without the
            ' "abs" suffix.
            Distanza = 50
            DDX_SectionDivisore.addProprieta("Distanza", Distanza)

        Else
            ' Any other reference stops generation.
            Throw New Exception("Anomalia nella gestione dei divisori: caso non supportato per Type=1")
        End If

        _DDX_Definition.addDDXSection(DDX_SectionDivisore)
    End Sub

    ''' <summary>
    ''' Writes a horizontal divider as MainType 3, measured from the bottom. A bottom-edge reference
    ''' keeps the distance. An outer-bottom reference subtracts the frame's minimum Y. When the
    ''' dimension is not taken from the top, the divider's delta to its top edge is added. Example:
    ''' 600 from the outer bottom with YMin 20 and quota from the top gives 580.
    ''' </summary>
    Private Sub addDDXSections_x_TraversoDelTelaio_Type3(TelaioDDX As Telaio_ConInfoDDX, LuceDaDividere As Luce, Div As Divisore)
        Dim NomeSezione As String = TelaioDDX.getNomeTelaio_x_DDX() & "_MONTANTINO" & TelaioDDX.lista_Montantini.Count.ToString()

        Dim DDX_SectionTraverso As New DDX_Section(NomeSezione)
        DDX_SectionTraverso.addProprieta("FreeRgn", TelaioDDX.getNumeroDellaLuce_x_DDX(LuceDaDividere))
        DDX_SectionTraverso.addProprieta("MainType", 3)
        DDX_SectionTraverso.addProprieta("Sezione", Div.getSezione())

        Dim Distanza As Decimal = Div.getDistanza_Riferimento_Quota()
        If Div.getRiferimento() <> SerramentoTYPE.TipoRiferimento.TelaioBordoINF Then
            If Div.getRiferimento() = SerramentoTYPE.TipoRiferimento.EsternoTelaioINF Then
                Distanza -= TelaioDDX.getTelaio().getBordoEsterno().getEstremiDeiVertici_IgnoraBordoArcuato().YMin.Value
            Else
                Throw New Exception("Anomalia nella gestione dei divisori: caso non supportato per Type=3")
            End If
        End If

        If Div.getTipoQuota() <> SerramentoTYPE.TipoQuota.Superiore Then
            Distanza += Div.getDelta_DaQuota_ABordoSup()
        End If

        ' The distance is written as a plain number, unlike vertical dividers, which use the "abs"
        ' suffix.
        DDX_SectionTraverso.addProprieta("Distanza", Distanza)

        _DDX_Definition.addDDXSection(DDX_SectionTraverso)
    End Sub

    ''' <summary>
    ''' Writes all plinths of one light as a single MONTANTINO section with MainType 4 and Direzione
    ''' 4. Only the first plinth is added to lista_Montantini, so several plinths take up one
    ''' MONTANTINO number.
    ''' </summary>
    Private Sub addDDXSections_x_ZoccoliDelTelaio_Type4(TelaioDDX As Telaio_ConInfoDDX, LuceConZoccoli As Luce)
        TelaioDDX.lista_Montantini.Add(LuceConZoccoli.listaZoccoli(0))

        Dim NomeSezione As String = TelaioDDX.getNomeTelaio_x_DDX() & "_MONTANTINO" & TelaioDDX.lista_Montantini.Count.ToString()

        Dim DDX_SectionZoccoli As New DDX_Section(NomeSezione)
        DDX_SectionZoccoli.addProprieta("FreeRgn", TelaioDDX.getNumeroDellaLuce_x_DDX(LuceConZoccoli))
        DDX_SectionZoccoli.addProprieta("MainType", 4)
        DDX_SectionZoccoli.addProprieta("Direzione", 4)
        DDX_SectionZoccoli.addProprieta("Numero", LuceConZoccoli.getNumeroZoccoli())

        ' Sections are joined with single spaces and no trailing space: three plinths of 50 give
        ' "50 50 50".
        Dim strSezioni As String = ""
        For Each Zoccolo As Affiancato In LuceConZoccoli.listaZoccoli
            If Not String.IsNullOrEmpty(strSezioni) Then strSezioni &= " "
            strSezioni &= DDX_Property.getValue_AsString(Zoccolo.getSezione())
        Next
        DDX_SectionZoccoli.addProprieta("Sezione", strSezioni)

        _DDX_Definition.addDDXSection(DDX_SectionZoccoli)
    End Sub

    ''' <summary>
    ''' Writes PRJINFO with quantity, customer, site position as Commessa, and notes. The values are
    ''' written even when empty.
    ''' </summary>
    Private Sub addDDXSection_x_PrjInfo()
        Try
            Dim DDX_SectionPrjInfo As New DDX_Section("PRJINFO")
            DDX_SectionPrjInfo.addProprieta("Quantita", _qta)
            DDX_SectionPrjInfo.addProprieta("Cliente", _BridgeDDX.getCustomer())
            DDX_SectionPrjInfo.addProprieta("Commessa", _posizioneInCantiere)
            DDX_SectionPrjInfo.addProprieta("Note", _BridgeDDX.getNote())

            _DDX_Definition.addDDXSection(DDX_SectionPrjInfo)

        Catch ex As Exception
            Throw New Exception("Errore durante la definizione dei comandi per la sezione 'PRJINFO':" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ordered container for the sections of one run. The list is returned as is, so the serializer
    ''' sees sections in the order they were added.
    ''' </summary>
    Private Class DDX_DefinizioneDelSerramento

        Private _sezioni As List(Of DDX_Section)

        Sub New()
            _sezioni = New List(Of DDX_Section)
        End Sub

        Friend Sub addDDXSection(Sezione As DDX_Section)
            ' A Nothing section is ignored rather than stored, so the serializer never meets a
            ' null entry.
            If Not utility.IsNothing(Sezione) Then _sezioni.Add(Sezione)
        End Sub

        Friend Sub addDDXSections(Sections As List(Of DDX_Section))
            ' A Nothing or empty list adds nothing; otherwise sections are appended in their list
            ' order.
            If utility.IsNothing(Sections) OrElse Sections.Count = 0 Then Return
            _sezioni.AddRange(Sections)
        End Sub

        Friend Function getSections() As List(Of DDX_Section)
            Return _sezioni
        End Function

    End Class

    ''' <summary>
    ''' Named group of properties. Properties keep their insertion order, and the same name may be
    ''' added twice, producing two entries in the output.
    ''' </summary>
    Private Class DDX_Section

        Private _Name As String
        Private _listaProperties As List(Of DDX_Property)

        Friend Sub New(Nome As String)
            _Name = Nome
            _listaProperties = New List(Of DDX_Property)
        End Sub

        Friend Function getSectionName() As String
            Return _Name
        End Function

        Friend Sub addProprieta(Nome As String, Valore As Object)
            Dim Proprieta = New DDX_Property(Nome, Valore)
            _listaProperties.Add(Proprieta)
        End Sub

        Friend Sub addProprieta(Proprieta As DDX_Property)
            _listaProperties.Add(Proprieta)
        End Sub

        Friend Function getListaProprieta() As List(Of DDX_Property)
            Return _listaProperties
        End Function

    End Class

    Private Class Parametro
        Friend Nome As String
        Friend Valore As String
    End Class

    ''' <summary>
    ''' One name/value pair. The value is kept as an Object and turned into text only when the
    ''' section is serialized.
    ''' </summary>
    Private Class DDX_Property

        Private _PropertyName As String
        Private _PropertyValue As Object

        Friend Sub New(PropertyName As String, PropertyValue As Object)
            _PropertyName = PropertyName
            _PropertyValue = PropertyValue
        End Sub

        Friend Function getPropertyName() As String
            Return _PropertyName
        End Function

        Friend Function getValue_AsString() As String
            Return getValue_AsString(_PropertyValue)
        End Function

        ''' <summary>
        ''' Nothing becomes an empty string; any other value, Integer included, goes through CStr.
        ''' The plinth builder also uses this Shared form for single values.
        ''' </summary>
        Friend Shared Function getValue_AsString(value As Object) As String
            If utility.IsNothing(value) Then
                Return ""
            ElseIf (TypeOf (value) Is Integer) Then
                Return CStr(value)
            Else
                Return CStr(value)
            End If
        End Function

    End Class

    ''' <summary>
    ''' Keeps the item-ID to section-name pairs for one run. Builders use it both to record names
    ''' and to look up a parent's name when naming child sections.
    ''' </summary>
    Private Class StrutturaSerramento_ConInfoDDX

        Friend _strutturaSerramento As StrutturaSerramento

        Private _DDX_Mapping As Dictionary(Of String, String)

        Public Sub New(strutturaSerramento As StrutturaSerramento)
            Me._DDX_Mapping = New Dictionary(Of String, String)
            _strutturaSerramento = strutturaSerramento
        End Sub

        Friend Function getDDXMappingDictionary() As Dictionary(Of String, String)
            Return _DDX_Mapping
        End Function

        ''' <summary>
        ''' The last mapping for an ID wins, so re-registering an item never throws.
        ''' </summary>
        Friend Sub AddMapping(Agile_ID As String, Ddx_ID As String)
            If _DDX_Mapping.ContainsKey(Agile_ID) Then
                _DDX_Mapping(Agile_ID) = Ddx_ID
            Else
                _DDX_Mapping.Add(Agile_ID, Ddx_ID)
            End If
        End Sub

        ''' <summary>
        ''' An unmapped item gives "???", which then appears inside generated section and panel
        ''' names instead of raising an error.
        ''' </summary>
        Friend Function getDdxID_x_SerItem(SerItem As SerItem) As String
            Dim ID As String
            If _DDX_Mapping.ContainsKey(SerItem.getID()) Then
                ID = _DDX_Mapping(SerItem.getID())
            Else
                ID = "???"
            End If
            Return ID
        End Function

    End Class

    ''' <summary>
    ''' Per-frame working state for the interior walk. It holds the elements numbered as MONTANTINO,
    ''' the lights currently present after divisions, and the slat counter. A new instance is made
    ''' for every frame.
    ''' </summary>
    Private Class Telaio_ConInfoDDX

        Private _telaio As Telaio

        Private _StrutturaSerramento_ConInfoDDX As StrutturaSerramento_ConInfoDDX

        Friend lista_DivisoriCentrali As New List(Of Divisore)
        ''' <summary>
        ''' Holds dividers, glazing bars and the first plinth of each plinth set. Its count right
        ''' after an addition gives the next MONTANTINO number.
        ''' </summary>
        Friend lista_Montantini As New List(Of SerItem)
        ''' <summary>
        ''' Lights currently present in the frame. A divided light is removed and its sub-lights
        ''' appended, and this list is what light numbers are computed from.
        ''' </summary>
        Friend lista_SubLuci As New List(Of Luce)

        ''' <summary>
        ''' Starts at 0 and is increased after each use, so slat sections are numbered from 0 while
        ''' MONTANTINO sections start at 1.
        ''' </summary>
        Friend indiceInserimentoStecche As Integer = 0

        Public Sub New(Telaio As Telaio, StrutturaSerramento_ConInfoDDX As StrutturaSerramento_ConInfoDDX)
            _telaio = Telaio
            _StrutturaSerramento_ConInfoDDX = StrutturaSerramento_ConInfoDDX
        End Sub

        Friend Function getTelaio() As Telaio
            Return _telaio
        End Function

        ''' <summary>
        ''' Asks BridgeDDX to order the current lights and returns the index paired with the
        ''' matching light. A light not in the list yields Nothing, which an Integer function
        ''' returns as 0.
        ''' </summary>
        Friend Function getNumeroDellaLuce_x_DDX(Luce As Luce) As Integer
            For Each DDX_LuceWithIndex In BridgeDDX.getListaLuciOrdinate_by_DDXIndex(lista_SubLuci)
                If (Luce.Equals(DDX_LuceWithIndex.Luce)) Then
                    Return DDX_LuceWithIndex.DDXIndex
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' The main frame is named by its own mapping ("TELAIO"); a sash frame is named by its
        ''' sash's mapping (for example "ANTA2"). Both mappings must exist before the frame's
        ''' sections are built.
        ''' </summary>
        Friend Function getNomeTelaio_x_DDX() As String
            Dim strNomeTelaio As String

            If _telaio.isTelaioDelSerramento() Then
                strNomeTelaio = _StrutturaSerramento_ConInfoDDX.getDdxID_x_SerItem(_telaio)
            Else
                strNomeTelaio = _StrutturaSerramento_ConInfoDDX.getDdxID_x_SerItem(_telaio.getAnta())
            End If

            Return strNomeTelaio

        End Function

    End Class

    ''' <summary>
    ''' Serializes a definition into the nested-brace command. Layout breaks depend only on the flag
    ''' passed at construction.
    ''' </summary>
    Private Class CommandStringBuilder_ForAPI

        Private _OpzioneGeneraTestoLeggibile As Boolean = False

        Friend Sub New(OpzioneGeneraTestoLeggibile As Boolean)
            _OpzioneGeneraTestoLeggibile = OpzioneGeneraTestoLeggibile
        End Sub

        ''' <summary>
        ''' Wraps all sections in one pair of braces and separates them with commas. An empty
        ''' definition gives "{}".
        ''' </summary>
        Friend Function getCmdString_from_Definizione(DDX_Def As DDX_DefinizioneDelSerramento) As String
            Dim cmdString As String = ""

            cmdString = "{"

            ' index starts at -1, so the first pass only sets it to 0 and writes no comma; every
            ' later pass writes a comma, plus a line break when readable output is on.
            Dim index As Integer = -1
            For Each DDX_Sez In DDX_Def.getSections()
                If index <> 0 Then
                    index = 0
                Else
                    cmdString += ","
                    If _OpzioneGeneraTestoLeggibile Then cmdString += vbCrLf
                End If
                cmdString += "" & getCmdString_from_Sezione(DDX_Sez)
            Next

            cmdString += "}"

            Return cmdString

        End Function

        ''' <summary>
        ''' Produces {"NAME",{ then the properties separated by commas, then }}. A section with no
        ''' properties gives {"NAME",{}}.
        ''' </summary>
        Private Function getCmdString_from_Sezione(DDX_Sez As DDX_Section) As String
            Dim cmdString As String = ""

            cmdString = "{""" & DDX_Sez.getSectionName() & """,{"
            If _OpzioneGeneraTestoLeggibile Then cmdString += vbCrLf

            Dim index As Integer = -1
            For Each DDX_Param In DDX_Sez.getListaProprieta()
                If index <> 0 Then
                    index = 0
                Else
                    cmdString += ","
                    If _OpzioneGeneraTestoLeggibile Then cmdString += vbCrLf
                End If
                ' Name and value are placed between double quotes, giving for example
                ' {"Larghezza","1400"}.
                cmdString += "" & "{""" & DDX_Param.getPropertyName() & """,""" & DDX_Param.getValue_AsString() & """}"
            Next

            If _OpzioneGeneraTestoLeggibile Then cmdString += vbCrLf
            cmdString += "}}"

            Return cmdString

        End Function

    End Class

#End Region

#Region "Metodi di conversione dei dati DDX"

    ''' <summary>
    ''' Maps the shape to the Tipologia code: rectangle "0", both arc shapes "1", and a trapezoid
    ''' "4" or "5" depending on which side is taller.
    ''' </summary>
    Private Shared Function getCodiceForma(ByRef strutturaSer As StrutturaSerramento) As String
        Dim FORMA0_RETTANGOLARE As String = "0"
        Dim FORMA1_ARCO As String = "1"
        Dim FORMA4_TRAPEZIO_IN_SOPRA As String = "4"
        Dim FORMA5_TRAPEZIO_IN_SOTTO As String = "5"

        Dim codiceForma As String = "?"

        Select Case (strutturaSer.forma)
            Case SerramentoTYPE.FormaSerramento.Rettangolare
                codiceForma = FORMA0_RETTANGOLARE

            Case SerramentoTYPE.FormaSerramento.Trapezio
                ' Example: H_SX 1000 and H_DX 1200 give "4"; swapping them gives "5"; equal
                ' heights give "?".
                If (strutturaSer.getH_DX > strutturaSer.getH_SX) Then
                    codiceForma = FORMA4_TRAPEZIO_IN_SOPRA

                ElseIf (strutturaSer.getH_SX > strutturaSer.getH_DX) Then
                    codiceForma = FORMA5_TRAPEZIO_IN_SOTTO

                Else
                    codiceForma = "?"

                End If

            Case SerramentoTYPE.FormaSerramento.ArcoRegolare, SerramentoTYPE.FormaSerramento.ArcoRibassato
                codiceForma = FORMA1_ARCO

            Case Else
                codiceForma = "?"

        End Select

        Return codiceForma

    End Function

    ''' <summary>
    ''' Builds the TRONCHETTI command list only for arc shapes and returns an empty string for
    ''' others. Sash commands are numbered first as TRONCHETTI 1, 2 and so on, and the frame command
    ''' takes the next number.
    ''' </summary>
    Private Shared Function getTronchetti_DEPRECATO(ByRef struct As StrutturaSerramento) As String
        Dim cmd As String = String.Empty
        Dim nomeComando As String
        Dim strListaComandi As String

        Dim TipoForma_x_CuiGeneraTronchetti = (struct.forma = SerramentoTYPE.FormaSerramento.ArcoRegolare OrElse
                                   struct.forma = SerramentoTYPE.FormaSerramento.ArcoRibassato)
        If Not TipoForma_x_CuiGeneraTronchetti Then
            cmd = String.Empty
            Return cmd
        End If

        '-----------------------------------------
        strListaComandi = String.Empty

        Dim listaCMD As List(Of ComandoDDX_API) = New List(Of ComandoDDX_API)

        'aggiungo uno ad uno i comandi per i tronchetti
        Dim index As Integer = 0

        'aggiungo i tronchetti dell'anta
        Dim listaAnte As List(Of Anta) = Nothing

        '----------------------

        'aggiungo i tronchetti del TELAIO (Telaio)
        Dim CMD_telaio As ComandoDDX_API = getListaComandiDDXAPI_Tronchetto_Telaio(struct)

        'aggiungo i tronchetti delle ante in ordine
        If Not listaAnte Is Nothing Then
            Dim CMD_Anta As ComandoDDX_API
            For Each anta As Anta In listaAnte
                If anta.hasBordoArcuato Then
                    CMD_Anta = getListaComandiDDXAPI_Tronchetto(
                        String.Format("ANTA{0}", anta.getAntaIndex()),
                        "TRAVERSO_SUP", anta.getSezione())
                    listaCMD.Add(CMD_Anta)
                End If
            Next

            ' After the loop, index equals the number of sash commands, so the frame command that
            ' follows is named with that count plus one.
            Dim len As Integer = listaCMD.Count - 1

            index = 0
            While index <= len

                nomeComando = String.Format("TRONCHETTI {0}", index + 1)
                strListaComandi = ComandoDDX_API.ConcatenaComando(strListaComandi, nomeComando, listaCMD(index))

                index += 1

            End While

        End If

        If Not CMD_telaio Is Nothing Then
            nomeComando = String.Format("TRONCHETTI {0}", index + 1)
            strListaComandi = ComandoDDX_API.ConcatenaComando(strListaComandi, nomeComando, CMD_telaio)
        End If

        Return strListaComandi

    End Function


    ''' <summary>
    ''' Returns a command for the frame's top rail using the structure's section, or Nothing when
    ''' the structure has no frame.
    ''' </summary>
    Private Shared Function getListaComandiDDXAPI_Tronchetto_Telaio(
                      ByRef struct As StrutturaSerramento) As ComandoDDX_API

        Dim CMD_telaio As ComandoDDX_API = Nothing

        'aggiungo i tronchetti del TELAIO (ovvero questo Telaio)
        If (Not struct.getTelaio() Is Nothing) Then
            CMD_telaio = getListaComandiDDXAPI_Tronchetto(
                            "TELAIO",
                            "TRAVERSO_SUP", struct.getSezione())

        End If

        Return CMD_telaio

    End Function

    ''' <summary>
    ''' Builds one TRONCHETTI entry with the given group, piece name and fixed section. All other
    ''' fields are fixed defaults, with Numero 1 and PezzoArco 1, the rest 0.
    ''' </summary>
    Private Shared Function getListaComandiDDXAPI_Tronchetto(group As String, name As String, section As Integer) As ComandoDDX_API

        Dim commandAPI As ComandoDDX_API = New ComandoDDX_API()

        commandAPI.addCDDX_API("Gruppo", group)
        commandAPI.addCDDX_API("Nome", name)

        commandAPI.addCDDX_API("PezzoArco", 1)
        commandAPI.addCDDX_API("Tipo", 0)

        commandAPI.addCDDX_API("Numero", 1)
        commandAPI.addCDDX_API("Forzatura", 0)

        commandAPI.addCDDX_API("Numero Minimo", 0)
        commandAPI.addCDDX_API("Allineamento", 0)

        commandAPI.addCDDX_API("TagliLatOrto", 0)
        commandAPI.addCDDX_API("Sezione Fissata", section)

        commandAPI.addCDDX_API("Grezzo Esterno", 0)
        commandAPI.addCDDX_API("Grezzo Interno", 0)

        commandAPI.addCDDX_API("Percentuali", 0)

        Return commandAPI

    End Function

#End Region

#Region "Comandi DDX per il file LOG"

    ''' <summary>
    ''' Builds the key=value lines for the log file, starting with a [Pr_n] header from riga. Text
    ''' values come from the manager's data manager and from _BridgeDDX, so a generation run on this
    ''' instance must come first. Size lines come last: width, then heights by shape, each checked
    ''' before it is written, so a failed check throws after the earlier lines have been collected.
    ''' </summary>
    Public Function getComandiDDX_x_FileLOG(
                    GestoreSerramento As GestoreStrutturaSerramento,
                    filePowPath As String, riga As Integer,
                    posizioneInCantiere As String, qta As Integer) As String

        Dim strComando As String
        Dim strValore As String

        NOTE_GestioneInformazioniAccessoriePerLaCommessa()

        '===============================================================

        Dim CMD As ComandiDDX = New ComandiDDX()

        '----------------------------------------------------

        strComando = "[Pr_" & riga.ToString() & "]"
        CMD.addCDDX(strComando)

        strComando = "MOD=" & filePowPath
        CMD.addCDDX(strComando)

        strComando = "QNT=" & qta
        CMD.addCDDX(strComando)

        '---------------------------------------------------

        'Verniciatura essenza!!!
        Dim essenzaEsterna As String = GestoreSerramento.getDataManager().evaluateExpression("DDX_getEssenzaEsterna()")
        If (Not String.IsNullOrEmpty(essenzaEsterna)) Then
            strComando = "MAT_ADV6=" & essenzaEsterna
            CMD.addCDDX(strComando)

            strComando = "MAT_ADV7=" & essenzaEsterna
            CMD.addCDDX(strComando)

        End If

        ' ORD, JOB, CUST, CFG, HRD and HRDLIB are always written, even with empty values. The keys
        ' that follow go through addParametroSeNonNullo and are dropped when empty.
        strComando = "ORD=" & GestoreSerramento.getDataManager().getCommessa()
        CMD.addCDDX(strComando)

        strComando = "JOB=" & posizioneInCantiere
        CMD.addCDDX(strComando)


        strComando = "CUST=" & _BridgeDDX.getCustomer()
        CMD.addCDDX(strComando)

        'FINITURE
        strValore = GestoreSerramento.getDataManager().evaluateExpression("DDX_GetFinituraInt()")
        addParametroSeNonNullo("FINI", strValore, CMD)

        strValore = GestoreSerramento.getDataManager().evaluateExpression("DDX_GetFinituraEst()")
        addParametroSeNonNullo("FINE", strValore, CMD)
        '--------------------------

        strValore = _BridgeDDX.getNote()
        addParametroSeNonNullo("NOTES", strValore, CMD)

        strComando = "CFG=" & _BridgeDDX.getCFG()
        CMD.addCDDX(strComando)

        strComando = "HRD=" & _BridgeDDX.getHRD()
        CMD.addCDDX(strComando)

        strComando = "HRDLIB=" & _BridgeDDX.getHRDLIB()
        CMD.addCDDX(strComando)

        'OPZIONI DI MAICOWIN
        strValore = GestoreSerramento.getDataManager().evaluateExpression("DDX_GetMW()")
        addParametroSeNonNullo("MW", strValore, CMD)

        'PINS
        strValore = _BridgeDDX.getCfgPins()
        addParametroSeNonNullo("PIN", strValore, CMD)

        strValore = _BridgeDDX.getFileLAV()
        addParametroSeNonNullo("LAV", strValore, CMD)

        strValore = _BridgeDDX.getFileLOG()
        If (Not String.IsNullOrEmpty(strValore)) Then addParametroSeNonNullo("LOG", strValore, CMD)

        strValore = _BridgeDDX.getFileMAC()

        addParametroSeNonNullo("MAC", strValore, CMD)

        developer.DDX_DaSistemareSubito()

        '--------------------------------------------------------------------------------

        Dim strutturaSer = GestoreSerramento.getStrutturaSerramento()

        'mi identifico
        If (strutturaSer.getL > 0) Then
            strComando = "WDT=" & strutturaSer.getL.ToString()
            CMD.addCDDX(strComando)

        Else
            Throw New Exception("StrutturaSerramento.getComandiDDX:" & vbCrLf & "L deve essere maggiore di zero.")

        End If

        If (utility.IsNothing(strutturaSer.forma)) Then Throw New Exception("StrutturaSerramento.getComandiDDX:" & vbCrLf & "è necessario definire la forma del serramento!")
        ' Both heights must be positive for every shape, even though a rectangle writes only the
        ' left one as HGT.
        If (strutturaSer.getH_SX <= 0 OrElse strutturaSer.getH_DX <= 0) Then Throw New Exception("StrutturaSerramento.getComandiDDX:" & vbCrLf & "i parametri H_SX e H_DX devono avere valori maggiori di zero!")

        Select Case (strutturaSer.forma)
            Case SerramentoTYPE.FormaSerramento.Rettangolare
                strComando = "HGT=" & strutturaSer.getH_SX.ToString()
                CMD.addCDDX(strComando)

            Case SerramentoTYPE.FormaSerramento.Trapezio
                strComando = "HGT_SX=" & strutturaSer.getH_SX.ToString()
                CMD.addCDDX(strComando)

                strComando = "HGT_DX=" & strutturaSer.getH_DX.ToString()
                CMD.addCDDX(strComando)

            ' Arcs write the shoulder height as the left height minus the rise. Example: H_SX
            ' 2000, rise 300 and width 1000 give HGT_SHD=1700 and ARR=300, because 300 is less
            ' than 1000/2. A zero rise, or one of at least half the width, stops the method.
            Case SerramentoTYPE.FormaSerramento.ArcoRegolare, SerramentoTYPE.FormaSerramento.ArcoRibassato
                Dim Hshd = strutturaSer.getH_SX - strutturaSer.getFRECCIA
                ' The conversion to Integer rounds a fractional result, with halves going to the
                ' nearest even number.
                strComando = "HGT_SHD=" & CType(Hshd, Integer).ToString()
                CMD.addCDDX(strComando)

                If (strutturaSer.getFRECCIA <> 0) Then
                    If (strutturaSer.getFRECCIA < (strutturaSer.getL / 2)) Then
                        strComando = "ARR=" & strutturaSer.getFRECCIA.ToString()
                        CMD.addCDDX(strComando)
                    Else
                        Throw New Exception("StrutturaSerramento.getComandiDDX:" & vbCrLf &
                                            "è necessario che il valore della frecciao sia minore della metà della larghezza del serramento!")
                    End If

                Else
                    Throw New Exception("StrutturaSerramento.getComandiDDX:" & vbCrLf & "è necessario il valore della freccia o corda dell'arco!")

                End If
            Case Else
                'nessun parametro aggiuntivo
        End Select

        '-----------------------------------------------

        Return CMD.getComandiDDX()

    End Function

    ''' <summary>
    ''' Adds comando=valore only when the value is neither Nothing nor empty.
    ''' </summary>
    Private Sub addParametroSeNonNullo(comando As String, valore As String, comandiDDX As ComandiDDX)
        If (Not String.IsNullOrEmpty(valore)) Then
            comandiDDX.addCDDX(comando & "=" & valore)
        End If
    End Sub

#End Region

#Region "API command def"

#Region "Definizione dei tronchetti"

    ''' <summary>
    ''' Accumulates {"name","value"} pairs separated by commas in pComandiDDXAPI; getComandiDDX_API
    ''' wraps the result in braces. Used to build the TRONCHETTI entries.
    ''' </summary>
    Public Class ComandoDDX_API
        Public pComandiDDXAPI As String

        Sub New()
            Me.clear()
        End Sub

        Private Sub clear()
            pComandiDDXAPI = Nothing
        End Sub

        ''' <summary>
        ''' Integer and Decimal values are turned into text and go through the String overload, so
        ''' each entry is quoted the same way.
        ''' </summary>
        Public Sub addCDDX_API(descrizione As String, valore As Integer)
            addCDDX_API(descrizione, CType(valore, String))
        End Sub

        Public Sub addCDDX_API(descrizione As String, valore As Decimal)
            addCDDX_API(descrizione, valore.ToString())
        End Sub

        Public Sub addCDDX_API(descrizione As String, valore As String)
            ' An empty name adds nothing. The value is wrapped in double quotes, giving
            ' {"Numero","1"}.
            If (String.IsNullOrEmpty(descrizione)) Then Return
            pComandiDDXAPI = ContatenaStringhe(pComandiDDXAPI, getComandoFormattatoFraParentesiGrafe(descrizione, """" & valore & """"))
        End Sub

        Friend Function getComandiDDX_API() As String
            Return "{" & pComandiDDXAPI & "}"
        End Function

        ''' <summary>
        ''' Wraps a non-empty list in braces; Nothing or an empty string is returned as is.
        ''' </summary>
        Public Shared Function FinalizzaStringaComandi(ByRef cmd As String) As String
            If (Not String.IsNullOrEmpty(cmd)) Then
                Return "{" & cmd & "}"

            End If

            Return cmd
        End Function

        Public Shared Function getComandoFormattatoFraParentesiGrafe(parametro As String, valore As String) As String
            Return "{""" & parametro & """," & valore & "}"
        End Function

        ''' <summary>
        ''' Joins with a comma only when both parts have text; an empty part returns the other
        ''' unchanged, so the first pair needs no special case.
        ''' </summary>
        Public Shared Function ContatenaStringhe(val1 As String, val2 As String) As String
            If (String.IsNullOrEmpty(val1)) Then Return val2
            If (String.IsNullOrEmpty(val2)) Then Return val1

            Return val1 & "," & val2

        End Function

        ''' <summary>
        ''' Appends {"name",{...pairs...}} to the source list, for example {"TRONCHETTI
        ''' 1",{{"Gruppo","TELAIO"},...}}.
        ''' </summary>
        Public Shared Function ConcatenaComando(ByRef source As String, name As String, ByRef cmd As ComandoDDX_API) As Object
            Return ContatenaStringhe(source, getComandoFormattatoFraParentesiGrafe(name, cmd.getComandiDDX_API))
        End Function
    End Class

#End Region

#End Region

#Region "DataType for HardCoded values"

    ''' <summary>
    ''' Numeric filling codes with names. The values are not contiguous: Bugna is 5.
    ''' </summary>
    Public Enum Riempimento
        Nessuno = 0
        Vetro = 1
        Pannello = 2
        Bugna = 5
    End Enum

    ''' <summary>
    ''' Named codes for central elements. The MainType literals written by this class (0, 1, 3, 4)
    ''' have the same values as Traverso, Montante, Centrale and Zoccoli here.
    ''' </summary>
    Public Class ElementoCentrale

        Enum Tipo
            Traverso = 0
            Montante = 1
            Affiancati = 2
            Centrale = 3
            Zoccoli = 4
        End Enum

        Enum Direzione
            Traverso_SxDx = 0
            Montante_SxDx = 1
            Traverso_DxSx = 2
            Montante_DxSx = 3
        End Enum

        Enum Gruppo
            Singolo = 0
            Multiplo = 1
        End Enum
        Enum Grid
            No = 0
            Si = 1
        End Enum

        Enum Riferimento
            Sx_Inf = 0
            Dx_Sup = 1
        End Enum

        Enum Riportato
            Massiccio = 0
            Riportato = 1
        End Enum


    End Class

#End Region
End Class
