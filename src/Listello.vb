''' <summary>
''' Rapprsenta un listello di collegamento tra parti della strutture (come spalle/traversi/cerniere della finestra e dell'inglesina)
''' </summary>
Public Class Listello
    Inherits SerItem

    ''' <summary>
    ''' Key that Inglesina.addListello matches on to reuse this strip across rebuilds. It is set
    ''' after construction.
    ''' </summary>
    Friend subCodicePosizione As String


    ''' <summary>
    ''' Costruisce l'oggetto a partire dal SerItem pasato
    ''' Individua un listello partendo da pannello e sub codice
    ''' </summary>
    ''' <param name="serItem"></param>
    Public Sub New(serItem As SerItem)
        MyBase.New(serItem.getSerramento())
        ' The ID comes from the assembly and not from the parent, so a reused strip keeps its
        ' ID while a new one gets a fresh one.
        ID = getSerramento().getNewUnusedID()
        setParent(serItem)
    End Sub

    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)

    End Sub

    Public Overrides Function getInfo() As String
        Return ""
    End Function

    Public Overrides Function getItemTypeCode() As String
        Return "#LISTELLO"
    End Function

    Public Overrides Function getLinkedObject() As SerItem
        Return Nothing
    End Function
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Return New List(Of SerItem)
    End Function
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Return New List(Of Luce)
    End Function

    Friend Overrides Function getLivelloPerDisegno() As Integer
        ' Drawn at the same level as its parent.
        Return getParent().getLivelloPerDisegno()
    End Function

    Friend Overrides Function getMacroComandi() As String
        Return ""
    End Function

    Public Overrides Function getParentTelaio() As Telaio
        ' Delegates upward until a Telaio is reached.
        Return getParent().getParentTelaio()
    End Function

    Public Overrides Function getSezione() As Decimal
    End Function

    Public Overrides Function getSpessore() As Decimal
    End Function

#Region "Metodi per la gestione degli MC delle singole classi"

#End Region

End Class
