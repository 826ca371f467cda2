Imports System.Drawing
Imports Vallerix.BrileLin.Driver

Public Class GatherTests

    <Fact>
    Public Sub GatheredItemFeedsFftSource()
        Dim s = DataItemSet.Create("fftset", PlotTypes.FIXED_TIME)
        Dim pos As DataGatheringItem = s.Add("pos", New MemoryPmacAddress("P100"), 0, 1, "mm", "ms", 0, True, False, Color.Red)
        Dim fft As DataMathItem = s.Add("fft", DataMathOperations.FFT, "pos", 0, 0, 1, "mm", "Hz", 1, True, False, Color.Blue)
        Assert.Same(s, DataItemSet.DataItemSets("fftset"))
        ' 64 samples 1 ms apart, 8 periods: 125 Hz.
        For i = 0 To 63
            pos.AddDoubleValue(Math.Sin(2 * Math.PI * 8 * i / 64), i, "run", -1)
        Next
        Assert.True(fft.Calculate("run"))
        Dim spec = fft("run")
        Assert.Equal(33, spec.Count)
        Dim peak = spec.OrderByDescending(Function(p) p.Y).First()
        Assert.Equal(125.0, peak.X, 3)
    End Sub

End Class
