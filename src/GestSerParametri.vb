''' <summary>
''' Reads two system parameters through IDataManager.getSysParam_Deprecato and caches each in a
''' Static local shared by all calls. After the first successful read the service is never asked
''' again, and later dataManager arguments are ignored. A Nothing dataManager gives the built-in
''' default and leaves the cache untouched.
''' </summary>
Public Class GestSerParametri

    Friend Shared Function getTolleranzaPerVerificaLatoInclinato(ByVal dataManager As PelroVan.IDataManager) As Decimal
        If PelroVan.utility.IsNothing(dataManager) Then
            Return 10
        Else
            Static _TolleranzaPerVerificaLatoInclinato As Decimal?
            If _TolleranzaPerVerificaLatoInclinato Is Nothing Then
                Try
                    ' CDec throws on a non-numeric string, and that lands in the Catch. A cached 0
                    ' still counts as read, because only Nothing marks "not yet read".
                    _TolleranzaPerVerificaLatoInclinato = CDec(dataManager.getSysParam_Deprecato("GestSerramenti-TolleranzaPerVerificaLatoInclinato"))
                Catch ex As Exception
                    ' A failed read leaves the cache Nothing and gives 10, so the next call
                    ' asks the service again.
                    _TolleranzaPerVerificaLatoInclinato = Nothing
                    Return 10
                End Try
            End If
            Return _TolleranzaPerVerificaLatoInclinato
        End If
    End Function

    Friend Shared Function getTipoOttimizzatore(ByVal dataManager As PelroVan.IDataManager) As String
        If PelroVan.utility.IsNothing(dataManager) Then
            Return "STD"
        Else
            Static _TipoOttimizzatore As String = Nothing
            ' A successful read never leaves the cache empty, since empty becomes STD. So only a
            ' Nothing left by the Catch causes a retry.
            If String.IsNullOrEmpty(_TipoOttimizzatore) Then
                Try
                    _TipoOttimizzatore = dataManager.getSysParam_Deprecato("GestSerramenti-TipoOttimizzatore")
                    If String.IsNullOrEmpty(_TipoOttimizzatore) Then
                        _TipoOttimizzatore = "STD"
                    Else
                        ' The value is uppercased before caching, so a stored "std" is returned as
                        ' "STD".
                        _TipoOttimizzatore = _TipoOttimizzatore.ToUpper
                    End If
                Catch ex As Exception
                    ' Unlike the other getter, an exception here makes this call return Nothing
                    ' rather than the default.
                    _TipoOttimizzatore = Nothing
                End Try
            End If
            Return _TipoOttimizzatore
        End If
    End Function

End Class
