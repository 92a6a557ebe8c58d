Imports System.Globalization

Imports PelroVan.Bordo
Imports PelroVan.utility

''' <summary>
''' Base of every part of a window structure. It holds the parent link, the ID, the outer, inner,
''' nominal and UW outlines, and the lists used for drawing and machining.
''' </summary>
Public MustInherit Class SerItem

#Region "Dichiarazione Variabili interne"
    Private _parent As SerItem
    Private _serramento As StrutturaSerramento
    Private _dataManager As IDataManager
    Private _dictStandard As New Dictionary(Of String, String)
    Friend _livelloDiAnnidamento As Integer
#End Region

    Public MustOverride Function getLinkedObject() As SerItem
    Public MustOverride Function getItemTypeCode() As String
    Friend MustOverride Function getMacroComandi() As String
    Public MustOverride Sub applicaMC(mc As MacroComandiConParser.MacroComando)
    Public MustOverride Function getParentTelaio() As Telaio
    Friend MustOverride Function getLivelloPerDisegno() As Integer
    Public MustOverride Function getInfo() As String
    Public MustOverride Function getSpessore() As Decimal
    Public MustOverride Function getSezione() As Decimal

    Protected Sub New(serramento As StrutturaSerramento)
        _serramento = serramento
        _dataManager = serramento.getGestore.getDataManager
    End Sub

    Protected Sub New(dm As IDataManager)
        _dataManager = dm
    End Sub

    Private _bordoEsterno As Bordo
    Private _bordoInterno As Bordo

    Private _bordoNominalePerIntersezioni As Bordo

    ''' <summary>
    ''' contiene il bordo da usare per il calcolo UW (può essere nothing)
    ''' </summary>
    ''' <remarks></remarks>
    Friend _bordoPerCalcoloUw As Bordo

    ''' <summary>
    ''' Both fields point to the same object. Call this before setBordoInterno, or the separate
    ''' inner outline is overwritten.
    ''' </summary>
    Friend Overridable Sub setBordoEsternoEdInterno(bordo As Bordo)
        _bordoEsterno = bordo
        _bordoInterno = bordo
    End Sub

    Friend Overridable Sub setBordoInterno(bordo As Bordo)
        _bordoInterno = bordo
    End Sub

    ''' <summary>
    ''' 20130325
    ''' LE INTERSEZIONI ANDREBBERO GESTITE AL POSTO DEL BORDO INTERNO NOMINALE, MA PER ORA LASCIAMO IL RIFERIMENTO AL BORDO NOMINALE PER LE INTERSEZIONI
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Sub NOTA_GestioneIntersezioni()
        'LASCIATA SOLO PER RITROVARE I PUNTI DEL CODICE IN CUI VERRANNO MODIFICATE LE INTERSEZIONI CHE VERRANNO ANCORA GESTITE SULLA BASE DEL BORDO NOMINALE E NON DEL BORDO INTERNO
    End Sub

    ''' <summary>
    ''' la proprietà viene inizializzata solo se il SerItem ha anche subItems che prevedono delle intersezioni
    ''' </summary>
    ''' <param name="bordo"></param>
    ''' <remarks></remarks>
    Friend Sub setBordoNominalePerIntersezioni(bordo As Bordo)
        _bordoNominalePerIntersezioni = bordo
    End Sub

    Friend Sub setBordoPerCalcoloUw(bordoPerCalcoloUw As Bordo)
        _bordoPerCalcoloUw = bordoPerCalcoloUw
    End Sub

    Public Function getBordoEsterno() As Bordo
        Return _bordoEsterno
    End Function

    Friend Function getBordoInterno() As Bordo
        Return _bordoInterno
    End Function

    Friend listaElementiPerIlDisegno As New List(Of Elemento)

    Friend Enum StatoPostOttimizzazioneENUM
        ottimizzazioneNonRichiesta
        daOttimizzare
        erroreDiOttimizzazione
        ottimizzazioneEffettuata
    End Enum
    ''' <summary>
    ''' New items start with no optimization requested.
    ''' </summary>
    Friend statoPostOttimizzazione As StatoPostOttimizzazioneENUM = StatoPostOttimizzazioneENUM.ottimizzazioneNonRichiesta

    Public listaLavorazioni As New List(Of Lavorazione)

    ''' <summary>
    ''' 20190521
    ''' 
    ''' Proprieta' DEPRECATA
    ''' Viene valorizzata dal DDX ina fase di caricamento dei Piedi dal DDX ( intercettando un comando GRP#xxx che deve essere chiamato prima delle istruzioni di creazione dei subItems tramite comandi REL# o PF50CT). 
    ''' 
    ''' Questa proprietà viene richiamata dal TK_POSA nella funzione  SerItemLevel.getInfoDDX_DEPRECATO
    ''' 
    ''' + import delle commesse in GES.
    ''' 
    ''' In GES vengono esportati file ddx per la produzione
    ''' A queste informazioni non e' poi piu' possibile accedere dopo l'ottimizzazione.
    ''' So da un file XML letto da terzi (DMP_GetInfoDDX)
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public ddxID_DEPRECATO As String

#Region "Gestione Info di configurazione x parsing comandi"
    Friend Const EXP_VALORE_DA_OTTIMIZZARE As String = "#OT"  ' utilizzato in configurazione elementi al posto di un valore linkato a parametri o formule

    ''' <summary>
    ''' probabilmente lo utilizzerò solo per validare l'esistenza di notazione alternativa utilizzabile in DDX
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const EXP_VALORE_DA_CONFIGURAZIONE As String = "#CFG"  ' utilizzato in configurazione elementi al posto di un valore linkato a parametri o formule
#End Region

    ''' <summary>
    ''' A property counts as linked only when a linked object exists and its final name does not
    ''' start with "PR_".
    ''' </summary>
    Public Overridable Function isLinkedProperty(propertyName As String) As Boolean
        If IsNothing(getLinkedObject) Then
            Return False
        ElseIf getPropertyFinalName(propertyName).StartsWith("PR_") Then
            Return False
        Else
            Return True
        End If
    End Function

    Friend Function getPropertyFinalName(propertyName As String) As String
        ' The type code is stripped together with the following dot. For example, with type code
        ' "#LUCE", "#LUCE.PR_H" becomes "PR_H". A name without the prefix is returned unchanged.
        If propertyName.StartsWith(getItemTypeCode) Then
            Dim prefisso As String = getItemTypeCode() & "."
            Return propertyName.Substring(prefisso.Length)
        Else
            Return propertyName
        End If
    End Function

    Private Shared _NumberFormatInfo As System.Globalization.NumberFormatInfo
    ''' <summary>
    ''' The format is fixed, not taken from the current culture: comma as decimal separator and no
    ''' group separator. For example, 1234.5 is written "1234,5", and "1234,5" reads back as 1234.5.
    ''' </summary>
    Private Shared Function getNumberFormatInfo() As System.Globalization.NumberFormatInfo
        If IsNothing(_NumberFormatInfo) Then
            _NumberFormatInfo = New Globalization.NumberFormatInfo
            _NumberFormatInfo.NumberGroupSeparator = ""
            _NumberFormatInfo.NumberDecimalSeparator = ","
        End If
        Return _NumberFormatInfo
    End Function

    ''' <summary>
    ''' carica un numero leggendolo da stringa
    ''' funzione di utilita' 
    ''' </summary>
    ''' <param name="ValueStr"></param>
    ''' <remarks></remarks>
    Friend Shared Function readDoubleFromString(ValueStr As String) As Double
        ' Double.Parse throws on null or on text that is not a number in this format.
        Dim value As Double = Double.Parse(ValueStr, getNumberFormatInfo)
        Return value
    End Function
    Public Shared Function FormatValueAsValidString(value As Decimal) As String
        Return value.ToString(getNumberFormatInfo)
    End Function

    Private _ID As String

    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(value As String)
            ' A null or empty ID always throws. Assigning the same value again leaves the field as
            ' it is.
            If String.IsNullOrEmpty(value) Then Throw New Exception("SerItem.ID non può essere nullo!")

            If IsNothing(_ID) OrElse _ID <> value Then
                _ID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' 20191220 imposta la proprieta' ID e aggiorna tutti i riferimenti al nuovo ID
    ''' anche nei dataManager
    ''' </summary>
    ''' <param name="newID"></param>
    ''' <remarks></remarks>
    Public Sub setNewID(newID As String)

        ' The data manager is renamed before the field changes, so it is still looked up under the
        ' old ID. An item that never had an ID is only assigned.
        If Not IsNothing(_ID) Then
            _dataManager.renameItem(_ID, newID)
        End If

        Me.ID = newID

    End Sub

    ''' <summary>
    ''' serve per compatibilita' con il codice che utilizza la proprieta' sino alla versione 19.3.x
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getID() As String
        Return Me.ID
    End Function
    Public Overridable Function getNomeIndice() As String
        Return ID
    End Function
    Public Function isUsedID(ID_toCheck As String) As Boolean

        ' The search starts from the whole structure, not from this item, so an ID used anywhere
        ' in the structure, covers included, counts as used.
        Return Not IsNothing(getSerramento.getSubItemByID(ID_toCheck))

    End Function


    Public Function getDataManager() As IDataManager
        Return _dataManager
    End Function
    Friend Overridable Function getBridgeDDX() As BridgeDDX
        Return Me.getSerramento.getBridgeDDX
    End Function

    ''' <summary>
    ''' 20171228
    ''' 1.5.0929/1
    ''' Utilizzare per impostare il riferimento di Parent
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Friend Sub setParent(parent As SerItem)
        _parent = parent
    End Sub

    Public Overridable Function getParent() As SerItem
        Return _parent
    End Function

    ''' <summary>
    ''' OBSOLETA_NEW con ultimo utilizzo 1.3.r1055
    ''' - formalmente obsoleta ma ancora necessaria x consentire il caricamento formale dei telai con il vecchio linguaggio di contrzione del serramento.
    ''' - dalla 1.5.v18 tutte gli elementi del telaio hanno riferimento al telai: Anta, Luce, Divisore, Traverso, ecc…
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLuce1DelTelaioPrincipale() As Luce

        Dim serLuce1 As Luce

        ' The search climbs parents until it reaches a Luce whose parent Telaio is the structure's
        ' own frame. It returns Nothing when the root is passed without finding one.
        If TypeOf Me Is Luce AndAlso getParentTelaio.isTelaioDelSerramento Then
            Return CType(Me, Luce)
        Else
            If IsNothing(getParent) Then
                Return Nothing
            Else
                serLuce1 = CType(getParent.getLuce1DelTelaioPrincipale, Luce)
                Return serLuce1
            End If
        End If

    End Function

    Public Function getSerramento() As StrutturaSerramento

        ' Only the structure itself is built without a StrutturaSerramento, and it answers with
        ' itself. For any other type built that way, the cast throws.
        If IsNothing(_serramento) Then
            Return CType(Me, StrutturaSerramento)
        Else
            Return _serramento
        End If

    End Function

    Public Class Opzioni_x_GetSubItemsDiPrimoLivello
        ''' <summary>
        ''' in default non prevediamo il caricamento delle Cover delle PF
        ''' </summary>
        ''' <remarks></remarks>
        Public optIncludiCover As Boolean = False

        ''' <summary>
        ''' 20180209
        ''' specifica solo se caricare gli Item riutilizzabili: 
        ''' - Modelli
        ''' - Gruppi di Modelli
        ''' - Lavorazioni Certificate
        ''' 
        ''' 1.5.0986/1
        ''' In default non prevediamo il caricamento dei Modelli
        ''' </summary>
        ''' <remarks></remarks>
        Public optIncludiItemsRiutilizzabili As Boolean = False
    End Class

    ''' <summary>
    ''' cerca l'elemento con ID specificato all'interno della see.
    ''' ritorna Nothing se non trova nulla
    ''' </summary>
    ''' <param name="itemID_toSearch"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getSubItemByID(itemID_toSearch As String) As SerItem

        If itemID_toSearch = ID Then Return Me

        Dim optDiPrimoLivello As New Opzioni_x_GetSubItemsDiPrimoLivello
        ' Covers are included, so IDs inside cover frames are found too.
        optDiPrimoLivello.optIncludiCover = True

        Dim listaSubItems As List(Of SerItem) = getListOfSubItemsDiPrimoLivello(optDiPrimoLivello)

        '1) SE IL SUBITEM E' DI PRIMO LIVELLO ALLORA LO TROVO QUI
        For Each item As SerItem In listaSubItems
            ' A child matches either by its exact ID or by this item's ID, a dot and the searched
            ' ID. For example, searching "1" from item "3" finds a child with ID "3.1".
            If itemID_toSearch = item.ID OrElse ID & "." & itemID_toSearch = item.ID Then Return item
        Next

        '2) SE NON HO TROVATO DI PRIMO LIVELLO, ALLORA  RICHIAMO LA FUNZIONE RICORSIVA SUI SUBITEMS PER TROVARE IL SUBSUBITEM
        For Each item As SerItem In listaSubItems
            ' Direct children are all checked before any deeper level. Then each child subtree is
            ' searched in order, and the first hit wins.
            Dim subItemSearchResult As SerItem = item.getSubItemByID(itemID_toSearch)
            If Not IsNothing(subItemSearchResult) Then Return subItemSearchResult
        Next

        'SE NON l'ho TROVATO NON LO GESTISCO 
        Return Nothing

    End Function

    ''' <summary>
    ''' ricerca il max ID numerico attualmente utilizzato
    ''' utile per definire il DefID
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getMaxUsedID() As Integer

        Dim maxID As Integer = 0

        ' Non-numeric IDs are ignored. With no numeric ID anywhere the result is 0.
        If utility.isNumeric(ID) Then
            If CInt(ID) > maxID Then maxID = CInt(ID)
        End If

        '20160522
        'AGGIUNGIAMO LA VERIFICA CHE CIASCUN ITEM RIUTILIZZABILE ABBIA UN ID MINORE
        'PER GARANTIRE CHE IL DEFID E' MAGGIORE
        Dim Opt As New Opzioni_x_GetSubItemsDiPrimoLivello
        ' Reusable items and covers are included, so a new ID built from this maximum is larger
        ' than every ID they already use.
        Opt.optIncludiItemsRiutilizzabili = True
        Opt.optIncludiCover = True

        For Each subItem As SerItem In getListOfSubItemsDiPrimoLivello(Opt)
            Dim maxIDSubItems As Integer = subItem.getMaxUsedID
            If maxIDSubItems > maxID Then maxID = maxIDSubItems
        Next
        Return maxID

    End Function

#Region "PROPRIETA e METODI per gestione listaElementiPerIlDisegno"

    ''' <summary>
    ''' funzione che esplora gli altri subItem di quelli presenti nella serItem gestita chiamati con legami propri (es. nel caso di PF comprendono le coverPF).
    ''' Le serItem della cover che comprende gli elementi della serItem gestita che si trova un livello sopra alla serItem principale.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SubItemsDaCaricare
        TuttiGliItems
        ItemsDellaCover
    End Enum

#End Region

#Region "Filtro_x_GetListaSubItems"
    Public Class Filtro_x_GetListaSubItems
        Public Enum TipoStruttura
            Tutto
            SoloLaStrutturaPrincipale
            SoloLaCover
        End Enum

        Public optStrutturaDaConsiderare As TipoStruttura = TipoStruttura.SoloLaStrutturaPrincipale

    End Class


    ''' <summary>
    ''' 20190516
    ''' </summary>
    ''' <param name="Filtro_x_GetSubItems"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubItems_by_Filtro(Filtro_x_GetSubItems As Filtro_x_GetListaSubItems) As List(Of SerItem)
        Dim listaSubItems As List(Of SerItem)

        ' SoloLaCover takes the complete list with covers and keeps only the items whose parent
        ' frame is a cover. An unknown option returns Nothing, not an empty list.
        Select Case Filtro_x_GetSubItems.optStrutturaDaConsiderare
            Case Filtro_x_GetListaSubItems.TipoStruttura.Tutto
                listaSubItems = getListaSubItems_IncludendoLaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            Case Filtro_x_GetListaSubItems.TipoStruttura.SoloLaStrutturaPrincipale
                listaSubItems = getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            Case Filtro_x_GetListaSubItems.TipoStruttura.SoloLaCover
                Dim listaSubItemsDellaCover As New List(Of SerItem)
                For Each serItemCover As SerItem In getListaSubItems_IncludendoLaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
                    If serItemCover.isCover Then listaSubItemsDellaCover.Add(serItemCover)
                Next
                listaSubItems = listaSubItemsDellaCover
            Case Else
                listaSubItems = Nothing
        End Select

        Return listaSubItems

    End Function
#End Region

    ''' <summary>
    ''' 20190516
    ''' real-implementazione della funzione di esplorazione e recupero del multi-livello a partire da serItem con l'obiettivo di costruire una lista di subItems.
    ''' L'importante e' che si parta sempre dal SerItem che comprende appunto i subItems da copiare.
    ''' 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubItemsDelSerramento_SenzaCover(Optional TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura = TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta) As List(Of SerItem)

        Dim Opt As New Opzioni_x_GetSubItemsDiPrimoLivello
        Opt.optIncludiCover = False

        Return getListOfSubItems_(Opt, TipoEsplorazioneRicorsiva)

    End Function

    ''' <summary>
    ''' 20190816
    ''' 
    ''' 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubItems_IncludendoLaCover(TypeCode As String, Optional TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura = TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta) As List(Of SerItem)

        Dim listaFiltrata As New List(Of SerItem)

        ' The type code must match exactly. Covers are included.
        For Each subItem As SerItem In getListaSubItems_IncludendoLaCover(TipoEsplorazioneRicorsiva)
            If subItem.getItemTypeCode = TypeCode Then
                listaFiltrata.Add(subItem)
            End If
        Next

        Return listaFiltrata

    End Function

    ''' <summary>
    ''' 20190815
    ''' </summary>
    ''' <param name="TipoEsplorazioneRicorsiva"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubItems_IncludendoLaCover(Optional TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura = TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta) As List(Of SerItem)

        Dim listaSubItems As New List(Of SerItem)

        Dim Opt As New Opzioni_x_GetSubItemsDiPrimoLivello
        Opt.optIncludiItemsRiutilizzabili = False
        Opt.optIncludiCover = True

        Return getListOfSubItems_(Opt, TipoEsplorazioneRicorsiva)

    End Function

    Public Function getListaSubItemsDellaStessaStruttura(Optional TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura = TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)

        ' A cover item always returns the cover items of a complete exploration, whatever mode is
        ' passed. Any other item returns the structure without covers in the requested mode.
        If Me.isCover Then
            '20171222
            ' se lavoro sulla cover, allora considero solo lo stesso livello
            ' restituendo quindi i subItems della COVER
            Dim listaFiltro As New SerItem.Filtro_x_GetListaSubItems
            listaFiltro.optStrutturaDaConsiderare = SerItem.Filtro_x_GetListaSubItems.TipoStruttura.SoloLaCover
            Return Me.getListaSubItems_by_Filtro(listaFiltro)

        Else
            '20170126
            'nelle chiamate si utilizzava sempre l'optIncludiCover = True
            'ma alla function andrebbe passato false per caricare solo il telaio base da copiare
            Return Me.getListaSubItemsDelSerramento_SenzaCover(TipoEsplorazioneRicorsiva)

        End If

    End Function


    ''' <summary>
    ''' Indipendente dalla proprieta' _livelloDiAnnidamento
    ''' x clear della lista elementi
    ''' NewGest1
    ''' </summary>
    ''' <param name="bClearSubElements"></param>
    ''' <remarks></remarks>
    Friend Sub clearListOfElements(bClearSubElements As Boolean)

        ' Only this item's own drawing elements are cleared here. The recursion below also reaches
        ' cover subitems.
        listaElementiPerIlDisegno.Clear()

        If bClearSubElements Then
            Dim Opt As New Opzioni_x_GetSubItemsDiPrimoLivello
            Opt.optIncludiCover = True
            For Each subItem As SerItem In getListOfSubItemsDiPrimoLivello(Opt)
                subItem.clearListOfElements(True)
            Next
        End If

    End Sub


#Region "Procedure di esplorazione del serramento con funzioni ricorsive"

    ''' <summary>
    ''' PRIMA DI UTILIZZARE QUESTA FUNZIONE VERIFICARE CHE NON ESISTANO FUNZIONI PIU' INDICATE
    ''' </summary>
    ''' <param name="opzioni"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function getListOfSubItemsDiPrimoLivello(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)


    Public Enum TipoDiEsplorazioneDellaStruttura
        EsplorazioneCompleta                'entra in tutte le strutture a livelli inferiori
        EsploraFinoA_GruppoAnte_Incluso     'interrompe la navigazione pur restituendo il subItem
        EsploraFinoA_GruppoAnte_Escluso     'interrompe la navigazione senza restituire il subItem
    End Enum

    Public MustOverride Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)

    ''' <summary>
    ''' The list is in pre-order: each item comes before its own descendants. A GruppoAnte ends the
    ''' descent when the exploration mode says so. The Incluso mode keeps the group but not its
    ''' contents, and the Escluso mode drops both.
    ''' </summary>
    Private Overloads Function getListOfSubItems_(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello, Optional TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura = TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta) As List(Of SerItem)
        Dim listaRitorno As New List(Of SerItem)

        For Each subItem As SerItem In getListOfSubItemsDiPrimoLivello(opzioni)
            If TypeOf subItem Is GruppoAnte Then
                Select Case TipoEsplorazioneRicorsiva
                    Case TipoDiEsplorazioneDellaStruttura.EsploraFinoA_GruppoAnte_Incluso
                        'in questo caso inserisce anche il GruppoMaggiorato
                        listaRitorno.Add(subItem)
                        Continue For
                    Case TipoDiEsplorazioneDellaStruttura.EsploraFinoA_GruppoAnte_Escluso
                        Continue For
                End Select
            End If

            listaRitorno.Add(subItem)
            listaRitorno.AddRange(subItem.getListOfSubItems_(opzioni, TipoEsplorazioneRicorsiva))
        Next

        Return listaRitorno

    End Function
#End Region

#Region "Gestione ID"
    ''' <summary>
    ''' 20190521
    ''' 
    ''' Proprieta' DEPRECATA
    ''' Viene valorizzata dal DDX ina fase di caricamento dei Piedi dal DDX ( intercettando un comando GRP#xxx che deve essere chiamato prima delle istruzioni di creazione dei subItems tramite comandi REL# o PF50CT). 
    ''' 
    ''' Questa proprietà viene richiamata dal TK_POSA nella funzione  SerItemLevel.getInfoDDX_DEPRECATO
    ''' 
    ''' + import delle commesse in GES.
    ''' 
    ''' In GES vengono esportati file ddx per la produzione
    ''' A queste informazioni non e' poi piu' possibile accedere dopo l'ottimizzazione.
    ''' So da un file XML letto da terzi (DMP_GetInfoDDX)
    ''' 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getInfoDDX_DEPRECATO() As String
        Return ddxID_DEPRECATO
    End Function
    Public Function getExternalID_from_CADCAM() As String

        Return getDataManager.getExternalID_from_CADCAM(Me.getID)

    End Function


    ''' <summary>
    ''' 20190513
    ''' questa property rimarrà obsoleta
    ''' funzione alternativa:
    ''' getExternalID_from_CADCAM
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function getShortID() As String


    End Function

    Friend Function getListOfAllExistingSubItemsID() As List(Of String)

        'verifico in un primo momento l'ID del serItem corrente e poi verifico gli ID dei subItems

        Dim lstItemsIDs As New List(Of String)

        ' This item's ID comes first, then the IDs of its descendants, covers included. Contains
        ' keeps only the first appearance of each ID.
        lstItemsIDs.Add(Me.ID)

        Dim Opt As New Opzioni_x_GetSubItemsDiPrimoLivello
        Opt.optIncludiCover = True
        For Each subItem As SerItem In getListOfSubItemsDiPrimoLivello(Opt)
            For Each existingID As String In subItem.getListOfAllExistingSubItemsID
                If Not lstItemsIDs.Contains(existingID) Then
                    lstItemsIDs.Add(existingID)
                End If
            Next
        Next

        Return lstItemsIDs

    End Function
#End Region

    Public Enum OpzioniRicercaIntersezioni
        Considera_Affiancati_e_Divisori
        Considera_Zoccoli_e_Divisori
        Considera_Pannelli
        Considera_TuttiGliElementi
        Considera_LuciFinali
    End Enum

    Friend Overridable Function getListaElementiPerIlDisegno_SenzaComponentiSottostanti() As List(Of Elemento)
        '1.5.0970 Ho rinominato da getListaElementiPerIlDisegno a getListaElementiPerIlDisegno_SenzaComponentiSottostanti per eliminare il riferimento alla funzione da GES
        '(al momento quasi non utiizzata) 

        Dim lista As New List(Of Elemento)
        lista.AddRange(listaElementiPerIlDisegno)
        Return lista

    End Function

    Friend Function getListaElementiPerIlDisegno(opzioni As Filtro_x_GetListaSubItems) As List(Of Elemento)

        ' This item's own elements come first, then those of each subitem in the order the filter
        ' returns them.
        Dim listaElementi As New List(Of Elemento)
        listaElementi.AddRange(listaElementiPerIlDisegno)

        For Each item As SerItem In getListaSubItems_by_Filtro(opzioni)
            listaElementi.AddRange(item.listaElementiPerIlDisegno)
        Next

        Return listaElementi

    End Function


    Friend Overridable Function getListOfElements_with_SubElements_DISMESSA(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of Elemento)

        Return Nothing

    End Function

    ''' <summary>
    ''' restituisce la lista degli Affiancati con asse a quota Inf corrispondente 
    ''' o superiore a quella segnalata.
    ''' Questa funzione viene chiamata sulla Luce.
    ''' Nel caso dell'Anta si passa dal parent (Telaio o Luce)
    ''' In tal caso il riferimento per i traversi e' l'Anta.
    ''' </summary>
    ''' <param name="tolleranza"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaTraversiAQuotaINF(tolleranza As Decimal) As List(Of Affiancato)

        Dim listaTraversiINF As New List(Of Affiancato)

        ' The reference height is the lowest Y of the external outline, ignoring arcs.
        Dim estremiBordo As Estremi = getBordo("").getEstremiDeiVertici_IgnoraBordoArcuato

        Dim quotaMinimaUtilizzabile As Decimal

        For Each subItem As SerItem In getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf subItem Is Affiancato Then
                Dim serTraverso As Affiancato = CType(subItem, Affiancato)
                ' Only traverses on the bottom side are candidates. Whether each is kept depends
                ' on the lowest usable height worked out below.
                If serTraverso.isTraversoINF() Then

                    ' Aggiornamento: 27.02.08
                    '               Il coordinamento tra il calcolo delle luci e gestione dei traversi INF.SUP
                    '               ha inciso le procedure in termini di altezza della luce. 
                    '               Quindi sono cambiate le modalita' di posizionamento dei traversi INF e SUP
                    '               che ora non sono piu' posizionati in termini assoluti ma relativi al
                    '               riferimento Y dell'Anta corrispondente.
                    '               Pertanto prima di effettuare tutte le verifiche bisogna calcolare la quotaMinimaUtilizzabile
                    '               relativa al traverso che deve essere analizzato.

                    'QUOTAMINIMAUTILIZZABILE
                    'la quota minima può essere calcolata previa identificazione dell'Anta corrispondente
                    'La verifica viene fatta solo sui traversi INF necessari che NON si vuole conteggiare l'Aria Sottoporta (non specificata in fase di ordine)
                    'Nel caso l'Aria Sottoporta sia specificata, allora la quota minima possibile è importante
                    Dim telaioParentDelTraverso As Telaio = serTraverso.getParentTelaio
                    Dim GruppoAnteCorrispondente As GruppoAnte = Nothing
                    ' A GruppoAnte is found only when the traverse's frame sits inside an Anta:
                    ' frame, then Anta, then the Anta's parent.
                    If Not IsNothing(telaioParentDelTraverso) AndAlso TypeOf telaioParentDelTraverso.getParent Is Anta Then GruppoAnteCorrispondente = CType(telaioParentDelTraverso.getParent.getParent, GruppoAnte)

                    'Aggiornamento: fine

                    If IsNothing(GruppoAnteCorrispondente) Then
                        quotaMinimaUtilizzabile = estremiBordo.YMin + tolleranza
                    Else
                        ' The under-door gap replaces the tolerance only when it is larger. For
                        ' example, with YMin 0, tolerance 5 and a gap of 10, the limit is 10, so a
                        ' traverse with bottom Y at 8 is listed and one at 12 is not.
                        If GruppoAnteCorrispondente.getAriaSottoporta > tolleranza Then
                            quotaMinimaUtilizzabile = estremiBordo.YMin + GruppoAnteCorrispondente.getAriaSottoporta 'Y1=YMIN +ARIA SOTTOPORTA
                        Else
                            quotaMinimaUtilizzabile = estremiBordo.YMin + tolleranza
                        End If
                    End If

                    ' The comparison is strict, so a traverse whose bottom lies exactly at the
                    ' limit is not listed.
                    If serTraverso.getBordo("").getEstremiDeiVertici_IgnoraBordoArcuato.YMin < quotaMinimaUtilizzabile Then
                        listaTraversiINF.Add(serTraverso)
                    End If
                End If
            End If
        Next

        Return listaTraversiINF

    End Function

    Public Function isComponenteDelTelaioPrincipale() As Boolean

        ' Anta and GruppoAnte are never counted as parts of the main frame, whatever their parent
        ' frame is.
        If TypeOf Me Is Anta Then Return False
        If TypeOf Me Is GruppoAnte Then Return False

        Dim serTelaio As Telaio = getParentTelaio()

        If serTelaio.isTelaioDelSerramento Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overridable Function isCover() As Boolean
        Dim serTelaio As Telaio = getParentTelaio()

        ' An item with no parent frame is never part of a cover.
        If IsNothing(serTelaio) Then
            Return False
        Else
            Return serTelaio.isCover
        End If
    End Function

    Public Function isTelaiettoCover() As Boolean
        ' Only a Telaio can be a cover frame itself. Its children answer through isCover.
        If TypeOf Me Is Telaio _
            AndAlso CType(Me, Telaio).isCover Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function getPeso() As Decimal

        ' The total is the item's own weight plus the weights of all descendants, covers included.
        ' The base class adds 0 for itself.
        Dim PesoTotale As Decimal = getPesoProprio()

        Dim Opt As New Opzioni_x_GetSubItemsDiPrimoLivello
        Opt.optIncludiCover = True

        For Each subItem As SerItem In getListOfSubItemsDiPrimoLivello(Opt)
            PesoTotale += subItem.getPeso
        Next
        Return PesoTotale
    End Function

    Public Function getParentGruppoAnteDiLivelloSuperiore() As GruppoAnte

        Dim serTelaio As Telaio
        Dim itemParent As SerItem

        ' For an Anta the group is its grandparent. For anything else it is the parent of its
        ' frame, and only when that parent is an Anta.
        If TypeOf Me Is Anta Then
            Return getParent.getParent
        Else

            serTelaio = getParentTelaio()

            If IsNothing(serTelaio) Then
                Return Nothing
            Else
                itemParent = serTelaio.getParent

                If TypeOf itemParent Is Anta Then
                    Return itemParent.getParent
                Else
                    Return Nothing
                End If
            End If
        End If

    End Function

    Public Overridable Function getPesoProprio() As Decimal
        Return 0
    End Function

#Region "DMProperties"
    Public Overridable Function getColore() As String

    End Function

    Friend Overridable Function getDMObjectName() As String
        Return "&" & ID
    End Function
    Public Function getDMPropertyName(ByVal propertyName As String) As String
        Return "&" & ID & "." & propertyName
    End Function
    Protected Function getDMLinkedPropertyName(ByVal propertyName As String) As String
        Return "&" & getLinkedObject.ID & "." & propertyName
    End Function

    ''' <summary>
    ''' NEW: converte indifferentemente sia il vecchio nome senza punto iniziale che quello nuovo %ID.PROPERTY
    ''' </summary>
    ''' <param name="APD_propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getDMPropertyName_from_APD(APD_propertyName As String) As String

        Dim propName As String = APD_propertyName

        'Gestione vecchie proprietà APD senza il punto iniziale
        'Se passato il nome della property non compatibile col DM assumo che faccia riferimento al serItem corrente
        Dim ID_PROP_Punto As String = getItemTypeCode() & "."
        Dim ID_PROP_Prcnt As String = getItemTypeCode() & "!"

        ' For example, with type code "#LUCE" and ID "12", "#LUCE.H" becomes "&12.H". A name
        ' starting with "#LUCE!" is returned as it is. Any other name is taken to belong to this
        ' item and becomes "&12." followed by the name.
        If propName.StartsWith(ID_PROP_Punto) Then
            propName = propName.Substring(ID_PROP_Punto.Length)
        ElseIf propName.StartsWith(ID_PROP_Prcnt) Then
            Return APD_propertyName
        End If

        Return getDMPropertyName(propName)

    End Function

    ''' <summary>
    ''' conserviamo la function x chiarezza
    ''' ma dovrebbe essere sempre utilizzata la getDMPropertyName_from_APD
    ''' </summary>
    ''' <param name="APD_propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getDMLinkedPropertyName_from_APD(APD_propertyName As String) As String

        ' Without a linked object the name is built on this item's own ID.
        If IsNothing(getLinkedObject) Then Return getDMPropertyName_from_APD(APD_propertyName)

        Dim propName As String = APD_propertyName

        'Gestione vecchie proprietà APD senza il punto iniziale
        'Se passato il nome della property non compatibile col DM assumo che faccia riferimento al serItem corrente
        Dim ID_PROP_Punto As String = getItemTypeCode() & "."
        Dim ID_PROP_Prcnt As String = getItemTypeCode() & "!"

        If propName.StartsWith(ID_PROP_Punto) Then
            propName = propName.Substring(ID_PROP_Punto.Length)
        ElseIf propName.StartsWith(ID_PROP_Prcnt) Then
            Return APD_propertyName
        End If

        Return getDMLinkedPropertyName(propName)

    End Function

    Public Function getDMPrameterName(ByVal paramShortName As String) As String
        Return getItemTypeCode() & "." & paramShortName
    End Function


    Public Function getParametroCostruttivo_OBJ(paramShortName As String) As Object
        Try
            ' The parameter name is the type code, a dot and the short name. Any exception gives
            ' 0, so a failed read cannot be told apart from a real 0.
            Dim paramName As String = getDMPrameterName(paramShortName)
            Return getDataManager().getParametroCostruttivo_OBJ(ID, paramName)
        Catch ex As Exception
            Return 0
        End Try
    End Function


    Public Function getParametroCostruttivo_DEC(paramShortName As String) As Decimal
        Try
            Dim paramName As String = getDMPrameterName(paramShortName)
            Return getDataManager().getParametroCostruttivo_DEC(ID, paramName)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function getParametroCostruttivo_STR(paramShortName As String) As String
        Try
            Dim paramName As String = getDMPrameterName(paramShortName)
            ' Any exception gives an empty string.
            Return getDataManager().getParametroCostruttivo_STR(ID, paramName)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function getParametroCostruttivo_NullableOfDEC(paramShortName As String) As Nullable(Of Decimal)
        Try
            ' A missing data manager or an exception gives Nothing.
            If IsNothing(getDataManager) Then Return Nothing
            Dim paramName As String = getDMPrameterName(paramShortName)
            Return getDataManager().getParametroCostruttivo_NullableOfDEC(ID, paramName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

    Public Sub setPropStandard(propName As String, value As String)

        ' Setting an existing key overwrites it, so each key holds one value per item.
        If _dictStandard.ContainsKey(propName) Then
            _dictStandard.Item(propName) = value
        Else
            _dictStandard.Add(propName, value)
        End If

    End Sub
    Public Function getPropStandard(propName As String) As String

        ' The lookup climbs the parents and returns the nearest value set. It returns Nothing when
        ' no item up to the root has the key.
        If _dictStandard.ContainsKey(propName) Then
            Return _dictStandard.Item(propName)
        Else
            If Not IsNothing(_parent) Then
                Return _parent.getPropStandard(propName)
            Else
                Return Nothing
            End If
        End If

    End Function

    Friend Sub RefreshDMProperties()
        getDataManager().refreshObjectsProperties(Me)
    End Sub


    Friend Sub applicaMC_setPropStandard(comando As String)
        'SETPROPSTANDARD(PROPRIETA,VALORE)
        Dim inizioArgs As Integer = comando.IndexOf("(")

        ' For example, "SETPROPSTANDARD(COLORE,BIANCO)" gives "COLORE" and "BIANCO". Only the
        ' first two comma parts are used, so a value containing a comma keeps only its first part.
        ' Fewer than two parts throws. Spaces around the parts are kept.
        Dim args As String() = comando.Substring(inizioArgs + 1).Trim(")"c).Split(",")

        setPropStandard(args(0), args(1))
    End Sub


#Region "Member delle quote di Anta e Luce"
    Public Overridable Function getLMAX() As Decimal
        ' Nothing returned from a Decimal function becomes 0, so a missing inner outline reads as
        ' a size of 0. The same holds for all the size and height functions below.
        If IsNothing(getBordoInterno) Then Return Nothing
        Dim estremiInt As Estremi = getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato
        Return estremiInt.XMax - estremiInt.XMin
    End Function
    Public Overridable Function getHMAX() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getHMax
    End Function
    ''' <summary>
    ''' The low side is the smaller of the left and right heights above YMin. For example, with YMin
    ''' 0, left top 1200 and right top 1000, the low side is 1000 and the high side is 1200.
    ''' </summary>
    Public Overridable Function getHLatoBasso() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Dim estremiInt As Estremi = getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato
        Dim H_SX As Decimal = estremiInt.YMax_a_SX - estremiInt.YMin
        Dim H_DX As Decimal = estremiInt.YMax_a_DX - estremiInt.YMin
        If H_SX < H_DX Then
            Return H_SX
        Else
            Return H_DX
        End If
    End Function

    Public Overridable Function getHLatoAlto() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Dim estremiInt As Estremi = getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato
        Dim H_SX As Decimal = estremiInt.YMax_a_SX - estremiInt.YMin
        Dim H_DX As Decimal = estremiInt.YMax_a_DX - estremiInt.YMin
        If H_SX > H_DX Then
            Return H_SX
        Else
            Return H_DX
        End If
    End Function
    Public Overridable Function getHLatoSX() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.GetHLatoSX
    End Function
    Public Overridable Function getHLatoDX() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.GetHLatoDX
    End Function

    ''' <summary>
    ''' ritorna la quota X minore del bordo geometrico
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getQuotaXMIN() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMin
    End Function

    ''' <summary>
    ''' ritorna la quota X maggiore del bordo geometrico
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getQuotaXMAX() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.XMax
    End Function

    ''' <summary>
    ''' ritorna la quota Y minore del bordo geometrico
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getQuotaYMIN() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMin
    End Function

    ''' <summary>
    ''' ritorna la quota Y maggiore del bordo geometrico
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getQuotaYMAX() As Decimal
        If IsNothing(getBordoInterno) Then Return Nothing
        Return getBordoInterno.getEstremiDeiVertici_IgnoraBordoArcuato.YMax
    End Function
#End Region

    ''' <summary>
    ''' viene restituito sempre > 0 se non ho subComponenti.
    ''' in default se non lo definisco è 1
    ''' </summary>
    ''' <param name="subComponente"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getNumeroPezzi(Optional ByVal subComponente As String = Nothing) As Integer
        ' The base class always reports one piece.
        Return 1
    End Function

    ''' <summary>
    ''' 20100216
    ''' funzione introdotta per velocizzare l'aggiornamento
    ''' l'aggiornamento di un oggetto deve comportare variazioni solo delle dimensioni degli elementi che lo compongono
    ''' e non degli elementi collegati come gli eventuali rinforzi
    ''' 14 aprile 2008
    ''' l'utilizzo del parametro devBordoEsterno è un "misto" tra lunghezza effettiva e lunghezza utilizzata x il taglio
    ''' Modifica ragionata effettuata x consentire la modifica in cm 
    ''' (in realtà la soluzione è temporanea in quanto occorrerebbe proseguire al restituzione della lunghezza effettiva in questa funzione e implementare al suo interno l'arrotondamento derivato dai riferimenti MA!!!...in quanto al momento lo applico SOLO al Montante ???...in questo caso, ponendo la stessa condizione di arrotondamento nel getLUNGHEZZA dovremmo generare un errore in quanto eseguiremmo codice x tre volte.
    '''</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getLunghezza(Optional ByVal subComponente As String = Nothing) As Decimal
        ' This is the length of the external outline, and 0 when there is none.
        If IsNothing(getBordoEsterno) Then Return Nothing

        Return getBordoEsterno.getLunghezza()
    End Function

    ''' <summary>
    ''' funzione di utility per ottenere il bordo corrispondente a quello passato in formato string
    ''' </summary>
    ''' <param name="nomeBordo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getBordo(ByVal nomeBordo As String) As Bordo

        ' An empty or null name means the external outline. An unknown name returns Nothing.
        If String.IsNullOrEmpty(nomeBordo) Then
            Return _bordoEsterno
        Else
            If nomeBordo = "BORDO_INT" Then
                Return _bordoInterno
            ElseIf nomeBordo = "BORDO_EST" Then
                Return _bordoEsterno
            ElseIf nomeBordo = "BORDO_RIF_ET" Then
                ' BORDO_ETM names are matched by prefix, and the whole name, suffix included, is
                ' passed on. The base class ignores it and returns the external outline.
                Return getBordoOfSubItem_Rif_EsternoTelaio(Me)
            ElseIf nomeBordo.StartsWith("BORDO_ETM") Then
                'BORDO_ETM[-45]
                Return getBordoEsterno_x_TelaioMaggiorato(nomeBordo)
            Else
                Return Nothing
            End If
        End If

    End Function

    Friend Overridable Function getBordoEsterno_x_TelaioMaggiorato(nomeBordo As String) As Bordo
        Return Me._bordoEsterno
    End Function

    ''' <summary>
    ''' 20100223
    ''' queste function si aspettano l'ID del subItem per il quale va ritornato il riferimento di bordo
    ''' Al riguardo valutare la possibilità di passare listOfSubItems x ridurre
    ''' 20100211
    ''' function che ritorna il bordo geometrico esterno del Telaio di riferimento
    ''' utilizzato nella Luce x il calcolo delle aste RIN_x_Tipologia.
    ''' Gli oggetti subordinati alla luce non possono utilizzare direttamente il proprio BordoEsterno.
    ''' In tal caso per motivi di coerenza puramente grafica devono utilizzare il bordo esterno della 
    ''' serItem letta da listOfSubItems per lo SUBTYPECODE del proprio tipo listOfSub.
    ''' ES. Inglesina.getBordoOfSubItem_Rif_EsternoTelaio("#PANELLO").getSuperficie()
    ''' </summary>
    ''' <param name="subItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overridable Function getBordoOfSubItem_Rif_EsternoTelaio(subItem As SerItem) As Bordo
        ' The base version climbs to the parent and passes Me in place of the argument, until a
        ' type that overrides it answers.
        Return getParent.getBordoOfSubItem_Rif_EsternoTelaio(Me)

    End Function
    Public Function hasBordoArcuato() As Boolean

        If getBordoInterno() Is Nothing Then Return False

        Return getBordoInterno.hasBordoArcuato
    End Function

    ''' <summary>
    ''' Restituisce TRUE se è presente un bordo inclinato rispetto agli assi di riferimento orizzontale/verticale.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function hasBordoInclinato() As Boolean
        If getBordoInterno() Is Nothing Then Return False
        Return getBordoInterno.hasBordoInclinato
    End Function

    '17.2.b.2.1.1 19.03.09   Gestiti gli Incastri degli Affiancati
    Friend Overridable Function getIncastro_by_LatoPos(latoPos As String) As Decimal
        Return 0
    End Function

    Public Function isInElenco(stringaElencoValori As String) As Boolean
        ' "*" matches every item.
        If stringaElencoValori = "*" Then '20.2.21	11.01.2007	Impostato il filtro * x applicare in tutti i casi
            Return True
        End If
        Dim strSeparatore As String
        ' One separator is chosen: comma if present, else '-', else '+'. A separator at the very
        ' first position is not detected. Each entry is trimmed and compared exactly with
        ' getNomeIndice. For example, "1, 3, 5" matches an item whose index name is "3".
        If stringaElencoValori.IndexOf(",") > 0 Then
            strSeparatore = ","
        ElseIf stringaElencoValori.IndexOf("-") > 0 Then
            strSeparatore = "-"
        ElseIf stringaElencoValori.IndexOf("+") > 0 Then
            strSeparatore = "+"
        Else
            strSeparatore = ","
        End If
        Dim arr() As String = stringaElencoValori.Split(strSeparatore)
        Dim strVal As String
        strVal = getNomeIndice()
        For Each var As String In arr
            var = var.Trim
            If strVal = var Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' cerca il primo parent DM dello stesso tipo risalendo ricorsivamente al solo livello superiore.
    ''' Se non lo trova torna Nothing
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getParent(parentTypeCode As String) As SerItem

        ' Only ancestors are searched, never this item. The nearest one with the type code wins.
        If IsNothing(_parent) Then Return Nothing

        If _parent.getItemTypeCode = parentTypeCode Then Return _parent

        Return _parent.getParent(parentTypeCode)

    End Function

    Public Overridable Function isAppartenenteA(ByVal parentID As String) As Boolean
        Return False
    End Function

    Friend Function getInfoGeometricheBordo() As String

        If IsNothing(_bordoEsterno) Then Return ""

        Dim info As String

        info = ""

        With _bordoEsterno

            Dim verticeCorrente As myPoint
            Dim verticeSucc As myPoint

            ' Each line gives the angle at a vertex, measured counter-clockwise between the
            ' previous and next vertices, and the length of the side to the next vertex.
            For i As Integer = 0 To .getNumeroDiVertici() - 1
                verticeCorrente = .getVertice(i).punto
                Dim verticePrec As myPoint = .getVerticePrecedente(i).punto
                verticeSucc = .getVerticeSuccessivo(i).punto
                If Not String.IsNullOrEmpty(info) Then info = info & vbCrLf

                Dim lunghezza As Decimal = getDistanza(verticeCorrente.X, verticeCorrente.Y, verticeSucc.X, verticeSucc.Y)
                Dim angolo As Decimal = getAngoloDaTrePunti_CoordinateReali_GRADI(verticePrec, verticeCorrente, verticeSucc, DirezioneDiPercorrenzaENUM.SensoAntiorario)
                info = info & " > Angolo: " & getQuotaArrotondataStr(angolo) & "° Lato: " & getQuotaArrotondataStr(lunghezza)


            Next

        End With

        Return info

    End Function

    Public Class InfoTecniche
        Public ID As String
        Public Nome As String
        Public Tipo As String
        Public L As Nullable(Of Decimal)
        Public H As Nullable(Of Decimal)
        Public H2 As Nullable(Of Decimal)
        Public Lv As Nullable(Of Decimal)
        Public Hv As Nullable(Of Decimal)
        Public H2v As Nullable(Of Decimal)
        Public InfoAggiuntive As String
    End Class

    ''' <summary>
    ''' function di utilità x aggiornamento filtri, report, ecc
    ''' 20190514 senza riferimenti al COMPANYPARAM
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getInfoTecniche() As SerItem.InfoTecniche

        Dim info As New InfoTecniche
        info.ID = Me.getID
        info.Tipo = Me.getTipo

        Dim nomePezzo As String

        Try

            ' If the name expression fails, Nome stays Nothing and the rest is still filled in.
            nomePezzo = CStr(getDataManager.evaluateExpression("PROD_PezzoLav_getNome(""" & getID() & """)"))
            info.Nome = nomePezzo

        Catch ex As Exception
            '20190513
            'la proprieta' Nome viene utilizzata impropriamente dalle query xche' pensate per leggere il nome della parte
            'Il nome della parte globalmente non esiste da tempo. Viene generato in fase di calcolo e memorizzato nelle proprieta locali.
            'Quindi deve essere letto solamente a seguito dell'ottimizzazione x il lotto corrente.
        End Try

        If IsNothing(_bordoEsterno) Then Return info

        Try

            Dim estremiEST As Estremi = _bordoEsterno.getEstremi_ConAnalisiDeiBordi

            ' L, H and H2 come from the external outline. Lv, Hv and H2v are set only when a
            ' nominal intersection outline exists. Any failure here leaves these values unset and
            ' is not reported.
            info.L = _bordoEsterno.getLarghezza
            info.H = estremiEST.GetHLatoSX
            info.H2 = estremiEST.GetHLatoDX

            If Me._bordoNominalePerIntersezioni IsNot Nothing Then
                Dim estremi_BordoNominaleInt As Estremi = _bordoNominalePerIntersezioni.getEstremi_ConAnalisiDeiBordi
                info.Lv = _bordoNominalePerIntersezioni.getLarghezza
                info.Hv = estremi_BordoNominaleInt.GetHLatoSX
                info.H2v = estremi_BordoNominaleInt.GetHLatoDX
            End If

        Catch ex As Exception

        End Try

        Dim sAD As New List(Of String)
        Dim bArc As Boolean = False

        Try
            With Me._bordoEsterno
                For i As Integer = 0 To .getNumeroDiVertici() - 1
                    Dim verticeCorrente As Bordo.Vertice
                    Dim verticePrec As Bordo.Vertice
                    Dim verticeSucc As Bordo.Vertice

                    verticeCorrente = .getVertice(i)
                    verticePrec = .getVerticePrecedente(i)
                    verticeSucc = .getVerticeSuccessivo(i)

                    'In List(Of String) memorizzo ad uno ad uno le informazioni associate ad ogni tratto di Bordo
                    If TypeOf verticeCorrente.TrattoDiBordo Is TrattoDiBordo_Arco Then

                        '20081124 aggiunto il nome al raggio
                        bArc = True
                        Dim BACaArc As TrattoDiBordo_Arco = CType(verticeCorrente.TrattoDiBordo, TrattoDiBordo_Arco)
                        Dim strAD As String
                        strAD = "R="
                        strAD &= BACaArc.getRaggio.ToString("#,##0.0")
                        sAD.Add(strAD)
                    Else
                        If Not TypeOf verticePrec.TrattoDiBordo Is TrattoDiBordo_Arco Then

                            Dim Angolo As Decimal        'rif al vertice corrente
                            Angolo = getAngoloDaTrePunti_CoordinateReali_GRADI(verticePrec.punto, verticeCorrente.punto, verticeSucc.punto, DirezioneDiPercorrenzaENUM.SensoAntiorario)

                            ' Any angle other than 90 degrees also sets bArc, so the extra info is
                            ' filled for slanted shapes as well as arcs. A plain rectangle gets an
                            ' empty string.
                            If Angolo <> 90 Then bArc = True

                            Dim strAD As String
                            ' Numbers here use the current culture, unlike
                            ' FormatValueAsValidString. For example, the entry for the second
                            ' vertex at 45 degrees reads "A2=45.00°" in an invariant-style
                            ' culture.
                            strAD = "A" & (i + 1).ToString & "=" & Angolo.ToString("0.00") & "°"
                            sAD.Add(strAD)

                        End If
                    End If
                Next

                If bArc Then
                    Dim strAD As String
                    strAD = ""
                    For Each s As String In sAD
                        If strAD > "" Then
                            ' Entries are joined with three spaces.
                            strAD &= "   "
                        End If
                        strAD &= s
                    Next
                    info.InfoAggiuntive = strAD

                Else
                    info.InfoAggiuntive = ""
                End If
            End With

        Catch ex As Exception

        End Try

        Return info

    End Function

    Public Function getTipo() As String
        If TypeOf Me Is StrutturaSerramento Then
            Return "Serramento"
        ElseIf TypeOf Me Is Affiancato Then
            Return "Affiancato"
        ElseIf TypeOf Me Is Divisore Then
            Return "Divisore"
        ElseIf TypeOf Me Is Pannello Then
            Return "Pannello"
        Else
            ' Any type not listed is reported as "Elemento".
            Return "Elemento"
        End If
    End Function

    ''' <summary>
    ''' ritorna il perimetro del bordo geometrico esterno
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getPerimetro() As Decimal
        If IsNothing(_bordoEsterno) Then Return Nothing
        Return _bordoEsterno.getPerimetro
    End Function
    Public Function getSuperficie() As Decimal
        If IsNothing(_bordoEsterno) Then Return Nothing
        Return _bordoEsterno.getSuperficie
    End Function

    ''' <summary>
    ''' 20190301
    ''' viene valorizzata soltanto per i Pannelli  = BORDO_UW per PM (altrimenti = BORDO_EST)
    ''' 
    ''' es di utilizzo nella funzione getUW della classe Ser_Pannello
    ''' viene utilizzata anche nella funzione DRV_Pannello.virtual_getSuperficiePerUW (per la verifica dell'area minima dei pannelli maestri)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function getSuperficiePerUW() As Decimal

        ' Without a UW outline the normal surface is used. With one, the result is still 0 when
        ' the external outline is missing.
        If IsNothing(_bordoPerCalcoloUw) Then
            Return getSuperficie()
        Else
            If IsNothing(_bordoEsterno) Then Return Nothing
            Return _bordoPerCalcoloUw.getSuperficie
        End If
    End Function


    Friend Sub azzeraLavorazioni(filtroOrigine As String)
        'La seguente function serve x l'eliminazione di un determinato tipo di lavorazione
        'in base al filtro con cui è partita (ES manutenzione)
        Dim listaLavRimosse As New List(Of Lavorazione)


        ' An empty filter or "*" removes every machining.
        If String.IsNullOrEmpty(filtroOrigine) OrElse filtroOrigine = "*" Then
            listaLavorazioni.Clear()
            Exit Sub
        End If

        ' Matches are collected first and removed afterwards, because removing from a List while
        ' For Each runs over it throws.
        For Each lav As Lavorazione In listaLavorazioni
            If lav.origineDeiDati = filtroOrigine Then listaLavRimosse.Add(lav)
        Next

        For Each lav As Lavorazione In listaLavRimosse
            listaLavorazioni.Remove(lav)
        Next


    End Sub

    ''' <summary>
    ''' The nominal outline is used for intersections when set, the external one otherwise.
    ''' </summary>
    Private Function getBordoPerVerificaIntersezioni() As Bordo
        If Not IsNothing(_bordoNominalePerIntersezioni) Then
            Return _bordoNominalePerIntersezioni
        Else
            Return _bordoEsterno
        End If
    End Function

#Region "Gestione delle Intersezioni"

    Public Function getIntersezioni_con_Affiancati_e_Divisori() As List(Of IntersezioneSulTrattoDiBordo)
        Return getIntersezioni(OpzioniRicercaIntersezioni.Considera_Affiancati_e_Divisori)
    End Function

    Public Function getIntersezioni(opzioni As OpzioniRicercaIntersezioni) As List(Of IntersezioneSulTrattoDiBordo)

        Dim listaIntersezioni As New List(Of IntersezioneSulTrattoDiBordo)

        If IsNothing(getBordoEsterno) Then Return listaIntersezioni

        ' Head segments are skipped. So is any segment lying on the boundary of the parent Luce,
        ' because that side meets the container and not a sibling part.
        For i As Integer = 0 To getBordoEsterno.getNumeroDiVertici - 1

            '20190524
            'non verifichiamo le intersezioni sul tratto di Testa
            If getBordoEsterno.getVertice(i).TrattoDiBordo.isTrattoDiTesta Then Continue For

            '20161122
            '2.5.0790/0
            'Es di TAMPONATURA AMOVIBILE_LUCE LIBERA 410 x 400
            'La verifica xò viene creata x i subItem della Luce che sono PF

            If TypeOf getParent() Is Luce Then
                Dim serLuceRicevente As Luce = CType(getParent(), Luce)

                Dim myP1, myP2 As myPoint
                myP1 = getBordoEsterno.getVertice(i).punto
                myP2 = getBordoEsterno.getVertice(i).getVerticeSuccessivo.punto

                If serLuceRicevente.isPuntiSuTRattoDiBordo(myP1, myP2) Then
                    '14.06.07 
                    'metto una condizione
                    Continue For
                End If
            End If

            ' The receiving outline here is the nominal intersection outline when set. The segment
            ' index is still counted on the external outline.
            listaIntersezioni.AddRange(getIntersezioniSulBordo(getBordoPerVerificaIntersezioni, i, Me, opzioni))
        Next

        Return listaIntersezioni

    End Function

    Public Function getOggettiIncidentiSulLato(latoPosizione As String, opzioni As OpzioniRicercaIntersezioni) As List(Of SerItem)

        NOTA_GestioneIntersezioni()

        Dim listaSerItemsIncidentiSulLato As New List(Of SerItem)

        If IsNothing(getBordoEsterno) Then Return listaSerItemsIncidentiSulLato

        For i As Integer = 0 To getBordoEsterno.getNumeroDiVertici - 1
            ' Every segment whose position label equals latoPosizione is checked. A part touching
            ' more than one such segment is added once per segment, because the list is not
            ' deduplicated.
            If getBordoEsterno.getPosizione_by_IndiceDelLato(i) = latoPosizione Then
                If getBordoEsterno.getVertice(i).TrattoDiBordo.isTrattoDiTesta Then Continue For

                If TypeOf getParent() Is Luce Then
                    Dim serLuceRicevente As Luce = CType(getParent(), Luce)
                    Dim myP1, myP2 As myPoint

                    myP1 = getBordoEsterno.getVertice(i).punto
                    myP2 = getBordoEsterno.getVertice(i).getVerticeSuccessivo.punto

                    If serLuceRicevente.isPuntiSuTRattoDiBordo(myP1, myP2) Then
                        Continue For
                    End If
                End If

                Dim listaIntersezioni As List(Of IntersezioneSulTrattoDiBordo) = New List(Of IntersezioneSulTrattoDiBordo)
                ' Unlike getIntersezioni, the receiving outline here is always the external one.
                listaIntersezioni = getIntersezioniSulBordo(getBordoEsterno, i, Me, opzioni)

                For Each Intersezione As IntersezioneSulTrattoDiBordo In listaIntersezioni
                    listaSerItemsIncidentiSulLato.Add(Intersezione.serItem)
                Next
            End If
        Next

        Return listaSerItemsIncidentiSulLato
    End Function

    ''' <summary>
    ''' Restituisce IntersezioneSulTrattoDiBordo associata all'indice del lato specificato.
    ''' </summary>
    ''' <param name="bordoRicevente"></param>
    ''' <param name="serItemDaIntersecare"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function getIntersezioniSulBordo(bordoRicevente As Bordo, latoIndex As Integer, serItemDaIntersecare As SerItem, opzioni As OpzioniRicercaIntersezioni) As List(Of IntersezioneSulTrattoDiBordo)

        ' Virtual_VerificaIntersezioneComponenti 
        ' Implementata con Clausola OPZIONE

        ' 20.0.0	28.02.08
        ' Cambiato il concetto di intersezione con il Serramento:
        ' Non si prendono in considerazione gli elementi intersecanti ma solo quelli incidenti (per evitare l'utilizzo del serramento 
        ' come uscita per la verifica degli elementi intersecanti e delle condizioni annesse)

        Dim listaIntersezioni As New List(Of IntersezioneSulTrattoDiBordo)

        ' An item with no parent has no container to search, so it always gets an empty list.
        If IsNothing(serItemDaIntersecare.getParent) Then Return listaIntersezioni

        ' The container is the Luce that holds the item. For an item inside an Inglesina the code
        ' climbs Inglesina, then Pannello, then that Pannello's parent. For an item directly
        ' inside a Luce it uses that Luce. Any other parent ends the search with no intersections.
        Dim serItemContenitoreDaIntersecare As Luce
        If TypeOf serItemDaIntersecare.getParent Is Inglesina Then
            serItemContenitoreDaIntersecare = CType( _
                CType(serItemDaIntersecare.getParent, Inglesina).getParent, Pannello).getParent
        ElseIf TypeOf serItemDaIntersecare.getParent Is Luce Then
            serItemContenitoreDaIntersecare = CType(serItemDaIntersecare.getParent, Luce)
        Else
            Return listaIntersezioni
        End If

        'Metto in una lista le Luci Finali presenti all'interno dell'elemento contenitore
        'Su di esse verifico le intersezioni 
        Dim listaLuciFinaliIncidenti As List(Of Luce) = serItemContenitoreDaIntersecare.getListaSubLuciFinali

        Dim verticePrimoTrattoIntersecanteRicevente As myPoint = bordoRicevente.getVertice(latoIndex).punto
        Dim verticeSecondoTrattoIntersecanteRicevente As myPoint = bordoRicevente.getVerticeSuccessivo(latoIndex).punto

        '21.0.4.b.3	25. 03. 07:	Migliorata HP_TAMP x VERIFICA_INTERSEZIONI per VERTICALE_MONC_SU_ORIZZ_PAN_AMOVIBILE
        For Each serItemIntersecante As SerItem In CType(serItemContenitoreDaIntersecare, Luce).getListaSubItemsDellaStessaStruttura(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)

            'verifico solo gli oggetti incidenti
            'coppie di verifiche escluse:
            '   Inglesina/Anta   
            '   Inglesina/UseCase-Luce
            '   Luce Finale/Luce Finale

            ' Aggiornamento: 30.10.07
            ' La funzione qui trattata è stata sostituita alla 
            ' Virtual_VerificaIntersezioneComponenti 
            ' poichè quest'ultima doveva accettare il risultato di due differenti casi di intersezione:
            ' 1) è intersecata da un AFFIANCATO    il cui FLAG Trattodibordoadiacente è stato valorizzato
            ' 2) cade entro il bordo dell'elemento verificato

            'ATTENZIONE
            'I pezzi della INGLESINA con richiamata la stessa funzione
            'dovrebbero riportare gli stessi risultati, ma non è così!!!
            'probabilmente la gestione dell'intersezione con il percorso
            '20090318
            'Lascia stare che è un problema in quanto la verifica dei percorsi cambia!!!!
            '                                       

            '20171124 
            'skippiamo la ricerca di intersezioni con gli stessi SerItems
            'questo caso può verificarsi per la verifica delle LucifinaliIncidenti
            If serItemIntersecante.Equals(serItemDaIntersecare) Then Continue For

            If TypeOf serItemIntersecante Is Inglesina Then Continue For

            ' Only parts of the same parent Telaio are compared, so parts of a cover and parts of
            ' the base frame never intersect each other.
            If Not serItemIntersecante.getParentTelaio().Equals(serItemDaIntersecare.getParentTelaio) Then Continue For

            Dim Intersezione As IntersezioneSulTrattoDiBordo

            ' Each option either jumps to VerificaGliOggetti for the types it accepts, or moves to
            ' the next candidate. Any option not listed here skips every candidate.
            Select Case opzioni
                Case OpzioniRicercaIntersezioni.Considera_Affiancati_e_Divisori
                    If serItemIntersecante.getItemTypeCode = "#AFFIANCATO" Then GoTo VerificaGliOggetti
                    If serItemIntersecante.getItemTypeCode = "#DIV" Then GoTo VerificaGliOggetti
                    Continue For

                Case OpzioniRicercaIntersezioni.Considera_Zoccoli_e_Divisori
                    If serItemIntersecante.getItemTypeCode = "#AFFIANCATO" Then
                        If CType(serItemIntersecante, Affiancato).isZoccolo Then GoTo VerificaGliOggetti
                        Continue For
                    ElseIf serItemIntersecante.getItemTypeCode = "#DIV" Then
                        GoTo VerificaGliOggetti
                    Else
                        Continue For
                    End If

                Case OpzioniRicercaIntersezioni.Considera_Pannelli
                    If serItemIntersecante.getItemTypeCode = "#PANNELLO" Then
                        GoTo VerificaGliOggetti
                    End If
                    Continue For

                Case OpzioniRicercaIntersezioni.Considera_TuttiGliElementi
                    GoTo VerificaGliOggetti

                Case OpzioniRicercaIntersezioni.Considera_LuciFinali
                    'Non ho a disposizione il bordo nominale per le intersezioni (al posto di quello per calcoloUW
                    'Devo restringere il problema solo a LuciFinali incidenti 
                    ' 4. l'intersezione è calcolata solo sul BORDO_PER_CALCOLO UW

                    If serItemIntersecante.getItemTypeCode <> "#LUCE" Then Continue For

                    ' Considera_LuciFinali has no GoTo. A Luce that is a final light of the
                    ' container falls out of the Select and reaches the label on its own.
                    Dim bFound As Boolean = False
                    For Each serLuce As Luce In listaLuciFinaliIncidenti
                        If serLuce.ID = serItemIntersecante.ID Then bFound = True
                    Next
                    If Not bFound Then Continue For
                Case Else
                    Continue For
            End Select


VerificaGliOggetti:

            '1)	l'intersezione avviene a seguito dell'adiacenza
            'Viene verificato l'adiacenza solo con Affiancato.
            'Stessa condizione è importante gestire tra GruppoAnte diversi
            '14.06.07 metto questa condizione anche con tutti gli altri controlli
            'Da attento quando devi gestire piu' serramenti..
            '(mah! in questo caso poni il filtro specifico
            'Condizione obbligatoria x gestione degli elementi specifici

            '20100111
            'durante la gestione della Luce.getLUNGHEZZA(subcomponente) si spostano i bordi interni (y o destb
            'e si costruiscono i rinforzi. Si pongono tra due travetti ed in questa fase accade quanto segue...
            'verifica alquanto complicata senza i controlli grafici!!!
            'verificare la reale implementazione.
            'sicuramente lo spostamento dei bordi potrebbe creare conflitti occorrerebbe
            'probabilmente sarebbe opportuno eliminare le dimensioni inutilizzate compreso
            'il reggiventola!!!!
            'Inoltre bisognerà gestire un subBordoIn tale da poter gestire con il getIncidente
            'i tre aspetti: alloggiamento filo, mezzo filo o distanziato!!!!
            '
            '
            'contrariamente al Rinforzo il bordo intersecante deve coincidere esattamente
            'con il bordo del Rinforzo di intersezione
            'Variabile: getBordoPerIntersezioni

            NOTA_GestioneIntersezioni()
            'LE INTERSEZIONI X TRAVERSI A METà AFFIANCATO CON RINFORZO VANNO GESTITI SUL BORDO NOMINALE PER LE INTERSEZIONI E NON QUELLO INTERNO
            If serItemIntersecante.getItemTypeCode = "#AFFIANCATO" Then
                ' An Affiancato whose first adjacent segment is straight is tested against that
                ' segment rather than its outline. Continue For after a hit stops the outline test
                ' below from adding the same Affiancato twice. If that test finds nothing, the
                ' outline test still runs.
                Dim serAffiancato As Affiancato = CType(serItemIntersecante, Affiancato)

                '19.01.2	22. 03. 07:	Migliorata la condizione di verifica tra i travetti a metà affiancato e il rinforzo di Pannello
                'Le condizioni originali hanno origine dalla funzione virtual di VerificaIntersezioneComponenti dove occorreva discernere tra casi di puntamento intersezione. Ora poichè la verifica si riferisce solo al bordo specificamente definito un bordo nominale per le intersezioni.
                '***inserito controllo su tipologia componente RIN_SPECIALE
                If Not IsNothing(serAffiancato.trattoDiBordoAdiacente_Vertice1) _
                    AndAlso TypeOf serAffiancato.trattoDiBordoAdiacente_Vertice1.TrattoDiBordo Is TrattoDiBordo_Retto Then
                    Intersezione = IntersezioneSulTrattoDiBordo.getIntersezioneConTrattoDiBordo(bordoRicevente, latoIndex, _
                            serAffiancato.trattoDiBordoAdiacente_Vertice1, serAffiancato.trattoDiBordoAdiacente_Vertice2)
                    If Not IsNothing(Intersezione) Then
                        Intersezione.serItem = serAffiancato
                        listaIntersezioni.Add(Intersezione)
                        Continue For

                    End If
                End If
            End If

            ' This uses the candidate's nominal intersection outline when one is set, otherwise
            ' its external outline.
            Dim bordoPerVerificaIntersezioni As Bordo = serItemIntersecante.getBordoPerVerificaIntersezioni

            '14.4.24		05 01 2005:	Introdotta variabilizzazione per verifica intersezione tra RINFORZI x GRUPPI DI PANNELLI CONTIGUI

            Intersezione = IntersezioneSulTrattoDiBordo.getIntersezioneConBordo(bordoRicevente, latoIndex, bordoPerVerificaIntersezioni)

            'la funzione getIntersezione ritorna Nothing quando l'intersezione non coinvolge il lato indicato
            If IsNothing(Intersezione) Then Continue For

            ' Nothing from the outline test means the candidate does not touch side latoIndex.
            ' Only hits reach this point, and each is tagged with the part that caused it.
            Intersezione.serItem = serItemIntersecante

            listaIntersezioni.Add(Intersezione)

        Next

        Return listaIntersezioni

    End Function

#End Region

#Region "Funzioni per la gestione di traversi e collegamenti tra le parti strutturali (gruppiAnta, telai ecc)"

    Public Function isTraverso() As Boolean

        'Verifica se l'elemento è un traverso nel presupposto che this sia un Affiancato, Divisore o Listello
        'verifica solo le dimensioni del CostructionBordo in termini di aspetto rettangolare. 
        'l'elemento viene definito orizzontale se non è Traversoforcedvert ed NON ha il Lato Max In senso Verticale

        If IsNothing(_bordoEsterno) Then Return False

        ' Only Affiancato, Divisore and Listello can be traverses. They count as horizontal when
        ' their longest side is not vertical.
        If Not TypeOf Me Is Affiancato AndAlso Not TypeOf Me Is Divisore _
            AndAlso Not TypeOf Me Is Listello Then Return False

        If _bordoEsterno.isLatoMaxDispostoInVerticale Then Return False

        Return True

    End Function

    Public Function isTraversoINF_GruppoAnte() As Boolean

        If Not isTraverso() Then Return False

        For Each Item As SerItem In getParent.getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf Item Is GruppoAnte Then
                Dim e As Estremi = Item.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
                Dim P As New myPoint
                ' The test point is the middle of the group's lowest edge. For example, a group
                ' from X 0 to 1000 with YMin 50 gives (500, 50).
                P.X = (e.XMax + e.XMin) / 2
                P.Y = e.YMin

                ' Only the first GruppoAnte in the list decides the result. With no GruppoAnte the
                ' function ends without a Return and yields False.
                If isPuntoNelBordo(P, _bordoEsterno) Then Return True Else Return False
            End If

        Next

    End Function

    ''' <summary>
    ''' 20150612
    ''' function prevista per l'analisi degli elementi superiori con traversi sovrastanti.
    ''' 
    ''' in uscita possono essere ritornati i gruppi Anta Sovrastanti.
    ''' 
    ''' Se si tratta di un GRUPPO MAGGIORATO, in tal caso il GRUPPO Anta' sopra e' solo uno.
    ''' 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaGruppoAnteSovrastanti() As List(Of GruppoAnte)

        Dim listaGruppiSovrastanti As New List(Of GruppoAnte)

        If Not isTraverso() Then Return listaGruppiSovrastanti

        For Each Item As SerItem In getParent.getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf Item Is GruppoAnte Then
                Dim e As Estremi = Item.getBordoEsterno.getEstremiDeiVertici_IgnoraBordoArcuato
                Dim P As New myPoint
                P.X = (e.XMax + e.XMin) / 2
                P.Y = e.YMin

                ' Unlike isTraversoINF_GruppoAnte, every group whose bottom midpoint falls in this
                ' traverse is collected.
                If isPuntoNelBordo(P, _bordoEsterno) Then
                    listaGruppiSovrastanti.Add(Item)
                End If
            End If

        Next

        Return listaGruppiSovrastanti

    End Function


    ''' <summary>
    ''' Ritorna la lista di Luci FINALI presenti col nome del livello. Non prevede la verifica su riconoscimento del tipo riempimento PF non riconosciuto SENZA MIN/MAX 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubLuciFinali() As List(Of Luce)

        Dim listaLuciFinali As New List(Of Luce)

        ' Exploration stops at a GruppoAnte, which is kept. Only lights with no sub-lights are
        ' counted as final.
        For Each subLuce As Luce In getListOfSubItems_LUCE_RIC_Ottimizzata(TipoDiEsplorazioneDellaStruttura.EsploraFinoA_GruppoAnte_Incluso)
            'Elimino la lista di tutti gli elementi per poi prendere solo quelli finali
            If Not subLuce.hasSubLuci Then
                listaLuciFinali.Add(subLuce)
            End If
        Next

        Return listaLuciFinali

    End Function

    ''' <summary>
    ''' Returns a list of subLucies containing Pannello.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubItems_PANNELLI_RIC(tipoEsplorazioneRIC As TipoDiEsplorazioneDellaStruttura) As List(Of Pannello)

        Dim listaPannelli As New List(Of Pannello)

        For Each serLuce As Luce In getListOfSubItems_LUCE_RIC_Ottimizzata(tipoEsplorazioneRIC)

            If serLuce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Pannello Then
                listaPannelli.Add(serLuce.getPannello)
            End If
        Next


        Return listaPannelli

    End Function

    ''' <summary>
    ''' Returns a list of subLucies containing Pannello or nothing.
    ''' Use only in the entry serItem is a LUCI LIBERA or a luce containing a Pannello.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListaSubItems_PANNELLI_o_PANVUOTO_RIC(tipoEsplorazioneRIC As TipoDiEsplorazioneDellaStruttura) As List(Of Pannello)

        Dim listaPannelli As New List(Of Pannello)
        Dim colLuci As New List(Of Luce)


        ' The item itself is checked first when it is a Luce.
        If TypeOf Me Is Luce Then
            colLuci.Add(CType(Me, Luce))
        End If
        colLuci.AddRange(getListOfSubItems_LUCE_RIC_Ottimizzata(tipoEsplorazioneRIC))

        For Each serLuce As Luce In colLuci
            If serLuce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Pannello Then
                listaPannelli.Add(serLuce.getPannello)
            ElseIf serLuce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Vuota Then
                ' A light with an empty fill adds a new Pannello built with no Luce, so empty
                ' lights still appear in the list. Lights with any other fill are left out.
                listaPannelli.Add(New Pannello(CType(Nothing, Luce)))
            End If
        Next

        Return listaPannelli

    End Function

    ''' <summary>
    ''' Ritorna la lista di Luci FINALI incidenti sul lato della Luce richiamante.
    ''' Effettua ricerche incidenti su bordo nominale (al netto intersezioni tetto)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLuciFinaliIncidentiSulLato(latoPosizione As String) As List(Of Luce)
        Dim listaLuciFinaliIncidenti As New List(Of Luce)

        Dim latoIndex As Integer = getBordoEsterno.getIndiceDelLato_by_Posizione(latoPosizione)

        ' A side position that has no matching index, as on a triangular outline, gives an empty
        ' list.
        If latoIndex < 0 OrElse latoIndex >= getBordoEsterno.getNumeroDiVertici Then Return listaLuciFinaliIncidenti

        Dim bordoRicevente As Bordo
        bordoRicevente = getBordoEsterno

        ' Only an item inside a Luce has siblings to compare against.
        If IsNothing(getParent) OrElse Not TypeOf getParent() Is Luce Then Return listaLuciFinaliIncidenti

        Dim serLuceRicevente As Luce
        serLuceRicevente = CType(getParent(), Luce)

        For Each subItem As SerItem In serLuceRicevente.getListaSubItemsDelSerramento_SenzaCover(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            'considero solo le Luci finali e diverse
            If TypeOf subItem Is Luce AndAlso Not subItem.Equals(Me) _
                AndAlso subItem.getParentTelaio.Equals(getParentTelaio) AndAlso Not CType(subItem, Luce).hasSubLuci() Then

                ' Candidates are other final lights of the same frame, checked against their
                ' nominal intersection outline when set.
                Dim bordoSubItem As Bordo = subItem.getBordoPerVerificaIntersezioni

                Dim Intersezione As IntersezioneSulTrattoDiBordo
                Intersezione = IntersezioneSulTrattoDiBordo.getIntersezioneConBordo(bordoRicevente, latoIndex, bordoSubItem)
                If Not IsNothing(Intersezione) Then
                    'POSSIBILE DEADLOCK
                    listaLuciFinaliIncidenti.Add(CType(subItem, Luce))
                End If

            End If
        Next

        Return listaLuciFinaliIncidenti

    End Function

#End Region

#Region "Diverse"


    ''' <summary>
    ''' Ritorna il particolare presente sulla posizione di intersezione indicata.
    ''' FUNZIONA sia per elementi appartenenti alla cover sia per gli altri.
    ''' </summary>
    ''' <param name="latoDiIntersezione"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getComponenteIntersecato(latoDiIntersezione As String) As SerItem

        developer.CodiceDaMigliorare()
        '20160508 Il codice raltivo al DescrittoreSferico e' da migliorare e i vari casi vanno scorporati nei vari override delle funzioni


        If IsNothing(getBordoEsterno) Then Return Nothing

        'reperisco l'indice del latoDiIntersezione corrispondente
        Dim LatoDiIntersezioneIndex As Integer
        ' The side index comes from the external outline, but its end points are read from the
        ' intersection outline below.
        LatoDiIntersezioneIndex = getBordoEsterno.getIndiceDelLato_by_Posizione(latoDiIntersezione)

        'Verifico se l'indice (nel caso il telaio sia triangolare).
        If LatoDiIntersezioneIndex < 0 OrElse LatoDiIntersezioneIndex >= getBordoEsterno.getNumeroDiVertici Then Return Nothing

        Dim serTelaio As Telaio
        serTelaio = getParentTelaio()

        Dim BordoPerVerificaIntersezioniConSerItem As Bordo = getBordoPerVerificaIntersezioni()

        Dim punto1Lato As myPoint
        Dim punto2Lato As myPoint

        punto1Lato = BordoPerVerificaIntersezioniConSerItem.getVertice(LatoDiIntersezioneIndex).punto
        punto2Lato = BordoPerVerificaIntersezioniConSerItem.getVerticeSuccessivo(LatoDiIntersezioneIndex).punto

        ' 1) il lato tra i punti 1 e 2 deve essere una retta x poterci incidere un Affiancato! 
        If Not TypeOf BordoPerVerificaIntersezioniConSerItem.getVertice(LatoDiIntersezioneIndex).TrattoDiBordo Is TrattoDiBordo_Retto Then
            ' Only a straight side can carry an Affiancato or Divisore, so an arc side always
            ' returns Nothing.
            Return Nothing
        End If

        ' Asking the frame for items of the same structure means that on a cover frame only cover
        ' items are searched, and on a base frame only base items.
        For Each Item As SerItem In serTelaio.getListaSubItemsDellaStessaStruttura(TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta)
            If TypeOf Item Is Affiancato OrElse TypeOf Item Is Divisore Then
                '2) Appartenenza al contesto di ricerca (2.4.6 Telaio) stesso tel 
                '3) E' solo uno sovrapposto sul lato di COROP (quello che coinvolge i punti 1 e 2)

                '21.0.4.b.4	04. 04. 07:	Introdotta variabilizzazione per verifica posizionamento Tappo Speciale con forceDimixed ***Inserita VariabileK in funzione inserita verifica punto 2 su coincidenza bordo
                'analizzando la funzione 
                'Virtual_VerificaIntersezioniComponenti("G")
                'ci si accorge che alla stringa VERIFICA_LATO 
                'sono stati associati RIF_ELEMENTO_PANNELLO_A_POSIZIONE_and_DESC_OPPOSTO
                '(trova il pannello (Vetro-Telaio) a quella posizione e controlla se accanto a 90° al pannello esiste un descrittore.
                'ES. La contromano genera Descrittore qui si verifica il Lato COROP (gestione tappo speciale)
                '(qui si verificano solo gli elementi aventi Bordo intersecato.)

                If Not Item.Equals(Me) Then
                    'Parte 1: Condizioni VERIFICATE Reperimento TUTTI GLI Affiancati Appartenenti al serItem di ricerca:
                    If Item.getParentTelaio.Equals(serTelaio) Then

                        'Parte 4: Condizioni NON VERIFICATE 
                        'Reperimento UNI COROP specifico lato gestito ('G')
                        'RISOLVERE DESCRITTORI SPECIALI. Il DESCRITTORE SPECIALE deve inserire nella lista degli elementi sovrapposti anche il particolare a 90° inegrandolo al bordo intersecante. e sottraendo quella minore non intersecata.

                        '5) Viene applicata la verifica considerando che Item deve essere sovrapposto con il bordo sul lato definito altrimenti non lo sovrapongo.
                        '6) Viene riconosciuto il reale COROP che è ora solo 1

                        'Condizioni:
                        '       item deve contenere il BORDO del lato intersecato.         
                        If Not utility.IsNothing(Item.getBordoPerVerificaIntersezioni) AndAlso _
                                Item.getBordoPerVerificaIntersezioni().isPuntoSulBordo(punto1Lato) AndAlso _
                                Item.getBordoPerVerificaIntersezioni().isPuntoSulBordo(punto2Lato) Then

                            ' The first Affiancato or Divisore of the same frame whose
                            ' intersection outline holds both end points of the side is returned.
                            ' Nothing is returned when none does.
                            Return Item

                        End If
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

#End Region


End Class
