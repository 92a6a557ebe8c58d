''' <summary>
''' Builds the one-sash window script through the shared GestorePWApp façade and checks its drawing.
''' The four frame members must span exactly 0 to 1000 across and 0 to 1400 up, and every glass
''' point must lie more than 70 inside each edge.
''' </summary>
<Collection("GestorePWApp")>
Public Class BuildTests

    <Fact>
    Public Sub OneSashWindowIsDrawnWithTheGlassInsideTheFrame()
        GestorePWApp.IstanziaProdottoDaMC(Pim.OneSashWindow)
        Dim pimJson = GestorePWApp.GetPIMSerialized()

        ' The frame outline is the union of the points of its four members: both posts and both
        ' rails.
        Dim frame = {"TELAIO1__MNT_SX", "TELAIO1__TRAV_SUP", "TELAIO1__MNT_DX", "TELAIO1__TRAV_INF"}.
            SelectMany(Function(id) Pim.Points(pimJson, id)).ToList()
        Assert.Equal(0.0F, frame.Min(Function(p) p.X))
        Assert.Equal(1000.0F, frame.Max(Function(p) p.X))
        Assert.Equal(0.0F, frame.Min(Function(p) p.Y))
        Assert.Equal(1400.0F, frame.Max(Function(p) p.Y))

        Dim glass = Pim.Points(pimJson, "VET1")
        Assert.NotEmpty(glass)
        Assert.All(glass, Sub(p) Assert.True(p.X > 70 AndAlso p.X < 930 AndAlso p.Y > 70 AndAlso p.Y < 1330))
    End Sub

End Class
