''' <summary>
''' Accumulates macro-command text. Each call adds one ID.PROPERTY=VALUE line, and lines are joined
''' with CRLF in pMacroComandi, which getMacroComandi returns and clear resets to Nothing. The
''' shared helpers convert decimals to and from text using English culture.
''' </summary>
Public Class MacroComandi
    Public pMacroComandi As String

    Friend Sub clear()
        pMacroComandi = Nothing
    End Sub

    ''' <summary>
    ''' Nothing values and empty strings add no line. Decimal, Double and Single are formatted with
    ''' English culture, so 2.5 always becomes "ID.PROP=2.5" with a dot. Other types go through VB's
    ''' implicit conversion to String.
    ''' </summary>
    Public Sub addMC_IfNotEmpty(itemID As String, propertyName As String, value As Object)

        If utility.IsNothing(value) Then Exit Sub

        Dim valTxt As String
        If TypeOf (value) Is String Then
            valTxt = CType(value, String)
            If String.IsNullOrEmpty(valTxt) Then Exit Sub
        ElseIf TypeOf (value) Is Decimal Then
            valTxt = getString_FromDecimal_CultureEN(CType(value, Decimal))
        ElseIf TypeOf (value) Is Double OrElse TypeOf (value) Is Single Then
            valTxt = Convert.ToString(value, New Globalization.CultureInfo("en"))
        Else
            valTxt = value
        End If

        Dim MC As String = itemID & "." & propertyName & "=" & valTxt

        addMC(MC)

    End Sub

    Public Shared Function getString_FromDecimal_CultureEN(valDec As Decimal) As String
        Dim dict As Globalization.CultureInfo = New Globalization.CultureInfo("en")
        Return valDec.ToString(dict)
    End Function

    Public Shared Function ReadDecimalFromString(valStr As String) As Decimal
        Dim dict As Globalization.CultureInfo = New Globalization.CultureInfo("en")
        Return Decimal.Parse(valStr, dict)
    End Function


    Public Sub addMC(macroComando As String)
        If String.IsNullOrEmpty(pMacroComandi) Then
            pMacroComandi = macroComando
            Exit Sub
        End If

        pMacroComandi = pMacroComandi & vbCrLf & macroComando
    End Sub

    Friend Function getMacroComandi() As String
        Return pMacroComandi
    End Function
End Class
