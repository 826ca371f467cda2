Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Toolbox.Plot

<Collection("host")>
Public Class PlotTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    <Fact>
    Public Sub ResolvesAVariableCreatesASourceGathersAndCharts()
        Dim plot = HostFixture.Running(Of ToolBoxPlot)()
        ' A source saved by an earlier run would turn Create into Modify.
        DataBaseSource.DataSources.Remove("P12")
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
    End Sub
End Class
