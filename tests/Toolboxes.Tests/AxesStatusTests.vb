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
        ' Ending the host's CMM server session closes the link; the session starts again once the
        ' link is open, as at the host's start (the link's open handlers wait for the session's poll).
        Vallerix.Cmm.Support.Services.ServiceUI.CmcServer.i_EndSession()
        Try
            Assert.ThrowsAny(Of System.Exception)(AddressOf axes.Service_OnDispatchThread)
            Assert.ThrowsAny(Of System.Exception)(AddressOf axes.Service_OnDispatchThread)
        Finally
            device.Open()
            Vallerix.Cmm.Support.Services.ServiceUI.CmcServer.i_StartSession()
        End Try
    End Sub
End Class
