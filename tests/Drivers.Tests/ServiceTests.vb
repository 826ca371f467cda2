Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services

Public Class ServiceTests

    <Fact>
    Public Sub CreateServicesLoadsDriverServices()
        Dim configs As New Dictionary(Of String, String)
        Service.CreateServices(401, configs)
        Dim running = Service.RunningServices(401)
        IO.File.WriteAllText("/tmp/drv/svc.txt", String.Join(",", running.Keys.Select(Function(t) t.FullName)) & " " & My.Application.Info.DirectoryPath)
        Dim c = CType(running(GetType(Controller)), Controller)
        Assert.True(c.Service_Loaded)
        Assert.True(running.ContainsKey(GetType(DataGathering)))
        Assert.True(running.ContainsKey(GetType(ProbeHead)))
        Assert.True(running.ContainsKey(GetType(HandTerminal)))
    End Sub

End Class
