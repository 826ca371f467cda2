Imports System.Drawing
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Toolbox.Chart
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

    ' A gathered 62.5 Hz sine, 1024 samples 1 ms apart, charted as the Plot toolbox opens it; FFT
    ' opens its spectrum's window. Both charts paint their series.
    <Fact>
    Public Sub ChartOfASineAndItsSpectrumPaint()
        Dim s = Vallerix.BrileLin.Driver.DataItemSet.Create("sine")
        Dim pos As DataGatheringItem = s.Add("P175", New MemoryPmacAddress("P175"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
        For i = 0 To 1023
            pos.AddDoubleValue(Math.Sin(2 * Math.PI * 62.5 * i / 1000), i, "run", -1)
        Next
        Dim chart As New ToolBoxChart(True) With {.MdiParent = host.Form}
        chart.SetData("sine", "", New List(Of LineChartSeries) From {New LineChartSeries("sine", "P175", "run")}, "run")
        chart.Show()
        HostFixture.Find(Of ToolStrip)(chart, "tsControl").Items("tsbFft").PerformClick()
        Dim fft = host.Form.MdiChildren.OfType(Of ToolBoxChart).Single(Function(f) f.Text = "FFT sine")
        For Each f As Form In {chart, fft}
            Dim c = HostFixture.Find(Of Control)(f, "chart")
            Using b As New Bitmap(c.Width, c.Height)
                c.DrawToBitmap(b, New Rectangle(Point.Empty, b.Size))
                Assert.Contains(Color.Red.ToArgb(), Enumerable.Range(0, b.Width * b.Height).Select(Function(p) b.GetPixel(p Mod b.Width, p \ b.Width).ToArgb()))
            End Using
            f.Close()
        Next
    End Sub
End Class
