' Models a special multiple divider inside a Luce. It holds a subdivision type and two
' colon-separated weight strings, one for vertical splits and one for horizontal splits. Macro
' commands set these values through applicaMC, and getMacroComandi writes them back out using the
' same TIPO_SDIV, PESI_DIV_O and PESI_DIV_V keys. The weight strings are stored as raw text and
' parsed on each request into lists, from which the bar counts and per-light weights are derived.
' When a linked divider is set, getTipoSuddivisione reads the type from it and this divider emits
' no macro commands.
Option Strict On


Public Class DivisoreConOpzioniSpeciali
    Inherits SerItem

    Private _TipoSuddivisione As SerramentoTYPE.TipoSuddivisione
    Private _Pesi_DivisioneVerticale As String
    Private _Pesi_DivisioneOrizzontale As String
    ''' <summary>
    ''' When set, getTipoSuddivisione delegates to this divider and getMacroComandi returns an empty
    ''' string.
    ''' </summary>
    Private _linkedDivisoreMultiplo As DivisoreConOpzioniSpeciali

    ''' <summary>
    ''' The base is built from the parent light's serramento, and the ID is assigned before
    ''' setParent links the divider under that light.
    ''' </summary>
    Public Sub New(luceParent As Luce, DivSpecID As String)
        MyBase.New(luceParent.getSerramento)
        ID = DivSpecID
        setParent(luceParent)

    End Sub

    Public Overrides Sub applicaMC(mc As MacroComandiConParser.MacroComando)
        ' Any command for which hasPrimoIdentificativo is true is rejected, as is any key other
        ' than the three below.
        If mc.hasPrimoIdentificativo Then
            Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto)
        End If
        ' Keys are matched upper-cased, so they must match what getMacroComandi writes.
        Select Case mc.getCommandBeforeEquals_ToUpper
            Case "TIPO_SDIV"
                setTipoSuddivisione(mc.getValore)
            Case "PESI_DIV_V"
                setPesiDivisioneVerticale(mc.getValore)
            Case "PESI_DIV_O"
                setPesiDivisioneOrizzontale(mc.getValore)
            Case Else
                Throw New Exception("Impossibile interpretare questa parte di comando: " & mc.getComandoCompleto)
        End Select
    End Sub
    Public Overrides Function getInfo() As String
        Return "Divisore Speciale Multiplo " & getID()
    End Function

    Public Overrides Function getItemTypeCode() As String
        Return "#DIVSM"
    End Function

    ''' <summary>
    ''' applicaMC uses this overload, which turns the textual code into a TipoSuddivisione through
    ''' getTipoSuddivisione_by_Codice.
    ''' </summary>
    Sub setTipoSuddivisione(valore As String)
        _TipoSuddivisione = SerramentoTYPE.TipoSuddivisione.getTipoSuddivisione_by_Codice(valore)
    End Sub

    Sub setTipoSuddivisione(TipoSuddivisione As SerramentoTYPE.TipoSuddivisione)
        _TipoSuddivisione = TipoSuddivisione
    End Sub

    ''' <summary>
    ''' Passing Nothing stores Nothing, so getMacroComandi omits the key. An empty list stores "",
    ''' which still emits "PESI_DIV_V=" and reads back as no weights. For example, " 2 ", "3" is
    ''' stored as "2:3".
    ''' </summary>
    Public Sub setPesiDivisoriVerticali(ListaPesi As List(Of String))
        If IsNothing(ListaPesi) Then
            setPesiDivisioneVerticale(Nothing)
            Exit Sub
        End If
        Dim pesiVerticali As String = ""
        Dim primoVerticale As Boolean = True
        For Each pesoVerticale In ListaPesi
            ' The separator is added before every item but the first, so blank items leave
            ' empty segments that read back as "1": "", "2" gives ":2" and "2", "" gives "2:".
            If Not primoVerticale Then pesiVerticali &= ":"
            primoVerticale = False
            pesiVerticali &= pesoVerticale.Trim
        Next
        setPesiDivisioneVerticale(pesiVerticali)
    End Sub
    Public Sub setPesiDivisoriOrizzontali(ListaPesi As List(Of String))
        If IsNothing(ListaPesi) Then
            setPesiDivisioneOrizzontale(Nothing)
            Exit Sub
        End If
        Dim pesiOrizzontali As String = ""
        Dim primoOrizzontale As Boolean = True
        For Each pesoOrizzontale In ListaPesi
            If Not primoOrizzontale Then pesiOrizzontali &= ":"
            primoOrizzontale = False
            pesiOrizzontali &= pesoOrizzontale.Trim
        Next
        setPesiDivisioneOrizzontale(pesiOrizzontali)
    End Sub

    Private Sub setPesiDivisioneVerticale(valore As String)
        _Pesi_DivisioneVerticale = valore
    End Sub

    Private Sub setPesiDivisioneOrizzontale(valore As String)
        _Pesi_DivisioneOrizzontale = valore
    End Sub

    ''' <summary>
    ''' The bar count is the number of weights minus one, so "2:1:1" gives three weights and two
    ''' bars. No weights or a single weight gives 0.
    ''' </summary>
    Public Function getNumeroMontantini() As Integer
        Dim _listaPesi As List(Of String) = getPesiPerDivisioneVerticale_as_String()
        If IsNothing(_listaPesi) OrElse _listaPesi.Count < 2 Then Return 0
        Return _listaPesi.Count - 1
    End Function


    ''' <summary>
    ''' Same rule as the vertical count, applied to the horizontal weights: "1:1" gives one bar.
    ''' </summary>
    Public Function getNumeroTraversini() As Integer
        Dim _listaPesi As List(Of String) = getPesiPerDivisioneOrizzontale_as_String()
        If IsNothing(_listaPesi) OrElse _listaPesi.Count < 2 Then Return 0
        Return _listaPesi.Count - 1
    End Function


    ''' <summary>
    ''' A Nothing or empty string gives an empty list. Each empty segment becomes "1", so "2::3"
    ''' reads as 2, 1, 3.
    ''' </summary>
    Public Function getPesiPerDivisioneVerticale_as_String() As List(Of String)
        Dim returnList As New List(Of String)
        If String.IsNullOrEmpty(_Pesi_DivisioneVerticale) Then Return returnList
        For Each splitted As String In _Pesi_DivisioneVerticale.Split(":")
            If String.IsNullOrEmpty(splitted) Then
                returnList.Add("1") ' la divisione è implicita
            Else
                returnList.Add(splitted.Trim)
            End If
        Next
        Return returnList
    End Function
    Public Function getPesiPerDivisioneOrizzontale_as_String() As List(Of String)
        Dim returnList As New List(Of String)
        If String.IsNullOrEmpty(_Pesi_DivisioneOrizzontale) Then Return returnList
        For Each splitted As String In _Pesi_DivisioneOrizzontale.Split(":")
            If String.IsNullOrEmpty(splitted) Then
                returnList.Add("1") ' la divisione Orizzontale è implicita
            Else
                returnList.Add(splitted.Trim)
            End If
        Next
        Return returnList
    End Function


    ''' <summary>
    ''' The list is chosen by the stored _TipoSuddivisione field, not by getTipoSuddivisione, so a
    ''' linked divider's type is not used here. Any other type throws. LuceIndex is a zero-based
    ''' position in that list: with montantini and "2:1", index 1 gives 1D, while an index past the
    ''' end fails in the list indexer.
    ''' </summary>
    Public Function getPesoPerSuddivisione_by_LuceIndex(LuceIndex As Integer) As Decimal
        Dim _listaPesi As List(Of String)

        Select Case _TipoSuddivisione
            Case SerramentoTYPE.TipoSuddivisione.SuddivisioneConTraversini
                _listaPesi = getPesiPerDivisioneOrizzontale_as_String()
            Case SerramentoTYPE.TipoSuddivisione.SuddivisioneConMontantini
                _listaPesi = getPesiPerDivisioneVerticale_as_String()
            Case Else
                _listaPesi = Nothing
        End Select
        If IsNothing(_listaPesi) Then Throw New Exception("Errore in 'getPesoPerSuddivisione_by_LuceIndex'")

        Dim PesoAsString As String = _listaPesi(LuceIndex)

        Return CDec(getPesoFromString(PesoAsString))

    End Function

    ''' <summary>
    ''' Weights are converted with CInt, so getPesoPerSuddivisione_by_LuceIndex returns whole
    ''' numbers. Text that fails to convert is rethrown with the offending value in the message.
    ''' </summary>
    Private Function getPesoFromString(PesoAsString As String) As Integer

        Try
            Return CInt(PesoAsString)
        Catch ex As Exception
            Throw New Exception("Errore in ""getPesoFromString"" leggendo """ & PesoAsString & """:" & ex.Message)
        End Try

    End Function


    Public Overrides Function getLinkedObject() As SerItem
        Return _linkedDivisoreMultiplo
    End Function

    Friend Sub setAsLinkedTo(linkedDivisoremultiplo As DivisoreConOpzioniSpeciali)
        _linkedDivisoreMultiplo = linkedDivisoremultiplo
    End Sub

    ''' <summary>
    ''' A divider has no lights or items beneath it, so recursive explorations stop here.
    ''' </summary>
    Public Overrides Function getListOfSubItems_LUCE_RIC_Ottimizzata(TipoEsplorazioneRicorsiva As TipoDiEsplorazioneDellaStruttura) As List(Of Luce)
        Return New List(Of Luce)
    End Function
    Public Overrides Function getListOfSubItemsDiPrimoLivello(opzioni As Opzioni_x_GetSubItemsDiPrimoLivello) As List(Of SerItem)
        Return New List(Of SerItem)
    End Function

    Friend Overrides Function getLivelloPerDisegno() As Integer
        Return -9999
    End Function

    Public Function getTipoSuddivisione() As SerramentoTYPE.TipoSuddivisione
        If Not IsNothing(_linkedDivisoreMultiplo) Then
            Return _linkedDivisoreMultiplo.getTipoSuddivisione
        End If
        Return _TipoSuddivisione
    End Function

    ''' <summary>
    ''' Commands are emitted in a fixed order (type, then horizontal weights, then vertical
    ''' weights), each only when it is set. For example, ID "D1" with vertical weights "2:1" yields
    ''' "D1.PESI_DIV_V=2:1", which applicaMC accepts back.
    ''' </summary>
    Friend Overrides Function getMacroComandi() As String
        If Not IsNothing(_linkedDivisoreMultiplo) Then Return String.Empty

        Dim mcList As New MacroComandi
        Dim mc As String
        If Not IsNothing(_TipoSuddivisione) Then
            mc = getID() & ".TIPO_SDIV=" & _TipoSuddivisione.getCodice
            mcList.addMC(mc)
        End If

        If Not IsNothing(_Pesi_DivisioneOrizzontale) Then
            mc = getID() & ".PESI_DIV_O=" & _Pesi_DivisioneOrizzontale
            mcList.addMC(mc)
        End If
        If Not IsNothing(_Pesi_DivisioneVerticale) Then
            mc = getID() & ".PESI_DIV_V=" & _Pesi_DivisioneVerticale
            mcList.addMC(mc)
        End If

        Return mcList.getMacroComandi
    End Function


    ''' <summary>
    ''' The cast relies on the parent being the Luce passed to the constructor, and getParentTelaio
    ''' walks up through it.
    ''' </summary>
    Public Function getLuceParent() As Luce
        Return CType(getParent(), Luce)
    End Function
    Public Overrides Function getParentTelaio() As Telaio
        Return getLuceParent().getParentTelaio
    End Function

    ''' <summary>
    ''' A divider reports zero section and zero thickness.
    ''' </summary>
    Public Overrides Function getSezione() As Decimal
        Return 0
    End Function
    Public Overrides Function getSpessore() As Decimal
        Return 0
    End Function

End Class
