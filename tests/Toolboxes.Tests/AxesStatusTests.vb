Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Server.Devices.Interface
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

<Collection("host")>
Public Class PH10Tests
    ' A datum error from the head's status callback, which brings no angles, leaves the desired
    ' position at the step of the last actual angles.
    <Fact>
    Public Sub DatumErrorKeepsTheDesiredPositionAtTheActualAngles()
        Dim ph10 = HostFixture.Running(Of Vallerix.Cmm.Support.ToolBox.PH10.PH10)()
        HostFixture.Call_(ph10, "PH10Callback_RefreshStatus", PH_ERROR.NO_ERROR, "52.5", "15.0")
        HostFixture.Call_(ph10, "PH10Callback_Status", CMM_ALIGN_STATUS.ALIGNED, PH_ERROR.DATUM_ERROR)
        Assert.Equal("Reset", HostFixture.Find(Of Button)(ph10, "bMove").Text)
        Assert.Equal({"52.5", "15.0"}, {HostFixture.Find(Of Control)(ph10, "tDesiredPositionA").Text, HostFixture.Find(Of Control)(ph10, "tDesiredPositionB").Text})
        HostFixture.Call_(ph10, "PH10Callback_RefreshStatus", PH_ERROR.NO_ERROR, "0.0", "0.0")
    End Sub
End Class
