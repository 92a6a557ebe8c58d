''' <summary>
''' Every member here has an empty body. The name and summary are the whole content, so calling any
''' of them does nothing.
''' </summary>
Public Class developer

#Region "GestioneScuri"

    ''' <summary>
    ''' Aiuto (e note) per implementare <para/>
    ''' la gestione degli scuri e oscuramento...<para/>
    ''' </summary>
    Public Shared Sub AAA_GestioneScuri_DaSistemareSubito()
    End Sub

    ''' <summary>
    ''' Importante... una tantum!
    ''' </summary>
    Public Shared Sub AAA_DaSistemareSubito_x_RefactoringPIM()
    End Sub

    ''' <summary>
    ''' Aiuto (e note) per implementare tra l’altro <para/>
    ''' la gestione del decoro spostabile e non refractario.<para/>
    ''' </summary>
    Public Shared Sub AAA_DaSistemareSubito()
    End Sub

#End Region

#Region "CodiceDaCompletare e CodiceDaMigliorare"

    ''' <summary>
    ''' Codice non completo.
    ''' </summary>
    Public Shared Sub CodiceDaCompletare()
    End Sub

    ''' <summary>
    ''' Codice da migliorare.
    ''' </summary>
    Public Shared Sub CodiceDaMigliorare()
    End Sub

#End Region

#Region "DDX"
    ''' <summary>
    ''' This one has no summary; only its name says what it refers to.
    ''' </summary>
    Public Shared Sub DDX_DaSistemareSubito()
    End Sub

#End Region

End Class
