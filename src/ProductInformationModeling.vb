Imports Newtonsoft.Json

''' <summary>
''' Serialization is opt-in: only members marked JsonProperty go into the JSON, so the NOTE subs and
''' CONST_VIEW_NAME are never written. Stored data depends on the JsonProperty strings. Renaming a
''' field leaves the JSON unchanged, but changing one of those strings does not.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class ProductInformationModeling

#Region "NOTE e DESCRIZIONE CONCETTUALE (da leggere obbligatoriamente!!!)"

#Region "Index dei commenti"

    ''' <summary>
    ''' This gives the reading order of the note subs below. Like every NOTE_ sub, it has an empty
    ''' body: the comments are the content, and a call does nothing.
    ''' </summary>
    Private Shared Sub NOTE_Index()

        'NOTE_Introduzione
        'NOTE_ConcettoDi_Elemento
        'NOTE_ConcettoDi_Vista
        'NOTE_Elementi_Accessori_Decori
        'NOTE_QualiInformazioniMemorizzare
        'NOTE_EsempiConcreti
        'NOTE_OttimizzazioneDeiDrawingCommands
        'NOTE_Draw_vs_Fill_vs_AddPath
    End Sub

#End Region

#Region "Elementi x vista"

    ''' <summary>
    ''' The purpose is to show the user, in graphic, text or symbol form, how many elements,
    ''' accessories and decorations each view holds.
    ''' </summary>
    Private Shared Sub NOTE_Introduzione()
        'Lo scopo è quello di informare l'utente con indicazioni di tipo: grafico, testuale o simbolico
        'l'utente che sta configurando un elemento di liberia, di quanti tipi di:
        '- elementi
        '- accessori
        '- decori
        'all'interno del singolo elemento e nelle varie viste sono presenti

        'Il sistema è nato per questo ma:
        'in particoalare riguardo i decori, lo scopo è studiato (già anche progettato), anche per essere possibilmente deputato
        'in futuro, ad una rappresentazione quasi-fotorealistica "moderna" del prodotto.

    End Sub

    ''' <summary>
    ''' An Element is the smallest part of the product that carries a data sheet. ElementType tells
    ''' elements, accessories and decorations apart in the data.
    ''' </summary>
    Public Shared Sub NOTE_ConcettoDi_Elemento()

        'Un Elemento costituisce la minima partizione del prodotto, al quale è possibile associare una scheda dati
        'e plusvalore al progetto (sia commerciale che costruttivo, sia lavorativo (e quindi statistico))

        'Nel caso specifico della finestra: un bancale, un montante, un quadrello, il cassonetto, ...
        'e nel caso specifico di una infissione o nel caso specifico dell'oggetto Serramento (per esempio)
        'gli elementi sono dati dalla somma di tali elementi di liberia

        'Ci sono alcuni elementi PARTICOLARI definiti nell'oggetto CellaVetro: il quale riassume una informazione morfologica
        'ovvero un foro quadrato, un foro circolare, un quadrello, una maniglia, fianco finestra, ovvero tutti gli
        'elementi costitutivi del prodotto

        'Perchè sono particolari e non sono "liberia" oppure "elementi semplici"?
        'La ragione riguarda il concetto stesso di Vista o di Simbologia.

        'Nel caso della finestra, l'elemento maniglia è "SEMPRE LUI STESSO" e si riconosce perchè:
        'ha sempre lo stesso disegno a simbolo della maniglia, ha sempre le stesse quotature, gli stessi spessori, lo stesso colore,...

        'Nel caso specifico dell'oggetto Serramento, è facile vedere che gli elementi cambiano (e si trasformano) elemento per elemento
        'che lo costituiscono.
        'Insomma: nel caso della finestra, è facilissimo (e immediatamente intuitivo) riconoscere che bancale, montante, quadrello, traverso
        'sono gli elementi che lo costituiscono.

        'Questo tipo di informazione, riguarda strettamente la ClassificazioneOggettuale, ovvero una vera e propria
        'classificazione delle categorie di oggetti (categorie di elementi, accessori o decori)
        'per esempio il bancale NORMALE, la maniglia del DIKE o la maniglia del SCRIGNO, oppure il quadrello di tipo A, di tipo B o di tipo C
        'che costituiscono le relative tipologie di prodotto

        'Nel caso della finestra non c'è mai confusione nel definire gli elementi che la costituiscono, perchè cambiano da un prodotto all'altro,
        'esattamente come succede (ma in modo più sofisticato) nel caso del serramento (finestra o portafinestra).

    End Sub

    ''' <summary>
    ''' An element and a view are kept separate: the same element gets its own drawing in each
    ''' associated view.
    ''' </summary>
    Private Shared Sub NOTE_ConcettoDi_Vista()

        'NON SI DEVE CONFONDERE O SOVRAPPORRE IL CONCETTO DI ELEMENTO, con il CONCETTO DI SIMBOLO.

        'Un Elemento di protagonista in "svariate" VISTE: che possono essere di diversi tipi
        '(i tipi principali sono sostanzialmente definiti a priori (noi come azienda ne siamo gli "inventori"))
        'Per esempio: possiamo immaginare immediatamente una vista del prodotto visto dall'alto (PIANTA)
        'oppure in Sezione Orizzontale (Sezione Inferiore o Sezione Superiore)
        'oppure in Vista Esterna oppure in Vista Interna

        'Se l'oggetto è agganciato in qualche modo anche ad una GEOMETRIA FISICA (diciamo 3D nella realtà fisica)
        'allora può essere vista in Assonometria 3D (qualunque essa sia,la più banale sarà quella Dimetrica o Isometrica)
        'oppure in un disegno CAD oppure in... ecc. ecc.

        'Una Vista e un Elemento:
        '1 - SI ASSOCIANO TRA LORO, che significa che un Elemento è "sempre" presente in tutte le vista "associate"
        '    se tale Elemento è "fisicamente" presente nel prodotto
        '2 - SI SEPARANO TRA LORO, che significa che un Elemento è "rappresentato" graficamente in ciascuno
        '    della vista "associata" (es. Bancale Esterno, Interno, Pianta, Sez. Inf. Sez. Sup. 3D....
        '    con ciascuna di esse "specifica" della vista stessa

        'Ogni Elemento può avere le proprie Viste (che sono appunto un "associazione logica") e possono, quindi,
        'svilupparsi in varie direzioni, esempi ANSI e menù ITALIANO; esempi Dxf,... ecc. ecc.

    End Sub

    ''' <summary>
    ''' Elements bound their parent and have a parent-child relation on two levels only. Accessories
    ''' and decorations have no such relation, and decorations may be moved in part.
    ''' </summary>
    Private Shared Sub NOTE_Elementi_Accessori_Decori()
        'Oltre alle pure e semplici differenze di caratteristiche, i concetti sono ben diversi

        'L'_ELEMENTO
        'Se siilustra la morfologia di un "elemento" si garantisce 3 caratteristiche fondamentali:

        '- è costante nella struttura interna DISEGNO e "PROPRIETA' ARBITRARIE nelle varie VIALE"
        '  es.: le sue proprietà variano, ma non il suo aspetto interno o grafico o simbolico

        '- è traslabile/spostabile/dislocabile/rimuovibile... interamente
        '  es.: il bancale si sposta "tutto intero" e più interventi su di esso non cambiano le sue "macro" peculiarità.

        '- è "limitante" (geometricamente) chi lo utilizza; cioè, non può essere maggiore di quello che lo installa
        '  es.: il bancale non supera la superficie del montante e dell'architrave, che gli andranno sopra

        '- può essere installato "tal quale" in più punti diversi dell'oggetto "genitore"
        '  es.: da un preventivo su quanti "oggetti" compaiono le stesse caratteristiche sugli elementi?

        'Sulla base di quanto esposto si osservano 2 concetti:
        'stabilità grafica e geometrica e ... 
        'relazione padre-figlio (su 2 livelli solamente)

        'L'_ACCESSORIO
        'Se siilustra la morfologia di un "accessorio" si garantisce 3 caratteristiche fondamentali:

        '- è costante nella terna: DIMENSIONE metrica e "DISEGNO CONTICNUO", nella stragrande maggioranza dei casi
        '  ma invariante nella sola PROPETA' CONSTANTI > le proprietà sono tutte immodificabili
        '  (hanno solo un colore e delle caratteristiche peculiari e non "arbitrari")

        '- è traslabile/spostabile/dislocabile/rimuovibile... interamente
        '  es.: la maniglia si sposta "tutto intero" e più interventi su di essa non cambiano le sue "macro" peculiarità.

        '- non limita, e può anche superare, chi lo utilizza
        '  es.: le cerniere possono sporgere anche di parecchio nello spazio,
        '  le maniglie possono sporgere nello spazio, possono coincidere o difettare...

        '- è "centrico" interamente (cioè tutto raggruppato attrono ad un "punto centrale di riferimento")
        '  es.: la maniglia, insieme alla sua "targhetta", le congiunzioni ad "L" sono "interamente centriche" 
        '  es.: discorso opposto per olive e cerniere

        '- può essere "intero" o "frazionato" ed eventualmente installato in più punto(i) dell'oggetto figlio
        '  es.: da un preventivo su quanti "oggetti" compaiono le stesse caratteristiche sugli elementi?

        'Sulla base di quanto esposto si osservano 2 concetti:
        'stabilità grafica e dimensionale e ... 
        'assenza di relazione padre-figlio

        'Il _DECORO
        'Se siilustra la morfologia di un "accessorio" si garantisce 3 caratteristiche fondamentali:

        '- è "arbitrario" nella terna: DIMENSIONE metrica e "DISEGNO DISCONTICNUO", nella stragrande maggioranza dei casi
        '  ma anche invariante nella struttura GRAFICA e SIMBOLICA interna, nella stragrande maggioranza dei casi
        '  ma le "proprietà" GRAFICHE sono tutte modificabili, così come le proprietà VISUALI, così sono modificabili
        '  le proprietà DIMENSIONALI e quelle LOGICHE

        '- è traslabile/spostabile/dislocabile/rimuovibile... anche "parzialmente"
        '  es.: le sinusoidi sono "parzialmente" movibili, una crepa è "interamente movibile" rispetto del "padre"

        '- non limita in alcun modo chi lo utilizza, assolutamente e alcun modo
        '  es.: alberi, crepe, casa, cespugli, semplici immagini "fotorealistiche", fotografie artistiche,...

        '- è di solito "disgiunto", cioè non direttamente collegato, all'oggetto che lo contiene (la stanza, la parete, il bancale,...)
        '  es.: le sinusoidi sono appoggiate su un qualcosa (es.: una sinusoide tracciata sopra una parete oppure ha pure larghezza e 
        '       forma proprie arbitrarie, nel caso in cui sia intrapposta alle pareti della stanza.

        '- può essere "intero" o "frazionato" ed eventualmente installato in più punto(i) dell'oggetto figlio, ma molto piè di rado
        '  es.: da un preventivo su quanti "oggetti" compaiono le stesse caratteristiche sugli elementi?

        'Sulla base di quanto esposto si osservano 2 concetti:
        'instabllità grafica e assenza di relazione padre-figlio

    End Sub

    Public Shared Sub NOTE_QualiInformazioniMemorizzare()

#Region "RIPETUTO ANCHE IN LIBERIA"

        'Nell'oggetto di VB:
        'VB_LibPIM_Proprieta?
        'Descrizione
        'Esempio

    End Sub
#End Region

    Public Shared Sub NOTE_EsempiConcreti()

#Region "RIPETUTO ANCHE IN LIBERIA"

        'Per le varnute alla fine:
        'note e commenti

    End Sub
#End Region

    ''' <summary>
    ''' The notes explain why DrawingCommands for glazing beads with a visible or enlarged border
    ''' are not reduced. Part of the lower side of their rectangle belongs to the BV or BM part.
    ''' </summary>
    Private Shared Sub NOTE_OttimizzazioneDeiDrawingCommands()

        'Nella realtà il caso BordoVisto "Vincolo" e il Caso Fermavetro con MagggioratoVisto "Vincolo" presentano notevoli difficoltà e il Downsizing risulta non possibile in entrambi i casi...
        '(si è visto in uno scenario peculiare.... ma anche un abbattimento del 60% nel numero dei DrawingCommands)

        'Nella realtà il rettangolo ANONIMO generato dal BordoVisto o dal BordoMaggiorato (e quindi dal FermaVetro "BordoMaggiorato") è molto simile al caso VETRO
        'e presenta però una complicazione sostanziale: una parte del lato inferiore è "fake".... ovvero, è del BV o del BM e, quindi, in teoria, andrebbe memorizzato...
        'Infatti, i gestori DDX e DDXF, sempre se posticipati, potrebbero gestire OK questa complicazione.
        '(si tratta ovviamente di code perversup con elevata probabilittà di malfunzionamenti per il possibile incremento di complessità da gestire cmq in continua)

    End Sub

    ''' <summary>
    ''' When every object closes its rectangle or polygon, Draw, Fill and AddPath give the same
    ''' result. The case not handled is a rectangle whose sides need different colors.
    ''' </summary>
    Public Shared Sub NOTE_Draw_vs_Fill_vs_AddPath()

        '------------------------------------------------------------------------------------------------------------------------------------------------------
        'CASO GENERALE SCENARIO STANDARD: QUALSIASI OGGETTO CHIUDE IL RETTANGOLO/POLIGONO DI DEFINIZIONE e col SOLO FILL è OK (o linee di qualsiasi colore)
        '------------------------------------------------------------------------------------------------------------------------------------------------------
        'la DRAW, FILL e ADDPATH si comportano tutte quante alla stessa maniera

        '------------------------------------------------------------------------------------------------------------------------------------------------------
        'CASO UNICO CHE NON SONO RIUSCITO A GESTIRE: LE PARTICOLARI DRAW RELATIVE AL FERMAVETRO COL VINCOLO (BORDO MAGGIORATO VISTO)
        '------------------------------------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------
        'il rettangolo avrebbe un po' di lati nel BordoMaggiorato di colore Marrone, ma anche una parte di lato inferiore nero
        'quindi screcchia, eventualmente sarebbe possibile "un vero DRAW" dopo il fill per ogni lato che può essere nero o marrone...
        'o qualche altra target_specific_code_solution....
        '----------------------------------------------------------------------------------------------------------------------------

    End Sub

#End Region

#End Region

#Region "Campi e Costanti (QUA NON CI VANNO)"

    'Si memorizzano le costanti
    Private Const CONST_VIEW_NAME As String = "M"

#End Region

#Region "Campi e Costanti (QUA SI MEMORIZZANO)"

    <JsonProperty("PosX")>
    Public PosX As Single

    <JsonProperty("PosY")>
    Public PosY As Single

    ''' <summary>
    ''' The list is created at construction, so an empty model serializes as an empty array. Under
    ''' default settings Newtonsoft fills this existing list on read, while a JSON null sets it to
    ''' Nothing.
    ''' </summary>
    <JsonProperty("PIMElements")>
    Public PIMElements As New List(Of PIMElement)

    ''' <summary>
    ''' Highlighted elements are kept apart from PIMElements so that ResetHighLightElements can drop
    ''' them alone.
    ''' </summary>
    <JsonProperty("PIMElementsHL")>
    Public PIMElementsHL As New List(Of PIMElement)

    ''' <summary>
    ''' This is typed as Object. Under default settings a JSON object read back here becomes a
    ''' JObject, not the type it was written from.
    ''' </summary>
    <JsonProperty("ItemSelezionato")>
    Public ItemSelezionato As Object

    ''' <summary>
    ''' The ID and type travel beside ItemSelezionato and are not derived from it. Setting the
    ''' object does not update them.
    ''' </summary>
    <JsonProperty("ItemSelezionato_ID")>
    Public ItemSelezionato_ID As String

    <JsonProperty("ItemSelezionato_Tipo")>
    Public ItemSelezionato_Tipo As String

#End Region

#Region "Classe ROOT (MASTER)"

    ''' <summary>
    ''' ItemSelezionato, ItemSelezionato_ID and ItemSelezionato_Tipo are left as they are. This
    ''' throws if either list has been set to Nothing.
    ''' </summary>
    Public Sub ClearAll()
        Me.PosX = 0
        Me.PosY = 0
        Me.PIMElements.Clear()
        Me.PIMElementsHL.Clear()
    End Sub

    ''' <summary>
    ''' Only the highlight list is cleared; PIMElements and the position stay.
    ''' </summary>
    Public Sub ResetHighLightElements()
        Me.PIMElementsHL.Clear()
    End Sub

#End Region

#Region "Classe PIMElement (aggiungere solo LES)"

    ''' <summary>
    ''' This nested type is also opt-in, so fields without JsonProperty are skipped.
    ''' </summary>
    <JsonObject(MemberSerialization.OptIn)>
    Public Class PIMElement

        ''' <summary>
        ''' These are the values for ElType. The JSON holds the code itself, so changing a code
        ''' breaks elements already stored.
        ''' </summary>
        Public Const EL_TYPE_STANDARD As String = ""
        Public Const EL_TYPE_ACCESSORIO As String = "AC"
        Public Const EL_TYPE_DECORO As String = "DE"
        Public Const EL_TYPE_QUOTE As String = "QU"
        Public Const EL_TYPE_LAVORAZIONE As String = "LA"

        ''' <summary>
        ''' These are the values for ObjPart, one for each border kind: BORDO_REALE, BORDO_VISIBILE
        ''' and BORDO_MAGGIORATO.
        ''' </summary>
        Public Const OBJ_PART_BORDO_REALE As String = "BR"
        Public Const OBJ_PART_BORDO_VISIBILE As String = "BV"
        Public Const OBJ_PART_BORDO_MAGGIORATO As String = "BM"

        ''' <summary>
        ''' These are written as ElType and ElDesc, and DrawingCommands as DrawCmds. The JSON names
        ''' differ from the field names.
        ''' </summary>
        <JsonProperty("ElType")>
        Public ElementType As String

        <JsonProperty("ElDesc")>
        Public Descrizione As String

        <JsonProperty("ObjID")>
        Public ObjID As String

        <JsonProperty("ObjType")>
        Public ObjType As String

        <JsonProperty("ObjPart")>
        Public ObjPart As String

        ''' <summary>
        ''' Colors are nullable Integers. Nothing means not set and is written as JSON null under
        ''' default settings.
        ''' </summary>
        <JsonProperty("ForeColor")>
        Public ForeColor As System.Nullable(Of Integer)

        <JsonProperty("BackColor")>
        Public BackColor As System.Nullable(Of Integer)

        <JsonProperty("BackColor_x_Alert")>
        Public BackColor_x_Alert As System.Nullable(Of Integer)

        ''' <summary>
        ''' Nothing leaves the pen width unset. No range is enforced here.
        ''' </summary>
        <JsonProperty("PenWidth")>
        Public PenWidth As System.Nullable(Of Single)

        ''' <summary>
        ''' The list is created empty at construction, so an element with no commands serializes as
        ''' an empty array.
        ''' </summary>
        <JsonProperty("DrawCmds")>
        Public DrawingCommands As New List(Of DrawCmd)

        'Info sul DrawCmd
        <JsonProperty("InfoDis_XMin")>
        Public InfoDis_XMin As System.Nullable(Of Decimal)

        ''' <summary>
        ''' The four InfoDis bounds are nullable and kept apart from DrawingCommands. Nothing here
        ''' keeps them in step, so they must be set again whenever the commands change.
        ''' </summary>
        <JsonProperty("InfoDis_XMax")>
        Public InfoDis_XMax As System.Nullable(Of Decimal)

        <JsonProperty("InfoDis_YMin")>
        Public InfoDis_YMin As System.Nullable(Of Decimal)

        <JsonProperty("InfoDis_YMax")>
        Public InfoDis_YMax As System.Nullable(Of Decimal)

    End Class

#End Region

End Class
