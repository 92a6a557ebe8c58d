''' <summary>
''' Models a grid of bars set inside a panel. Its row and column divisions are colon-separated
''' weight strings that live on the parent panel, not on this object, and its section and colour are
''' read from that panel too. The weight strings are parsed again on every read, so the counts and
''' sums always follow the panel's current strings. Its Listello children are rebuilt in three
''' steps: call iniziaRidefinizioneListelli, then addListello once for each position code, then
''' terminaDefinizioneListelli. A bar whose code comes back is kept as the same object, and the
''' others are dropped.
''' </summary>
Public Class Inglesina
    Inherits SerItem

    ''' <summary>
    ''' Set only by getClone, where it points a clone back to the Inglesina it was made from;
    ''' getLinkedObject returns it.
    ''' </summary>
    Friend _linkedInglesina As Inglesina

    ''' <summary>
    ''' Holds the panel data that the properties below read and write, so the constructor must set
    ''' it before any of them are used.
    ''' </summary>
    Dim pannelloParent As Pannello

    'INIZIO-dichiarazione dei campi privati
    Private _listelli As New List(Of Listello)
    ''' <summary>
    ''' Holds the previous bars between iniziaRidefinizioneListelli and terminaDefinizioneListelli,
    ''' so that addListello can reuse them; it is emptied at both ends.
    ''' </summary>
    Private _listelliRiutilizzabili As New List(Of Listello)
    'FINE-dichiarazione dei campi privati

    ''' <summary>
    ''' Crea una Inglesina generica in "parentPannello"
    ''' </summary>
    ''' <param name="pannelloParent"></param>
    Public Sub New(pannelloParent As Pannello)
        MyBase.New(pannelloParent.getSerramento())
        setParent(pannelloParent)
        ' Built from the panel ID, so a panel "P1" gives "P1.INGLESINA".
        ID = $"{pannelloParent.ID}.INGLESINA"
        Me.pannelloParent = pannelloParent
    End Sub

    Public Overrides Function getItemTypeCode() As String
        Return "#INGLESINA"
    End Function

    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedInglesina
    End Function
    Public Overrides Function getSezione() As Decimal
        Return Me.sezione
    End Function
    Public Overrides Function getSpessore() As Decimal
        Return 0
    End Function

    Friend Overrides Function getLivelloPerDisegno() As Integer
        ' Draws one level above its parent panel.
        Return getParent().getLivelloPerDisegno() + 1
    End Function

    Public ReadOnly Property numRighe As Integer
        Get
            ' Never zero, because pesiRipartizioneRighe always returns at least one weight, so
            ' numeroTraversi is never negative.
            Return Me.pesiRipartizioneRighe.Count
        End Get
    End Property
    Public ReadOnly Property numeroTraversi As Integer
        Get
            ' For example, "1:2:1" gives 3 rows and 2 crossbars.
            Return numRighe - 1
        End Get
    End Property
    Public ReadOnly Property numColonne As Integer
        Get
            Return Me.pesiRipartizioneColonne.Count
        End Get
    End Property
    Public ReadOnly Property numeroMontanti As Integer
        Get
            Return numColonne - 1
        End Get
    End Property

    Public ReadOnly Property pesiRipartizioneRighe() As List(Of Decimal)
        Get
            Dim listaPesi As New List(Of Decimal)
            Try
                Dim val As String = Me.criterioRipartizioneRighe
                ' A null or empty string means one undivided row with weight 1.
                If String.IsNullOrEmpty(val) Then listaPesi.Add(1) : Return listaPesi
                ' "1:2:1" becomes [1, 2, 1]; Decimal.Parse uses the current culture.
                Dim tokens() As String = val.Split(":")
                For Each item As String In tokens
                    listaPesi.Add(Decimal.Parse(item))
                Next
                Return listaPesi
            Catch ex As Exception
                'Alcuni dati vanno resettati perché incompatibili
                listaPesi.Add(1)
                ' An unparsable token keeps the weights read before it and adds a 1, so "1:x"
                ' gives [1, 1].
                Return listaPesi
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same parsing and fallbacks as pesiRipartizioneRighe, applied to the column string.
    ''' </summary>
    Public ReadOnly Property pesiRipartizioneColonne() As List(Of Decimal)
        Get
            Dim listaPesi As New List(Of Decimal)
            Try
                Dim val As String = Me.criterioRipartizioneColonne

                'Nuova gestione default per valori NULL
                If String.IsNullOrEmpty(val) Then listaPesi.Add(1) : Return listaPesi

                Dim tokens() As String = val.Split(":")
                For Each item As String In tokens
                    listaPesi.Add(Decimal.Parse(item))
                Next
                Return listaPesi
            Catch ex As Exception
                'Alcuni dati vanno resettati perché incompatibili
                listaPesi.Add(1)
                Return listaPesi
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Parses the string again on each read; "1:2:1" sums to 4.
    ''' </summary>
    Public ReadOnly Property sommaPesiRipartizioneRighe As Decimal
        Get
            Dim somma As Decimal = 0
            For Each item In pesiRipartizioneRighe
                Dim peso As Decimal = item
                somma = somma + peso
            Next
            Return somma
        End Get
    End Property

    Public ReadOnly Property sommaPesiRipartizioneColonne As Decimal
        Get
            Dim somma As Decimal = 0
            For Each item In pesiRipartizioneColonne
                Dim peso As Decimal = item
                somma = somma + peso
            Next
            Return somma
        End Get
    End Property

    ''' <summary>
    ''' Stored on the panel, so every Inglesina built on the same panel sees the same value.
    ''' </summary>
    Public Property sezione() As Decimal
        Get
            Return pannelloParent.INGLESINA_SEZIONE
        End Get
        Set(ByVal Value As Decimal)
            pannelloParent.INGLESINA_SEZIONE = Value
        End Set
    End Property


    Public Overrides Function getColore() As String
        Return pannelloParent.getColoreInglesina()
    End Function


    Public Property criterioRipartizioneRighe() As String
        Get
            Return pannelloParent.INGLESINA_RIPARTIZIONE_RIGHE
        End Get
        Set(Value As String)
            pannelloParent.INGLESINA_RIPARTIZIONE_RIGHE = Value
        End Set
    End Property

    Public Property criterioRipartizioneColonne() As String
        Get
            Return pannelloParent.INGLESINA_RIPARTIZIONE_COLONNE
        End Get
        Set(Value As String)
            pannelloParent.INGLESINA_RIPARTIZIONE_COLONNE = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list of the current bars and ignores the options, so adding to or removing
    ''' from the result leaves _listelli unchanged.
    ''' </summary>
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As SerItem.Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Dim res As New List(Of SerItem)
        For Each listello In _listelli
            res.Add(listello)
        Next
        Return res
    End Function

    ''' <summary>
    ''' An Inglesina has no Luce below it, so this is always empty.
    ''' </summary>
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As SerItem.TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Dim res As New List(Of Luce)
        Return res
    End Function


    ''' <summary>
    ''' The clone starts with no bars and reads its data from parentItem's panel, not from this one.
    ''' </summary>
    Public Function getClone(parentItem As SerItem) As Inglesina
        Dim SerItemClonato As Inglesina = New Inglesina(parentItem)
        SerItemClonato._linkedInglesina = Me
        Return SerItemClonato
    End Function
    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)

    End Sub

    Friend Overrides Function getMacroComandi() As String
        Return Nothing
    End Function

    Private Sub setRigheColonne(comando As String)
        'ESEMPIO COMANDO -> @SET_CROCE_RIGHE_COLONNE(2,2)
        Dim pos_start_parametri As Integer = comando.IndexOf("(")
        ' For "@SET_CROCE_RIGHE_COLONNE(2,2)": the text after "(" is "2,2)", trimming gives "2,2",
        ' and splitting gives "2" and "2".
        Dim tokens() As String = comando.Substring(pos_start_parametri + 1).Trim(")").Split(",")
        Dim RipartizioneRighe As String = "1"
        Dim nrighe As Integer = Decimal.Parse(tokens(0))
        ' Appends ":1" once per unit, so 2 gives "1:1:1", which is three rows; 0 gives "1".
        For i As Integer = 1 To nrighe : RipartizioneRighe = RipartizioneRighe + ":1" : Next
        criterioRipartizioneRighe = RipartizioneRighe

        Dim ripartizioneColonne As String = "1"
        Dim ncolonne As Integer = Decimal.Parse(tokens(1))
        For i As Integer = 1 To ncolonne : ripartizioneColonne = ripartizioneColonne + ":1" : Next
        criterioRipartizioneColonne = ripartizioneColonne
    End Sub

#Region "METODI ottenuti per override dalla superclasse SerItem (OK)"
    'INIZIO-METODI ottenuti per override dalla superclasse SerItem
    '----------------------------------------------
    Public Overrides Function getParentTelaio() As Telaio
        Return getParent().getParentTelaio
    End Function

    Public Overrides Function getInfo() As String
        Return Nothing
    End Function
#End Region



    'Metodi per la gestione dei listelli della inglesina
    ''' <summary>
    ''' Restituisce la collezione dei listelli definiti sul pannello corrente
    ''' </summary>
    ''' <returns></returns>
    Public Function getListelli() As List(Of Listello)
        ' Returns the live internal list, so changes made by callers change this Inglesina's bars.
        Return _listelli
    End Function

    Friend Sub eliminaListelli()
        _listelli.Clear()
    End Sub
    ''' <summary>
    ''' Moves every current bar into the reuse pool; without this call first, addListello would find
    ''' nothing to reuse.
    ''' </summary>
    Friend Sub iniziaRidefinizioneListelli()
        _listelliRiutilizzabili.Clear()
        _listelliRiutilizzabili.AddRange(_listelli)
        _listelli.Clear()
    End Sub
    Friend Function addListello(subCodicePosizione As String) As Listello
        Dim res As Listello = Nothing

        'Se il listello per quel subcodicePosizione esiste già allora lo recupero!
        For Each lis As Listello In _listelliRiutilizzabili
            ' When the pool holds several bars with the same code, the last one found is used.
            If lis.subCodicePosizione = subCodicePosizione Then
                res = lis
            End If
        Next
        'Controllo se il Listello è vuoto
        If IsNothing(res) Then
            'Non esiste un listello già definito prima
            res = New Listello(Me)
            ' A new bar gets a fresh ID from the serramento and this Inglesina as parent.
            res.subCodicePosizione = subCodicePosizione
        Else
            'Il listello riutilizzabile va spostato dalla 2° collezione (quella che verrà svuotata)
            _listelliRiutilizzabili.Remove(res)
        End If
        ' The bar is added whether reused or new. A second call with the same code finds no pooled
        ' bar and creates another one.
        _listelli.Add(res)
        Return res
    End Function

    Friend Sub terminaDefinizioneListelli()
        ' Bars left in the pool were not asked for again, so they are dropped here.
        _listelliRiutilizzabili.Clear()
    End Sub

End Class
