Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services

Public Class ServiceTests

    <Fact>
    Public Sub CreateServicesLoadsDriverServices()
        Dim configs As New Dictionary(Of String, String)
        Service.CreateServices(401, configs)
        Dim running = Service.RunningServices(401)
        Assert.True(running.ContainsKey(GetType(Controller)))
        Assert.True(running.ContainsKey(GetType(DataGathering)))
        Assert.True(running.ContainsKey(GetType(ProbeHead)))
        Assert.True(running.ContainsKey(GetType(HandTerminal)))
        Assert.True(running.Values.All(Function(s) s.Service_Loaded))
        ' The machine driver was handed the controller service.
        Dim cmc = CType(running(GetType(Vallerix.Cmm.Driver.Devices.Cmc)), Vallerix.Cmm.Driver.Devices.Cmc)
        Assert.Same(running(GetType(Controller)), cmc.Controller)
    End Sub

End Class
