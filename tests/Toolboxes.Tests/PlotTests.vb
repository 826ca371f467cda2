Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Toolbox.Plot
Imports Vallerix.Cmm.Support.Toolbox.Chart

<Collection("host")>
Public Class PlotTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    <Fact>
    Public Sub ResolvesAVariableCreatesASourceGathersAndCharts()
        Dim plot = HostFixture.Running(Of ToolBoxPlot)()
        plot.MdiParent = host.Form
        plot.Show()
        ' The controller resolves P12 to its address; the fields take it over.
        HostFixture.Find(Of TextBox)(plot, "tbOnlineDef").Text = "P12"
        HostFixture.Click(plot, "bReadDef")
        Assert.Equal("P12", HostFixture.Find(Of TextBox)(plot, "tbName").Text)
        Assert.NotEqual(0D, HostFixture.Find(Of NumericUpDown)(plot, "nudAddress").Value)
        ' An unknown name is reported.
        HostFixture.Find(Of TextBox)(plot, "tbOnlineDef").Text = "X1"
        Assert.Equal(1, HostFixture.ClosingMessageBoxes(Sub() HostFixture.Click(plot, "bReadDef")))
        HostFixture.Find(Of TextBox)(plot, "tbName").Text = "P12"
        HostFixture.Click(plot, "bCreate")
        Assert.True(DataBaseSource.DataSources.ContainsKey("P12"))
        ' A set with the source, started from the status panel, is gathered on the controller
        ' and charted in a window named after the set.
        Dim dis = Vallerix.BrileLin.Driver.DataItemSet.Create("PlotTest", PlotTypes.FIXED_TIME)
        dis.Samples = 50
        Vallerix.BrileLin.Driver.DataItemSet.AddItem("PlotTest", "P12", 1, True, False, Drawing.Color.Red)
        HostFixture.Running(Of DataGathering)().DataItemSetSelectedName = "PlotTest"
        HostFixture.Click(HostFixture.Find(Of ToolBoxPlotStatus)(plot, "tps"), "bStart")
        Assert.True(HostFixture.WaitFor(Function() Application.OpenForms.OfType(Of ToolBoxChart).Any(Function(c) c.Text = "PlotTest"), 30))
    End Sub
End Class
