Imports System.Drawing
Imports System.Threading
Imports Vallerix.BrileLin.Driver

Public Class GatherTests

    <Fact>
    Public Sub GatherFixedTime()
        Dim c = ControllerTests.OpenOffLine(201)
        Dim g As New DataGathering(201)
        g.Service_ServiceLoaded(c)
        Dim s = DataItemSet.Create("gt", PlotTypes.FIXED_TIME)
        s.Add("pos", New MemoryPmacAddress("P100"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
        s.Add("fft", DataMathOperations.FFT, "pos", 0, 0, 1, "mm", "Hz", 1, True, False, Color.Blue)
        g.DataItemSetSelected = s
        AddHandler g.StateChanged, Sub(o, e) IO.File.AppendAllText("/tmp/drv/log.txt", e.State.ToString() & vbLf)
        Dim done As New ManualResetEvent(False)
        Dim err As System.Exception = Nothing
        Dim args As GatheredDataEventArgs = Nothing
        g.GatherExceptionDelegate = Sub(sender, ex)
                                        err = ex : done.Set()
                                    End Sub
        g.Gather(Sub(sender, e)
                     args = e : done.Set()
                 End Sub)
        Assert.True(done.WaitOne(20000))
        Assert.Null(err)
        Console.WriteLine(args.Plot_Name)
    End Sub

End Class
