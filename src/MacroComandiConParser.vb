''' <summary>
''' Splits macro-command text on CRLF into MacroComando objects, one per non-empty trimmed line,
''' kept in their original order in listaMacroComandi. Each MacroComando wraps one command and
''' exposes its parts: the text before and after the first dot, and the text before and after the
''' first equals sign. hasPrimoIdentificativo and startWithFunction tell whether the leading dot
''' really separates an identifier, rather than sitting inside function arguments or an assigned
''' value.
''' </summary>
Public Class MacroComandiConParser
    Friend listaMacroComandi As List(Of MacroComando)

    Public Class MacroComando
        Private mc As String
        Public Sub New(macroComando As String)
            mc = macroComando
        End Sub

        Public Function getComandoCompleto() As String
            Return mc
        End Function
        Public Function getComandoCompleto_toUpper() As String
            Return mc.ToUpper
        End Function
        ''' <summary>
        ''' Returns False when the first dot lies between an earlier "(" and its ")" or comes after
        ''' an "=". "12.SPESSORE=70" is True, "f(a.b)" is False, and "PROP=1.5" is False.
        ''' </summary>
        Public Function hasPrimoIdentificativo() As Boolean
            Dim pos As Integer
            Dim posPRMID As Integer
            posPRMID = mc.IndexOf(".")
            If posPRMID < 0 Then
                Return False
            End If

            'Verifica che il punto non sia l'ultimo della captura della funzione
            pos = mc.IndexOf("(")
            If pos >= 0 AndAlso pos < posPRMID Then
                pos = mc.IndexOf(")")
                If pos < 0 OrElse pos >= posPRMID Then
                    'Non contiene il "." step ma è una funzione contenente "."
                    Return False
                End If
            End If

            'Verifica che il punto non sia l'ultimo della captura della prop prima di "="
            pos = mc.IndexOf("=")
            If pos >= 0 AndAlso pos < posPRMID Then
                'Non contiene il "." step successivi. Lo contiene solo nell'assegnazione della prop successiva al "="
                '   es.   ANTA1.PORTA_ITEMS(3).SETTA=FNESTRA.PORTA_E_FINESTRA=6.0
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Uses the whole command when there is no leading identifier. "getAnta(1).x" yields
        ''' "getAnta(1)" and therefore True.
        ''' </summary>
        Public Function startWithFunction() As Boolean
            Dim pos As Integer
            Dim PrimoID As String
            If Not hasPrimoIdentificativo() Then
                PrimoID = mc
            Else
                pos = mc.IndexOf(".")
                PrimoID = mc.Substring(0, pos).Trim
            End If

            Return (PrimoID.IndexOf("(") >= 0)

        End Function

        ''' <summary>
        ''' When there is no dot, this returns the whole command, whereas
        ''' getPrimoIdentificativoToUpper returns Nothing. Both simply cut at the first dot.
        ''' </summary>
        Public Function getPrimaParte() As String
            Dim pos As Integer = mc.IndexOf(".")

            If pos < 0 Then Return mc
            Return mc.Substring(0, pos).Trim

        End Function

        Public Function getPrimoIdentificativoToUpper() As String

            Dim pos As Integer = mc.IndexOf(".")

            If pos < 0 Then
                Return Nothing
            End If

            Return mc.Substring(0, pos).Trim.ToUpper

        End Function

        Public Function getComandoSenzaPrimoIdentificativo() As String

            Dim pos As Integer = mc.IndexOf(".")
            If pos < 0 Then
                Return mc
            End If

            Dim restMC As String = mc.Substring(pos + 1).Trim
            Return restMC

        End Function

        ''' <summary>
        ''' Without "=", this returns an empty string while getValore returns Nothing. For
        ''' "12.SPESSORE = 70" they return "12.SPESSORE" and "70".
        ''' </summary>
        Public Function getCommandBeforeEquals_ToUpper() As String
            Dim pos As Integer = mc.IndexOf("=")
            If pos < 0 Then
                Return ""
            End If
            Return mc.Substring(0, pos).Trim.ToUpper
        End Function

        Public Function getValore() As String
            Dim pos As Integer = mc.IndexOf("=")
            If pos < 0 Then
                Return Nothing
            End If
            Return mc.Substring(pos + 1).Trim
        End Function

    End Class

    Public Sub New(macroComandi As String)
        listaMacroComandi = New List(Of MacroComando)

        ' A Nothing input makes Split throw. Each piece is trimmed of spaces and stray line feeds,
        ' and empty pieces are skipped, so blank lines and a trailing CRLF add no command.
        Dim listaMC As String() = macroComandi.Split(vbCrLf, StringSplitOptions.None)
        Dim mc As String
        For Each mcStr As String In listaMC
            mc = mcStr
            If Not utility.IsNothing(mc) Then
                mc = mc.Trim
                mc = mc.Trim(CChar(vbLf))
            End If
            If String.IsNullOrEmpty(mc) Then Continue For

            Dim newMC As New MacroComando(mc.Trim)
            listaMacroComandi.Add(newMC)

        Next


    End Sub



End Class
