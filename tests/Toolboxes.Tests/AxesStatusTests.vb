Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Toolbox.AxesStatus

<Collection("host")>
Public Class AxesStatusTests
    ' The driver's error ("Connection is closed") reaches the caller of every refresh: one error
    ' does not leave the refresh marked as running.
    <Fact>
    Public Sub RefreshesAgainAfterADriverError()
        Dim axes = HostFixture.Running(Of ToolBoxAxesStatus)()
        Dim device = HostFixture.Running(Of Controller)().Communication.Device
        device.Close()
        Try
            Assert.ThrowsAny(Of System.Exception)(AddressOf axes.Service_OnDispatchThread)
            Assert.ThrowsAny(Of System.Exception)(AddressOf axes.Service_OnDispatchThread)
        Finally
            device.Open()
        End Try
    End Sub
End Class
