''' <summary>
''' Holds nullable X and Y bounds and derives two heights, each being one side's YMax value minus
''' YMin.
''' </summary>
Public Class Estremi
    Public XMin As Decimal?
    Public XMax As Decimal?
    Public YMin As Decimal?
    Public YMax As Decimal?
    Public YMax_a_DX As Decimal?
    Public YMax_a_SX As Decimal?

    Public Function GetHLatoSX() As Decimal?
        ' Both values must be set, otherwise Nothing is returned; for example, YMax_a_SX 7.5 and
        ' YMin 2 give 5.5.
        If Not YMax_a_SX Is Nothing AndAlso Not YMin Is Nothing Then
            Return YMax_a_SX - YMin
        End If
        Return Nothing
    End Function
    Public Function GetHLatoDX() As Decimal?
        If Not YMax_a_DX Is Nothing AndAlso Not YMin Is Nothing Then
            Return YMax_a_DX - YMin
        End If
        Return Nothing
    End Function
End Class
