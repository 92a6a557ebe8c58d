''' <summary>
''' Three public strings returned by IDataManager.getSerValore: codice, descrizione, macroComando.
''' </summary>
Public Class valore
    Public codice As String
    Public descrizione As String
    Public macroComando As String
End Class
