''' <summary>
''' Collects commands into one text, one per line: addCDDX skips null or empty commands and adds no
''' leading newline, getComandiDDX returns the text, and clear resets it to Nothing.
''' </summary>
Public Class ComandiDDX
    Public pComandiDDX As String

    Friend Sub clear()
        pComandiDDX = Nothing
    End Sub

    Public Sub addCDDX(ByVal comando As String)
        If Not String.IsNullOrEmpty(comando) Then
            If String.IsNullOrEmpty(Me.pComandiDDX) Then
                Me.pComandiDDX = comando
            Else
                Me.pComandiDDX = Me.pComandiDDX & vbNewLine & comando
            End If
        End If
    End Sub

    Friend Function getComandiDDX() As String
        Return pComandiDDX
    End Function


End Class
