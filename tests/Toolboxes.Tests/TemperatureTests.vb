Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.ToolBox.TemperatureSensors

<Collection("host")>
Public Class TemperatureTests
    Public Sub New(ByVal host As HostFixture)
    End Sub

    ''' <summary>
    ''' Invokes the toolbox's handler by its name, tps_StateChanging, with the toolbox as sender and
    ''' the DEFINITION state.
    ''' </summary>
    Private Shared Sub StartGather(ByVal toolbox As Object)
        HostFixture.Call_(toolbox, "tps_StateChanging", toolbox, New StateEventArgs(DataGatheringStates.DEFINITION))
    End Sub

    <Fact>
    Public Sub TemperatureLogPlotsEverySensorContinuously()
        Dim temp = HostFixture.Running(Of TemperatureSensors)()
        StartGather(temp)
        ' Looks up the data item set that the handler defined, by its key in the shared
        ' DataItemSets table.
        Dim dis = Vallerix.BrileLin.Driver.DataItemSet.DataItemSets("Temperature.Sensors")
        Assert.Equal(PlotTypes.CONTINUOUS_MODE, dis.PlotType)
        Assert.True(dis.SampleRate > 0)
    End Sub
End Class
