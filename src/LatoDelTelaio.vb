''' <summary>
''' Models one named side of a frame as a leaf item with no sub-items. Its ID, name and index all
''' come from the side name given at construction. Its length is looked up by that name on the
''' parent frame's outer border, and its thickness and drawing level come from the parent frame.
''' </summary>
Public Class LatoDelTelaio
    Inherits SerItem

    Private _latoNome As String

    Friend Sub New(latoName As String, telParent As Telaio)
        MyBase.New(telParent.getSerramento())

        _latoNome = latoName
        setParent(telParent)
        ' A frame "T1" with side "A" gives "T1.LATO(A)".
        ID = $"{telParent.ID}.LATO({latoName})"


    End Sub

    Public ReadOnly Property getNomeDelLato As String
        Get
            Return _latoNome
        End Get
    End Property

    Public Overrides Function getNomeIndice() As String
        Return _latoNome
    End Function

    Public Overrides Function getItemTypeCode() As String
        Return "#TELAIO.LATO(*)"
    End Function
    Public Overrides Function getLinkedObject() As SerItem
        Return Nothing
    End Function
    Public Overrides Function getSezione() As Decimal
        Return 0
    End Function

    Public Overrides Function getSpessore() As Decimal
        ' A side has no thickness of its own and uses its frame's thickness.
        Return getParentTelaio().getSpessore()
    End Function

    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Return New List(Of SerItem)
    End Function

    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Return New List(Of Luce)
    End Function


    Friend Overrides Function getLivelloPerDisegno() As Integer
        ' Drawn at the same level as its frame, with no added level.
        Return getParent.getLivelloPerDisegno()
    End Function

    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)
    End Sub

    Public Overrides Function getParentTelaio() As Telaio
        ' The parent is the Telaio passed to the constructor.
        Return getParent()
    End Function

    Public Overrides Function getLunghezza(Optional subComponente As String = Nothing) As Decimal
        ' Throws if the frame is not set, because the length can only come from the frame's
        ' border.
        If IsNothing(getParent()) Then Throw New Exception("Errore in 'LatoDelTelaio.getMetriLineari.getParent()': telaio non impostato!")
        Return getParent().getBordoEsterno().getLungezzaDelLato(getNomeDelLato())
    End Function

    Friend Overrides Function getMacroComandi() As String
        ' An empty MacroComandi, so no commands are produced for a side.
        Dim MC As New MacroComandi


        Return MC.getMacroComandi()
    End Function

#Region "METODI ottenuti per override dalla superclasse SerItem (OK)"
    'INIZIO-METODI ottenuti per override dalla superclasse SerItem
    '----------------------------------------------

    Public Overrides Function getInfo() As String
        Return Nothing
    End Function
#End Region
End Class
