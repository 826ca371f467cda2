Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Services

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The support application as its start joins it: the host window with the driver services on the
''' OffLine controller and the plug-ins found beside it.
''' </summary>
Public Class HostFixture
    Implements IDisposable
    Public ReadOnly Form As New Vallerix.Cmm.Support.MainForm

    ''' <summary>The CNC move table that the move table loads when it is first shown.</summary>
    Public Shared ReadOnly MovesCsv As String = Application.UserAppDataPath & "\" & "CncMoveTable.csv"

    ''' <summary>The probe head stand-in that the host's device configuration names.</summary>
    Public ReadOnly Head As New PH10Device.PH10Device(0)

    Public Sub New()
        ' Two semicolon-separated lines that the move table test reads back: the second line holds
        ' the non-numeric fields x and abc, and the last field of the first line, 0.5, is the one
        ' read as Par1.
        IO.File.WriteAllText(MovesCsv, "1;7;10;20;30;;;;;;;;;0.5" & vbCrLf & "x;2;abc;4" & vbCrLf)
        Dim configs = <configs><config name="Vallerix.BrileLin.Driver.ProbeHead"><ProbeHead><ProbeHead>
                          <Connection><Type><int>1</int></Type><Ethernet><IP><string>127.0.0.1</string></IP><Port><int><%= Head.Port %></int></Port></Ethernet></Connection>
                          <IsConfigured><boolean>true</boolean></IsConfigured></ProbeHead></ProbeHead></config></configs>
        configs.Save(Vallerix.Cmm.Support.MainForm.ConfigsFile)
        ' Both files are written before the form is shown, so whatever the form and its services
        ' read as they start finds them in place.
        Form.Show()
        ' Processes the messages queued by showing the form before any test touches it.
        Application.DoEvents()
    End Sub

    Public Function Running(Of T)() As T
        ' Looks the service up by T's type in the running-service registry; the cast fails if the
        ' registered object is not a T.
        Return CType(Service.Service_GetRunningService(GetType(T)), T)
    End Function

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        ' Searches all nested controls; indexing the first match throws when no control has that
        ' name, and the cast throws when it has another type.
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Clicks a button whatever its form's focus state.</summary>
    Public Shared Sub Click(ByVal b As Button)
        ' Calls the protected OnClick through reflection, which raises Click directly;
        ' PerformClick does nothing when the button cannot be selected.
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, New Object() {EventArgs.Empty})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Head.Dispose()
    End Sub
End Class

''' <summary>
''' Every class marked Collection("host") gets this single HostFixture; with parallelization off,
''' the tests run one at a time against the same form and services, so state left by one test
''' carries into the next.
''' </summary>
<CollectionDefinition("host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class

<Collection("host")>
Public Class HostTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    <Fact>
    Public Sub StartFindsPluginsShowsTheirItemsAndRunsThem()
        Dim moves = host.Running(Of Vallerix.Cmm.Support.CNCBuffer.CncMoveTable)()
        Dim calibration = host.Running(Of Vallerix.Cmm.Support.Calibration.Calibration)()
        Dim cmc = host.Running(Of Vallerix.Cmm.Driver.Devices.Cmc)()
        Assert.NotNull(moves)
        Assert.True(Service.RunningServices(Service.DefaultParentID).Values.All(Function(s) s.Service_Loaded))
        Assert.Same(host.Form, moves.Service_MdiParent)
        Assert.Contains(moves.Service_Tsmi, host.Form.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).First().DropDownItems.OfType(Of ToolStripItem))
        Assert.Equal(Keys.F8, moves.Service_Tsmi.ShortcutKeys)
        ' The controller is the OffLine emulator; opening it showed the calibration (Turbo CPU).
        Assert.True(cmc.IsConnected)
        Assert.True(calibration.Service_Tsb.Available)
        ' The running WPCServer service must be the same object that ServiceUI exposes to plug-ins
        ' as its shared server.
        Assert.Same(host.Running(Of Vallerix.Cmm.Server.Devices.WPCServer)(), ServiceUITestAccess.Server)
        ' The CNC move table is for advanced users only: the controller's flag shows it.
        Assert.False(moves.Service_Tsmi.Available)
        ' This flag stays set for the later tests that share the fixture.
        cmc.AdvancedUser = True
        Assert.True(moves.Service_Tsmi.Available)
        moves.Service_Tsmi.PerformClick()
        Assert.True(moves.Visible)
        Assert.True(moves.IsMdiChild)
    End Sub

    <Fact>
    Public Sub DeviceConfigurationShowsTheProbeHeadAndTheSessionConnectsIt()
        Dim head = host.Running(Of Vallerix.BrileLin.Driver.ProbeHead)()
        Assert.True(head.IsConfigured)
        Assert.True(head.Communication.Device.IsOpen)
        Assert.True(host.Running(Of Vallerix.Cmm.Support.ToolBox.PH10.PH10)().Service_Tsmi.Available)
        Assert.False(host.Running(Of Vallerix.Cmm.Support.Toolbox.HT400.ToolBoxHT400)().Service_Tsmi.Available)
    End Sub

    <Fact>
    Public Sub UnloadLeavesTheRunningServicesAndTellsTheOthers()
        Dim reg = host.Running(Of Vallerix.Cmm.Support.Registration.Data)()
        ' Unloading removes the service from the registry for the rest of the run; the licence
        ' test copes with that by making its own instance when none is running.
        reg.Service_Unload()
        Assert.True(reg.Service_UnLoaded)
        Assert.False(Service.RunningServices(Service.DefaultParentID).ContainsKey(reg.GetType))
    End Sub

    <Fact>
    Public Sub ExclusiveBlockDisablesTheOthersUntilItsOwnerEndsIt()
        Dim moves = host.Running(Of Vallerix.Cmm.Support.CNCBuffer.CncMoveTable)()
        Dim calibration = host.Running(Of Vallerix.Cmm.Support.Calibration.Calibration)()
        ' Starting an exclusive block from the move table disables the other service and stops its
        ' timer.
        ServiceUITestAccess.Begin(moves)
        Assert.False(calibration.Service_Enabled)
        Assert.False(calibration.Service_TimerEnabled)
        ' End rethrows the inner exception, so this sees the error raised when a service that does
        ' not own the block tries to end it.
        Assert.ThrowsAny(Of System.Exception)(Sub() ServiceUITestAccess.End(calibration))
        ServiceUITestAccess.End(moves)
        Assert.True(calibration.Service_Enabled)
    End Sub

End Class

''' <summary>
''' Reaches ServiceUI's protected members as a plug-in does.
''' </summary>
Friend Class ServiceUITestAccess
    Inherits ServiceUI

    ''' <summary>
    ''' The class is never instantiated; inheriting only lets its shared members reach ServiceUI's
    ''' protected ones.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Server() As Vallerix.Cmm.Server.Devices.WPCServer
        Get
            Return CmcServer
        End Get
    End Property

    Public Shared Sub Begin(ByVal s As ServiceUI)
        ' The handler is looked up on the service's runtime type and gets the service itself as
        ' sender.
        s.GetType.GetMethod("Dispatch_ExclusiveBlockBegin", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, New Object() {s, EventArgs.Empty})
    End Sub

    Public Shared Sub [End](ByVal s As ServiceUI)
        Try
            s.GetType.GetMethod("Dispatch_ExclusiveBlockEnd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, New Object() {s, EventArgs.Empty})
        Catch ex As Reflection.TargetInvocationException
            ' Reflection wraps whatever the handler throws in a TargetInvocationException; passing
            ' on the inner one lets callers assert on the handler's own error.
            Throw ex.InnerException
        End Try
    End Sub
End Class
