Imports System.Drawing
Imports System.Threading
Imports Vallerix.BrileLin.Driver

''' <summary>
''' Data item sets are registered by name in DataItemSet.DataItemSets, and each test here creates
''' its own set name: fftset, wordset and eth.
''' </summary>
Public Class GatherTests

    <Fact>
    Public Sub GatheredItemFeedsFftSource()
        Dim s = DataItemSet.Create("fftset", PlotTypes.FIXED_TIME)
        Dim pos As DataGatheringItem = s.Add("pos", New MemoryPmacAddress("P100"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
        ' The math item takes its input by the source item's name, "pos". Calculate for a run
        ' works on that run's samples.
        Dim fft As DataMathItem = s.Add("fft", DataMathOperations.FFT, "pos", 0, 0, 1, "mm", "Hz", 1, True, False, Color.Blue)
        Assert.Same(s, DataItemSet.DataItemSets("fftset"))
        ' 64 samples 1 ms apart, 8 periods: 125 Hz.
        For i = 0 To 63
            ' Sample i is given time i in ms: 8 full periods over 64 ms give 8 × 1000 / 64 = 125
            ' Hz.
            pos.AddDoubleValue(Math.Sin(2 * Math.PI * 8 * i / 64), i, "run", -1)
        Next
        Assert.True(fft.Calculate("run"))
        Dim spec = fft("run")
        ' 33 points is 64 / 2 + 1, the one-sided spectrum from 0 to 500 Hz in steps of 1000 / 64 =
        ' 15.625 Hz, so the highest point is bin 8, at 125 Hz.
        Assert.Equal(33, spec.Count)
        Dim peak = spec.OrderByDescending(Function(p) p.Y).First()
        Assert.Equal(125.0, peak.X, 3)
    End Sub

    ' An X or Y address without a bit field is read as its whole 24-bit word.
    <Fact>
    Public Sub WholeWordAddressKeepsTheGatheredWord()
        Dim s = DataItemSet.Create("wordset", PlotTypes.FIXED_TIME)
        Dim m As DataGatheringItem = s.Add("M5", MemoryPmacAddress.FromString("Y:$4005"), 0, 1, "", "ms", 0, True, False, Color.Red)
        ' The raw value is a hex word: 00002A is 42, and it is kept whole because Y:$4005 names no
        ' bit field.
        Assert.Equal("", m.AddRawValue("00002A", 0, "run", -1))
        Assert.Equal(42.0F, m("run")(0).Y)
    End Sub

    ' The Plot toolbox's gather (TalkDG.Gather) of P175, the X position, on the controller
    ' stand-in through the Ethernet link on 127.0.0.1: a move sent while it gathers shows.
    <Fact>
    Public Sub GathersThePositionAlongAMoveOnTheControllerStandIn()
        Using stand As New PmacController.PmacController(0)
            Dim c As New Controller(601)
            Dim m As New Vallerix.Cmm.Driver.Devices.Cmc(601)
            Dim dg As New DataGathering(601)
            m.Service_ServiceLoaded(c)
            c.Service_ServiceLoaded(m)
            dg.Service_ServiceLoaded(c)
            Dim s = c.Communication.CommunicationSetting
            s.Connection.Type = 1
            s.Connection.Ethernet.IP = "127.0.0.1"
            s.Connection.Ethernet.Port = stand.Port
            c.Communication.CommunicationSetting = s
            Assert.True(c.Communication.Device.Open())
            m.Mode = Vallerix.Cmm.Driver.Devices.CmcModes.Home
            Dim homeFlag As Boolean
            Assert.True(SpinWait.SpinUntil(Function()
                                               m.GetStatus(homeFlag:=homeFlag)
                                               Return homeFlag
                                           End Function, 5000))
            m.Mode = Vallerix.Cmm.Driver.Devices.CmcModes.CNC
            Dim ds = DataItemSet.Create("eth", PlotTypes.FIXED_TIME)
            ' 800 samples over 800 ms give about one sample a millisecond, so X values are in ms.
            ds.Samples = 800
            ds.Time = 800
            Dim x As DataGatheringItem = ds.Add("X", c.MemoryMap("P175"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
            dg.DataItemSetSelected = ds
            Dim done As New ManualResetEvent(False)
            Dim plot As String = Nothing
            ' The callback runs when the gather ends and gives the plot name under which the item
            ' stores the gathered points.
            dg.Gather(Sub(sender, e)
                          plot = e.Plot_Name
                          done.Set()
                      End Sub)
            ' The move goes out only after the gather reports STARTED and 200 ms more. The first
            ' samples therefore read 0, and the step lands at 150 ms or later.
            Assert.True(SpinWait.SpinUntil(Function() dg.State = DataGatheringStates.STARTED, 5000))
            Thread.Sleep(200)
            Dim moves As New Queue(Of Vallerix.Cmm.Driver.Devices.IMovePoint)
            moves.Enqueue(New Vallerix.Cmm.Driver.Devices.MovePoint(25.5, 0, 0, 0, 0, 50, 0, 0, 0, 1))
            Assert.Equal(1, m.SendMoves(moves))
            Assert.True(done.WaitOne(10000))
            ' 800 ms or a little more, about 1 ms apart: at 0 before the move, at 25.5 after it
            Dim pts = x(plot).ToList()
            Assert.InRange(pts.Count, 700, 2000)
            Assert.Equal(0.0F, pts(0).Y)
            Dim jump = pts.FindIndex(Function(p) p.Y <> 0)
            ' The first non-zero sample must already be 25.5 and all later ones the same, so the
            ' position shows as a single step in the gathered data.
            Assert.True(pts.Skip(jump).All(Function(p) p.Y = 25.5F))
            Assert.InRange(pts(jump).X, 150.0F, 800.0F)
            c.Communication.Device.Close()
        End Using
    End Sub

End Class
