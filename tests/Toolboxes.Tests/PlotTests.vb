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

    ' A status panel made after the last one was disposed gets a poll thread that keeps running.
    <Fact>
    Public Sub StatusPanelPollsAgainAfterTheLastOneWasDisposed()
        Dim bf = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Dim instances = CType(GetType(ToolBoxPlotStatus).GetField("_instances", bf).GetValue(Nothing), List(Of ToolBoxPlotStatus))
        Dim others = instances.ToArray()
        instances.Clear()
        Dim first As New ToolBoxPlotStatus
        first.Dispose()
        Dim panel As New ToolBoxPlotStatus
        instances.AddRange(others)
        Threading.Thread.Sleep(200)
        Assert.True(CType(GetType(ToolBoxPlotStatus).GetField("_pollthread", bf).GetValue(Nothing), Threading.Thread).IsAlive)
        panel.Dispose()
    End Sub

    ' An axis for an item not yet registered is refused and keeps no key, so the axis can be made
    ' once the item is registered.
    <Fact>
    Public Sub ChartDataAxisCanBeMadeAfterARefusal()
        ' A set saved by an earlier run would register the item.
        Vallerix.BrileLin.Driver.DataItemSet.Create("late").Dispose()
        Assert.Throws(Of System.Exception)(Function() New ChartDataAxis("late", "P177", "run"))
        Dim s = Vallerix.BrileLin.Driver.DataItemSet.Create("late")
        s.Add("P177", New MemoryPmacAddress("P177"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
        Dim axis As New ChartDataAxis("late", "P177", "run")
        Assert.Same(axis, ChartDataAxis.ChartDataAxes(ChartDataAxis.GetKey("P177", "run")))
        axis.Dispose()
        s.Dispose()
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

    ' The triggered plot on the controller stand-in (the host's controller on the Ethernet link for
    ' this test): Start sends PLC 30 with the start condition P175>5 and enables it; a move to X 3
    ' leaves the plot waiting, the move to X 10 starts the gather, and the chart that Stop opens
    ' holds what was recorded from then on: X 10, then 20 after a further move.
    <Fact>
    Public Sub TriggeredPlotStartsWhenAMovePassesTheStartCondition()
        Dim plot = HostFixture.Running(Of ToolBoxPlot)()
        Dim dg = HostFixture.Running(Of DataGathering)()
        Dim cmc = HostFixture.Running(Of Vallerix.Cmm.Driver.Devices.Cmc)()
        Dim settings = cmc.Controller.Communication.CommunicationSetting
        Dim move = Sub(x As Double, id As Integer)
                       Dim q As New Queue(Of Vallerix.Cmm.Driver.Devices.IMovePoint)
                       q.Enqueue(New Vallerix.Cmm.Driver.Devices.MovePoint(x, id, 0, 0, 0, 50, 0, 0, 0, id))
                       Assert.Equal(1, cmc.SendMoves(q))
                       HostFixture.WaitFor(Function() False, 1)
                   End Sub
        Using stand As New PmacController.PmacController(0)
            Try
                ' The host's session ends before the link changes and starts again on the new one.
                Vallerix.Cmm.Support.Services.ServiceUI.CmcServer.i_EndSession()
                cmc.Disconnect()
                settings.Connection.Type = 1
                settings.Connection.Ethernet.IP = "127.0.0.1"
                settings.Connection.Ethernet.Port = stand.Port
                cmc.Controller.Communication.CommunicationSetting = settings
                Assert.True(cmc.Connect())
                Vallerix.Cmm.Support.Services.ServiceUI.CmcServer.i_StartSession()
                cmc.Mode = Vallerix.Cmm.Driver.Devices.CmcModes.Home
                cmc.Mode = Vallerix.Cmm.Driver.Devices.CmcModes.CNC
                plot.MdiParent = host.Form
                plot.Show()
                Dim ds = Vallerix.BrileLin.Driver.DataItemSet.Create("Triggered", PlotTypes.TRIGGERED_MODE)
                ds.Add("P175", cmc.Controller.MemoryMap("P175"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
                ds.Add("P176", cmc.Controller.MemoryMap("P176"), 0, 1, "mm", "ms", 1, True, False, Color.Blue)
                dg.DataItemSetSelected = ds
                Assert.True(HostFixture.WaitFor(Function() HostFixture.Find(Of ComboBox)(plot, "cbPlotType").SelectedIndex = 3, 5))
                HostFixture.Find(Of TextBox)(plot, "tbSampleRate").Text = "10"
                HostFixture.Find(Of TextBox)(plot, "tbStartCondition").Text = "P175>5"
                HostFixture.Click(plot, "bStart")
                Assert.True(HostFixture.WaitFor(Function() dg.State = DataGatheringStates.WAIT, 10))
                move(3, 1)
                Assert.Equal(DataGatheringStates.WAIT, dg.State)
                move(10, 2)
                Assert.True(HostFixture.WaitFor(Function() dg.State = DataGatheringStates.STARTED, 10))
                move(20, 3)
                HostFixture.Click(plot, "bStart")
                Dim chart As ToolBoxChart = Nothing
                Assert.True(HostFixture.WaitFor(Function()
                                                    chart = host.Form.MdiChildren.OfType(Of ToolBoxChart).FirstOrDefault(Function(f) f.Text = "Triggered")
                                                    Return chart IsNot Nothing
                                                End Function, 20))
                Dim plotName = HostFixture.Find(Of TabControl)(chart, "TabControlCharts").SelectedTab.Text
                Dim x = ds.Values.Single(Function(d) d.Name = "P175")(plotName).Select(Function(p) p.Y).ToList()
                Dim y = ds.Values.Single(Function(d) d.Name = "P176")(plotName).Select(Function(p) p.Y).ToList()
                Assert.Equal({10.0F, 2.0F}, {x.First(), y.First()})
                Assert.Equal({20.0F, 3.0F}, {x.Last(), y.Last()})
                Assert.True(x.All(Function(v) v = 10 OrElse v = 20))
                chart.Close()
            Finally
                Vallerix.Cmm.Support.Services.ServiceUI.CmcServer.i_EndSession()
                cmc.Disconnect()
                settings.Connection.Type = 2
                cmc.Controller.Communication.CommunicationSetting = settings
                cmc.Connect()
                Vallerix.Cmm.Support.Services.ServiceUI.CmcServer.i_StartSession()
            End Try
        End Using
    End Sub
End Class
