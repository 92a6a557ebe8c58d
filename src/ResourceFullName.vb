''' <summary>
''' Pairs a ResourceName with its Catalogo as two public string fields.
''' </summary>
Public Class ResourceFullName
    Public Catalogo As String
    Public ResourceName As String
End Class
