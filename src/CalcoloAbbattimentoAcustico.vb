''' <summary>
''' Computes a window's Rw, C and Ctr figures from its opening type, air permeability class, gasket
''' count, two glazing unit values and area. The public GetValore maps opening type and permeability
''' class to FC2 or FC3. It then looks up two tables for that category, each keyed by nominal
''' glazing value and minimum gasket count. Ctr is the difference of the two lookups, and an area
''' correction lowers both C and Ctr. The four tables are built once as shared fields and handed out
''' by reference, so callers must not change them.
''' </summary>
Public Class CalcoloAbbattimentoAcustico

    Enum TipoAperturaSerramento
        FinestraFissa_o_Battente
        FinestraScorrevole
    End Enum

    Enum ClassePermeabilitaAllAria
        Classe2
        Classe3_o_Superiore
    End Enum

    Enum TipoDato
        RW
        RWCTR
    End Enum

    Enum TipoSerramento
        FC2
        FC3
    End Enum

    ''' <summary>
    ''' Built once and shared by every call. Rows in each table are in ascending IGUNominale order,
    ''' and the lookup in the private GetValore depends on that order.
    ''' </summary>
    Private Shared ReadOnly RwCtr_FC3 As DataTable = GetTabellaRwCtrFC3()
    Private Shared ReadOnly RwCtr_FC2 As DataTable = GetTabellaRwCtrFC2()
    Private Shared ReadOnly Rw_FC3 As DataTable = GetTabellaRwFC3()
    Private Shared ReadOnly Rw_FC2 As DataTable = GetTabellaRwFC2()

    ''' <summary>
    ''' Each Rows.Add below passes its values in this column order: nominal IGU, resulting value,
    ''' minimum gasket count.
    ''' </summary>
    Private Shared Function NuovaTabella() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("IGUNominale", GetType(Decimal))
        dt.Columns.Add("Valore", GetType(Decimal))
        dt.Columns.Add("NumGuarnizioni", GetType(Integer))
        Return dt
    End Function

    Private Shared Function GetTabellaRwCtrFC3() As DataTable
        Dim dt As DataTable = NuovaTabella()

        dt.Rows.Add(24, 26, 1)
        dt.Rows.Add(25, 27, 1)
        dt.Rows.Add(26, 28, 1)
        dt.Rows.Add(27, 29, 1)
        dt.Rows.Add(28, 30, 1)
        dt.Rows.Add(30, 31, 1)
        dt.Rows.Add(32, 32, 2)
        dt.Rows.Add(34, 33, 2)
        dt.Rows.Add(36, 34, 2)

        Return dt
    End Function

    Private Shared Function GetTabellaRwCtrFC2() As DataTable
        Dim dt As DataTable = NuovaTabella()

        dt.Rows.Add(24, 24, 1)
        dt.Rows.Add(25, 25, 1)
        dt.Rows.Add(26, 26, 1)
        dt.Rows.Add(27, 26, 1)
        dt.Rows.Add(28, 27, 1)
        dt.Rows.Add(30, 27, 1)
        dt.Rows.Add(32, 28, 1)

        Return dt
    End Function

    Private Shared Function GetTabellaRwFC3() As DataTable
        Dim dt As DataTable = NuovaTabella()

        dt.Rows.Add(27, 30, 1)
        dt.Rows.Add(28, 31, 1)
        dt.Rows.Add(29, 32, 1)
        dt.Rows.Add(30, 33, 1)
        dt.Rows.Add(32, 34, 1)
        dt.Rows.Add(34, 35, 1)
        dt.Rows.Add(36, 36, 2)
        dt.Rows.Add(38, 37, 2)
        dt.Rows.Add(40, 38, 2)

        Return dt
    End Function

    Private Shared Function GetTabellaRwFC2() As DataTable
        Dim dt As DataTable = NuovaTabella()

        dt.Rows.Add(27, 25, 1)
        dt.Rows.Add(28, 26, 1)
        dt.Rows.Add(29, 27, 1)
        dt.Rows.Add(30, 28, 1)
        dt.Rows.Add(32, 29, 1)
        dt.Rows.Add(34, 29, 1)
        dt.Rows.Add(36, 30, 1)

        Return dt
    End Function

    ''' <summary>
    ''' Returns the shared table instance itself, so the caller reads the same rows every time.
    ''' </summary>
    Private Shared Function GetTabella(tipoDatoRichiesto As TipoDato, tipoSer As TipoSerramento) As DataTable
        Select Case tipoDatoRichiesto
            Case TipoDato.RW
                Select Case tipoSer
                    Case TipoSerramento.FC2
                        Return Rw_FC2
                    Case TipoSerramento.FC3
                        Return Rw_FC3
                End Select
            Case TipoDato.RWCTR
                Select Case tipoSer
                    Case TipoSerramento.FC2
                        Return RwCtr_FC2
                    Case TipoSerramento.FC3
                        Return RwCtr_FC3
                End Select
        End Select

        Return Nothing
    End Function

    Shared Function GetValore(tipoApertura As TipoAperturaSerramento, classePermeabilitaAllAria As ClassePermeabilitaAllAria, numGuarnizioni As Integer, valoreIGU As Decimal, valoreIGU_Ctr As Decimal, area As Decimal) As AbbattimentoAcusticoResult
        '        5.2 Dati di input

        'L’operatore indica le caratteristiche del serramento e lo schema procedurale assegna il valore di FC al serramento, nel modo seguente:
        '* per finestre fisse e finestre a battente si può scegliere tra FC2 e FC3 a seconda della classe permeabilità all’aria (in accordo con norma UNI EN 12207), attenendosi allo schema di cui all’Allegato A.
        '* per finestre scorrevoli la tipologia di serramento è FC2.
        '* Il valore di G è indicato dalla ditta in base alle garanzie ed ai test. In alternativa segue la tabella di corrispondenza riportata nell’Allegato B.

        Dim tipoSer As TipoSerramento

        ' A sliding window is FC2 whatever its permeability class. A value matching neither
        ' opening type leaves tipoSer at its default, FC2.
        If tipoApertura = TipoAperturaSerramento.FinestraScorrevole Then
            tipoSer = TipoSerramento.FC2
        ElseIf tipoApertura = TipoAperturaSerramento.FinestraFissa_o_Battente Then
            Select Case classePermeabilitaAllAria
                Case ClassePermeabilitaAllAria.Classe2
                    tipoSer = TipoSerramento.FC2
                Case ClassePermeabilitaAllAria.Classe3_o_Superiore
                    tipoSer = TipoSerramento.FC3
            End Select
        End If

        Dim rw As Integer = CInt(GetValore(TipoDato.RW, tipoSer, valoreIGU, numGuarnizioni))
        ' The RWCTR lookup minus rw becomes Ctr. Example: FC3, one gasket, valoreIGU 31 gives Rw
        ' 34; valoreIGU_Ctr 27 gives 29, so Ctr starts at -5.
        Dim rw_ctr As Integer = CInt(GetValore(TipoDato.RWCTR, tipoSer, valoreIGU_Ctr, numGuarnizioni)) - rw

        ' C starts at -1, and only the area correction changes it.
        Dim C As Integer = -1

        ' Zero or negative area skips the correction. Continuing the example, area 3.0 gives -1,
        ' so C becomes -2 and Ctr becomes -6.
        If area > 0 Then
            Dim corr As Integer = CInt(GetCorrettivo(area))
            C += corr
            rw_ctr += corr
        End If

        Return New AbbattimentoAcusticoResult With {.Rw = rw, .C = C, .Ctr = rw_ctr}
    End Function

    ''' <summary>
    ''' Rounds the requested glazing value up to a table row, then checks that row's gasket
    ''' requirement.
    ''' </summary>
    Private Shared Function GetValore(tipoDatoRichiesto As TipoDato, tipoSer As TipoSerramento, valoreIGU As Decimal, numGuarnizioni As Integer) As Decimal
        Dim dt As DataTable = GetTabella(tipoDatoRichiesto, tipoSer)

        Dim lista As New List(Of DataRow)
        For Each row As DataRow In dt.Rows
            lista.Add(row)
        Next

        ' Picks the first row whose nominal IGU is at least the requested value; 31 picks the 32
        ' row.
        Dim i As Integer = lista.FindIndex(Function(x) valoreIGU <= Decimal.Parse(x("IGUNominale").ToString))
        ' A value above every nominal IGU uses the last, highest row.
        If i < 0 Then i = lista.Count - 1
        ' If the chosen row's gasket count is met, its value is returned. Otherwise the search
        ' falls back to the last row whose count is met, which is the highest such row because
        ' counts never decrease down the tables. Example, RW FC3 at 37 with one gasket: the 38 row
        ' needs 2, so the 34 row's 35 is returned.
        If i >= 0 Then
            'row selezionata valoreIGU <= selected row IGUNominale

            'prova a cercare il numero di guarnizioni
            If numGuarnizioni >= Decimal.Parse(lista(i)("NumGuarnizioni").ToString) Then
                Return CDec(lista(i)("Valore"))
            Else
                'NON ha trovato numGuarnizioni
                Dim j As Integer = lista.FindLastIndex(Function(x) numGuarnizioni >= Decimal.Parse(x("NumGuarnizioni").ToString))
                If j >= 0 Then
                    Return CDec(lista(j)("Valore"))
                Else
                    ' Reached when numGuarnizioni is below every row's requirement, such as zero,
                    ' since every row needs at least one gasket.
                    Throw New ArgumentOutOfRangeException("numGuarnizioni")
                End If
            End If
        End If

        'usa valore di IGUNominale e guarnizioni + elevati
        Return CDec(lista.Last()("Valore"))

    End Function

#Region "Utils"

    'Vedere 5.3.1 in documento NORMATIVASA

    Shared Function GetStringaRwCCtr(Rw As Integer, C As Integer, Ctr As Integer)
        ' Produces Rw followed by C and Ctr in parentheses, e.g. "34 (-2; -6)".
        Return String.Format("{0} ({1}; {2})", Rw, C, Ctr)
    End Function

    ''' <summary>
    ''' Each boundary value belongs to the lower band: 2.7 gives 0, 3.6 gives -1, 4.6 gives -2, and
    ''' anything above 4.6 gives -3. The return type is Object, so callers convert with CInt.
    ''' </summary>
    Shared Function GetCorrettivo(area As Decimal)

        Select Case True
            Case CBool(area <= 2.7)
                Return 0

            Case CBool(2.7 < area AndAlso area <= 3.6)
                Return -1

            Case CBool(3.6 < area AndAlso area <= 4.6)
                Return -2

            Case CBool(4.6 < area)
                Return -3

            Case Else
                Return 0
        End Select

    End Function

#End Region

    ''' <summary>
    ''' Holds the three integers set by the public GetValore; Rw_C_Ctr joins them into one string.
    ''' </summary>
    Class AbbattimentoAcusticoResult
        Public Rw As Integer
        Public C As Integer
        Public Ctr As Integer
        Public ReadOnly Property Rw_C_Ctr As String
            Get
                Return CStr(GetStringaRwCCtr(Rw, C, Ctr))
            End Get
        End Property
    End Class

End Class
