''' <summary>Reads the points of a PIM's drawing commands, element by element.</summary>
Public Module Pim

    ''' <summary>
    ''' Flattens the points of every draw command of each element whose ObjID equals objID into one
    ''' list, in document order, so several matching elements concatenate and no match gives an
    ''' empty list.
    ''' </summary>
    Public Function Points(pimJson As String, objID As String) As List(Of PointF)
        Dim list As New List(Of PointF)
        For Each el In JObject.Parse(pimJson)("PIMElements")
            If el.Value(Of String)("ObjID") <> objID Then Continue For
            For Each dc In el("DrawCmds")
                ' A command whose Points is JSON null adds nothing, while the other commands of
                ' the element are still read.
                If dc("Points").Type = JTokenType.Null Then Continue For
                For Each p In dc("Points")
                    list.Add(New PointF(p.Value(Of Single)("X"), p.Value(Of Single)("Y")))
                Next
            Next
        Next
        Return list
    End Function

    Public Function Script(ParamArray lines As String()) As String
        ' Lines are joined with CR LF and no trailing break, so zero lines give an empty string.
        Return String.Join(vbCrLf, lines)
    End Function

    ''' <summary>
    ''' Built once when the module initializes, this gives a script of eleven lines.
    ''' </summary>
    Public ReadOnly OneSashWindow As String = Script(
        "SER.TIPO=F", "SER.TIPO_MISURA=ET", "SER.L=1000", "SER.H_SX=1400", "SER.H_DX=1400",
        "SER.addTelaio(TELAIO1)", "TELAIO1.SEZIONE=70", "TELAIO1.getLuce1().ID=LUCE1",
        "LUCE1.addGruppoAnte(GA1)", "GA1.getAnta(1).MODO_APERTURA=DX",
        "GA1.getAnta(1).getTelaio().getLuce1().addVetro(VET1)")

End Module
