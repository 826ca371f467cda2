' A hidden base form for plug-in services that have a UI. Each instance registers itself in the
' shared running-service table from its constructor. The shared CreateServices scans the
' application folder, creates every concrete Service or ServiceUI type not yet registered, and
' loads them in passes until no new services appear. Load and unload each run once per instance
' and notify the other running services. Exclusive blocks raised through the instance events are
' resolved by shared handlers that give one service control and disable the rest until that same
' service ends the block.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Diagnostics
Imports Vallerix.Services
Imports System.Windows.Forms
Imports Vallerix.Cmm.Server.Devices

Public Class ServiceUI
    Inherits Form
    Implements IServiceUI

    ''' <summary>
    ''' Creates each concrete Service or ServiceUI subclass found in Vallerix.*.dll and
    ''' Vallerix.*.exe beside the application, then loads them. A file that fails is traced and
    ''' skipped.
    ''' </summary>
    Public Shared Sub CreateServices()
        ' Try to load assembly and dynamically create Service instance
        Dim di As New DirectoryInfo(My.Application.Info.DirectoryPath)
        Dim files As New List(Of FileInfo)
        files.AddRange(di.GetFiles("Vallerix.*.dll"))
        files.AddRange(di.GetFiles("Vallerix.*.exe"))
        For Each f As FileInfo In files
            Try
                ' Any failure to load the file or to list its types is traced under baseId + 2,
                ' and the whole file is skipped.
                Dim asm As Assembly = Assembly.LoadFrom(f.FullName)
                Dim types() As Type = asm.GetTypes()
                For i As Integer = 0 To types.Length - 1
                    Dim t As Type = types(i)
                    ' Abstract types cannot be instantiated, and types already in RunningServices
                    ' are not created again. The new instance is not kept here, because a
                    ' ServiceUI subclass adds itself to RunningServices in its constructor.
                    If (t.IsSubclassOf(GetType(Service)) Or t.IsSubclassOf(GetType(ServiceUI))) AndAlso Not t.IsAbstract AndAlso Not RunningServices.ContainsKey(t) Then
                        Try
                            ' A constructor exception is traced under baseId + 7 and only that
                            ' type is skipped. The trace line also reads Service_Name, whose base
                            ' getter throws, and that exception lands in the same catch after the
                            ' instance has registered.
                            Dim s As IService = CType(Activator.CreateInstance(t), IService)
                            Trace.TraceData(GetType(Service).FullName, version, TraceEventType.Information, baseId + 1, s.Service_Name & " (" & t.Assembly.FullName & ") service created")
                        Catch ex As System.Exception
                            Trace.TraceData(GetType(Service).FullName, version, TraceEventType.Warning, baseId + 7, ex)
                        End Try
                    End If
                Next
            Catch ex As System.Exception
                Trace.TraceData(GetType(Service).FullName, version, TraceEventType.Warning, baseId + 2, ex)
            End Try
        Next
        ' ServiceUI.CompareTo compares Service_Priority values, and the base getter for
        ' Service_Priority throws.
        RunningServices.Sort()

        Dim list As New List(Of IService)
        ' Loading a service may register more services, so each pass works on a snapshot, because
        ' changing the dictionary while enumerating Values would throw. The loop repeats until a
        ' pass ends with the count it started with. Example: with 3 services, loading one
        ' registers a fourth; 4 ≠ 3, so a second pass loads the newcomer.
        Do
            list.Clear()
            For Each svc As IService In RunningServices.Values
                list.Add(svc)
            Next
            For Each svc As IService In list
                If Not svc.Service_Loaded Then
                    ' Service_Loaded keeps a service from loading twice across passes. configs is
                    ' passed as Nothing, which ServiceUI ignores.
                    svc.Service_Load(Nothing)

                    ' The newly loaded service is told about every service in the snapshot, itself
                    ' included. ServiceUI.Service_ServiceLoaded drops the call about itself.
                    For Each s As IService In list
                        svc.Service_ServiceLoaded(s)
                    Next
                End If
            Next

        Loop While RunningServices.Count <> list.Count

    End Sub
    Private Shared source As String = Assembly.GetExecutingAssembly().GetName().Name
    ''' <summary>
    ''' version and baseId feed the TraceData calls. The event ids are baseId + 1 for created, + 2
    ''' for a failed file and + 7 for a failed instantiation.
    ''' </summary>
    Private Shared version As String = Assembly.GetExecutingAssembly().GetName().Version.ToString()
    Private Shared baseId As Integer = 20000

    Public Sub New()
        MyBase.New()
        ' The form starts hidden, so Service_DispatchThread stays idle until it is shown or
        ' Service_Visible returns True.
        Visible = False
        Service.Service_AddRunningService(Me)
        tsb = New ToolStripButton
        tsmi = New ToolStripMenuItem
        tsmiSettings = New ToolStripMenuItem
        tsb.DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler tsb.Click, AddressOf tsb_Click
        AddHandler tsmi.Click, AddressOf tsmi_Click
        AddHandler tsmiSettings.Click, AddressOf tsmiSettings_Click
        ' Each instance hooks its own exclusive-block events to the shared handlers, so a block
        ' begun by any ServiceUI is checked against one shared owner in exService.
        AddHandler Service_ExclusiveBlockBegin, AddressOf ServicesExclusiveBlockBegin
        AddHandler Service_ExclusiveBlockEnd, AddressOf ServicesExclusiveBlockEnd
    End Sub

    ''Check EXCLUSIVE to avoid multiple exlusive mode by differenbt services!
    Private Shared exService As IService
    ''' <summary>
    ''' Holds the last timer choice. Service_TimerEnabled reports it only while _timerDisabledForced
    ''' is False, so ending an exclusive block restores it.
    ''' </summary>
    Private _timerEnabled As Boolean
    Private _timerDisabledForced As Boolean

    ''' <summary>
    ''' These shared caches are filled on first use by CmcServer, TalkCmc and TalkDG, so every
    ''' ServiceUI subclass sees the same instances.
    ''' </summary>
    Private Shared _cmcServer As WPCServer

    ''' <summary>
    ''' The plug-ins' part of Service.RunningServices: the services under Service.DefaultParentID,
    ''' where the one-argument Service_AddRunningService and Service_GetRunningService work.
    ''' </summary>
    Private Shared ReadOnly Property RunningServices() As SortedDictionaryByValue(Of Type, IService)
        Get
            ' Creates the inner table on first access, so a lookup here never hits a missing key,
            ' even before any service has registered.
            If Not Service.RunningServices.ContainsKey(Service.DefaultParentID) Then
                Service.RunningServices.Add(Service.DefaultParentID, New SortedDictionaryByValue(Of Type, IService))
            End If
            Return Service.RunningServices(Service.DefaultParentID)
        End Get
    End Property
    Private Shared _talkCmc As Driver.Devices.Cmc
    Private Shared _talkDG As Vallerix.BrileLin.Driver.DataGathering

    ''' <summary>
    ''' The first caller becomes the owner, and every other running service is disabled with its
    ''' timer forced off. A second Begin while an owner exists throws and changes nothing, even when
    ''' the caller is the owner itself.
    ''' </summary>
    Private Shared Sub ServicesExclusiveBlockBegin(ByVal sender As IService, ByRef e As EventArgs)
        If exService Is Nothing Then
            exService = sender
            For Each s As IService In RunningServices.Values
                If sender IsNot s Then
                    s.Service_Enabled = False
                    s.Service_TimerDisabledForced = True
                End If
            Next
        Else
            Throw New Exception("ExclusiveBlockBegin: Last operation in ExclusiveBlock did not exit properly or is still running, can not start another ExclusiveBlock" & vbCrLf & _
                    "Exclusive service: " & exService.GetType.Name & vbCrLf & _
                    "Caller service: " & sender.GetType.Name)
        End If
    End Sub

    ''' <summary>
    ''' Only the owner may end the block. Every other running service is then set enabled with its
    ''' forced timer stop lifted, whatever its Enabled state was before. A call from another
    ''' service, or with no block open, throws naming the owner or "(none)".
    ''' </summary>
    Private Shared Sub ServicesExclusiveBlockEnd(ByVal sender As IService, ByRef e As EventArgs)
        If sender Is exService Then

            For Each s As IService In RunningServices.Values
                If sender IsNot s Then
                    s.Service_Enabled = True
                    s.Service_TimerDisabledForced = False
                End If
            Next
            exService = Nothing
        Else
            Throw New Exception("ExclusiveBlockEnd: An operation in ExclusiveBlock is still running and can not be ended by another service" & vbCrLf & _
                    "Exclusive service: " & If(exService Is Nothing, "(none)", exService.GetType.Name) & vbCrLf & _
                    "Caller service: " & sender.GetType.Name)
        End If
    End Sub

    ''' <summary>
    ''' SINGLETON
    ''' </summary>
    Public Shared ReadOnly Property CmcServer() As WPCServer
        Get
            ' First access fetches the registered WPCServer and calls i_Start once; later accesses
            ' return the cached, started instance.
            If _cmcServer Is Nothing Then
                _cmcServer = CType(Service_GetRunningService(GetType(WPCServer)), WPCServer)
                _cmcServer.i_Start()
            End If
            Return _cmcServer
        End Get
    End Property

    Protected Shared ReadOnly Property TalkCmc() As Driver.Devices.Cmc
        Get
            ' Looked up once from the running services and cached. A Nothing result is not cached,
            ' so the lookup repeats on the next access.
            If _talkCmc Is Nothing Then
                _talkCmc = CType(Service_GetRunningService(GetType(Driver.Devices.Cmc)), Driver.Devices.Cmc)
            End If
            Return _talkCmc
        End Get
    End Property

    Protected Shared ReadOnly Property TalkDG() As Vallerix.BrileLin.Driver.DataGathering
        Get
            ' Cached the same way as TalkCmc: a Nothing result leads to another lookup on the next
            ' access.
            If _talkDG Is Nothing Then
                _talkDG = CType(Service_GetRunningService(GetType(BrileLin.Driver.DataGathering)), BrileLin.Driver.DataGathering)
            End If

            Return _talkDG
        End Get
    End Property

    ''' <summary>
    ''' Raises the <see cref="Service_ExclusiveBlockBegin"/> event when there is a service wants to exclusive for control.
    ''' </summary>
    Protected Sub Dispatch_ExclusiveBlockBegin(ByVal sender As IService, ByRef e As EventArgs)
        ' The constructor hooks this event to the shared ServicesExclusiveBlockBegin, so this call
        ' throws when a block is already open.
        RaiseEvent Service_ExclusiveBlockBegin(sender, e)
    End Sub

    ''' <summary>
    ''' Raises the <see cref="Service_ExclusiveBlockEnd"/> event when any service ends its exclusive control phase.
    ''' </summary>
    Protected Sub Dispatch_ExclusiveBlockEnd(ByVal sender As IService, ByRef e As EventArgs)
        ' Throws through the shared handler unless sender is the current owner.
        RaiseEvent Service_ExclusiveBlockEnd(sender, e)
    End Sub
    Protected Sub Dispatch_DownloadFile(ByVal sender As IServiceUI, ByRef e As Services.DownloadFileEventArgs)
        ' e is passed ByRef, so a handler can set Cancel or Path, or replace e, and the caller
        ' sees the result when this returns.
        RaiseEvent Service_DownloadFile(sender, e)
    End Sub
    <Category("IServiceBase"), Description("Indicates when exclusive control of device is started by a service")> _
    Public Event Service_ExclusiveBlockBegin(ByVal sender As IService, ByRef e As EventArgs) Implements IService.Service_ExclusiveBlockBegin

    <Category("IServiceBase"), Description("Indicates when exclusive control of device is ended by this service")> _
    Public Event Service_ExclusiveBlockEnd(ByVal sender As IService, ByRef e As EventArgs) Implements IService.Service_ExclusiveBlockEnd


    Public Overridable ReadOnly Property Service_Name() As String Implements IService.Service_Name
        Get
            ' The base getter throws. CreateServices reads this value for its trace line, and the
            ' exception then goes to that type's warning trace.
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property Service_TypeName() As String Implements IService.Service_TypeName
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public ReadOnly Property Service_Version() As Version Implements IService.Service_Version
        Get
            Return Me.GetType.Assembly.GetName.Version
        End Get
    End Property

    Public Overridable ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            ' Service_Unload reads this after Service_OnUnload. A Nothing result skips the save,
            ' while the base getter throws.
            Throw New NotImplementedException
        End Get
    End Property
    Public Overridable ReadOnly Property Service_Priority() As Integer Implements IService.Service_Priority
        Get
            ' Read by CompareTo to order services; the base getter throws.
            Throw New NotImplementedException
        End Get
    End Property
    Public Overridable Property Service_Enabled() As Boolean Implements IService.Service_Enabled
        Get
            Return Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Keeps the form, its toolbar button and its menu item in step, then repaints. The
            ' exclusive-block handlers call this setter for every non-owner service.
            Enabled = value
            tsb.Enabled = value
            tsmi.Enabled = value
            Refresh()
        End Set
    End Property

    Public Overridable ReadOnly Property Service_Visible() As Boolean Implements IService.Service_Visible
        Get
            Return False
        End Get
    End Property

    Public Property Service_TimerEnabled() As Boolean Implements IService.Service_TimerEnabled
        Get
            ' Example: with _timerEnabled True and a block open, the getter returns False. When
            ' the block ends and the forced flag clears, it returns True again without the setter
            ' being called.
            If _timerDisabledForced Then
                Return False
            Else
                Return _timerEnabled
            End If
        End Get
        Set(ByVal value As Boolean)
            ' The hook runs before the value is stored and receives value ByRef, so an override
            ' can change what is stored.
            Service_OnTimerEnabled(value)
            _timerEnabled = value
        End Set
    End Property

    Public Property Service_TimerDisabledForced() As Boolean Implements Vallerix.Services.IService.Service_TimerDisabledForced
        Get
            Return _timerDisabledForced
        End Get
        Set(ByVal value As Boolean)
            _timerDisabledForced = value
        End Set
    End Property

    Public Overridable Sub Service_OnTimerEnabled(ByRef value As Boolean)
    End Sub

    Private _loaded As Boolean

    Public Sub Service_Load()
        If Not _loaded Then
            ' _loaded is set before Service_OnLoad runs. A re-entrant load from inside OnLoad does
            ' nothing, and an OnLoad that throws still counts as loaded.
            _loaded = True
            Service_OnLoad()
        End If
    End Sub
    Protected Overridable Sub Service_OnLoad()
    End Sub
    Public ReadOnly Property Service_Loaded() As Boolean Implements IService.Service_Loaded
        Get
            Return _loaded
        End Get
    End Property

    Public Overridable ReadOnly Property Service_DispatchThreadTime() As Long Implements IService.Service_DispatchThreadTime
        Get
            ' -1 turns dispatching off, because Service_DispatchThread runs work only for values
            ' of 0 or more.
            Return -1
        End Get
    End Property

    Private t As Stopwatch

    Public Sub Service_DispatchThread() Implements IService.Service_DispatchThread
        ' A Static local in an instance method is kept per instance. A call that arrives while
        ' this one is still running returns at once.
        Static Service_CriticalDispatchThread As Boolean

        If Service_CriticalDispatchThread Then
            Exit Sub
        End If
        Service_CriticalDispatchThread = True
        Try

            ' Visible is the form's own visibility. The stopwatch keeps running when these tests
            ' fail, so after a hidden or disabled spell the first passing call may dispatch at
            ' once.
            If (Visible Or Service_Visible) AndAlso Service_TimerEnabled AndAlso Service_DispatchThreadTime >= 0 Then
                If t Is Nothing Then
                    t = New Stopwatch
                    t.Start()
                Else
                    If Not t.IsRunning Then
                        t.Start()
                    End If
                End If

                ' The test is strictly greater. With a time of 100 and calls every 30 ms, elapsed
                ' reads 30, 60, 90, 120, so the fourth call dispatches. The watch is reset before
                ' the callback and restarted after it, so the callback's own run time does not
                ' count toward the next interval.
                If t.ElapsedMilliseconds > Service_DispatchThreadTime Then
                    t.Stop()
                    t.Reset()
                    Service_OnDispatchThread()
                    t.Start()
                End If

            End If
        Catch ex As System.Exception
            ' Clearing the guard before rethrowing keeps one failing dispatch from blocking every
            ' later call.
            Service_CriticalDispatchThread = False
            Throw ex
        End Try
        Service_CriticalDispatchThread = False
    End Sub

    Public Overridable Sub Service_OnDispatchThread()
    End Sub

    Private _unloaded As Boolean

    Public Sub Service_Unload()
        If Not _unloaded Then
            _unloaded = True
            ' Removed by runtime type before the loop, so this service is not among those it
            ' notifies.
            RunningServices.Remove(Me.GetType)
            For Each svc As IService In RunningServices.Values
                svc.Service_ServiceUnLoaded(CType(Me, IService))
            Next
            Service_OnUnload()
            ' Settings are saved after Service_OnUnload, so changes made during unload are
            ' included.
            Dim settings As System.Configuration.ApplicationSettingsBase = Service_Settings
            If settings IsNot Nothing Then
                settings.Save()
            End If
        End If
    End Sub

    Protected Overridable Sub Service_OnUnload()
    End Sub
    Public ReadOnly Property Service_UnLoaded() As Boolean Implements IService.Service_UnLoaded
        Get
            Return _unloaded
        End Get
    End Property
    ''' <summary>
    ''' The configs dictionaries are ignored; both interface members go to the guarded parameterless
    ''' versions.
    ''' </summary>
    Private Sub IService_Load(ByVal configs As Dictionary(Of String, String)) Implements IService.Service_Load
        Service_Load()
    End Sub

    Private Sub IService_Unload(ByVal configs As Dictionary(Of String, String)) Implements IService.Service_Unload
        Service_Unload()
    End Sub

    Private ReadOnly Property IService_Settings() As Object Implements IService.Service_Settings
        Get
            Return Service_Settings
        End Get
    End Property

    Public ReadOnly Property Service_ID() As Integer Implements IService.Service_ID
        Get
            ' The form's hash code serves as the id.
            Return GetHashCode()
        End Get
    End Property

    Public ReadOnly Property Service_ParentID() As Integer Implements IService.Service_ParentID
        Get
            ' Every ServiceUI reports the default parent, which is the key under which
            ' RunningServices keeps it.
            Return Service.DefaultParentID
        End Get
    End Property

    Public ReadOnly Property Service_Source() As String Implements IService.Service_Source
        Get
            Return Me.GetType.Assembly.GetName.Name
        End Get
    End Property

    Public Function CompareTo(ByVal other As IService) As Integer Implements IService.CompareTo
        ' Orders ascending by priority; equal priorities give 0.
        Return Service_Priority.CompareTo(other.Service_Priority)
    End Function

    Public Shared Function Service_GetRunningService(ByVal type As Type) As IService
        Return Vallerix.Services.Service.Service_GetRunningService(type)
    End Function

    Public Sub Service_AdvancedUser(ByVal flag As Boolean)
        Service_OnAdvancedUser(flag)
    End Sub
    Protected Overridable Sub Service_OnAdvancedUser(ByVal flag As Boolean)

    End Sub

    Public Sub Service_ServiceLoaded(ByVal s As IService) Implements IService.Service_ServiceLoaded
        ' Drops the call about itself from CreateServices' loop, so overrides only see other
        ' services.
        If s IsNot Me Then
            Service_OnServiceLoaded(s)
        End If
    End Sub
    Public Sub Service_ServiceUnLoaded(ByVal s As IService) Implements IService.Service_ServiceUnLoaded
        If s IsNot Me Then
            Service_OnServiceUnLoaded(s)
        End If
    End Sub
    Protected Overridable Sub Service_OnServiceLoaded(ByVal s As IService)

    End Sub

    Protected Overridable Sub Service_OnServiceUnLoaded(ByVal s As IService)

    End Sub

    Public Event Service_DownloadFile(ByVal sender As IServiceUI, ByRef e As DownloadFileEventArgs) Implements IServiceUI.Service_DownloadFile

    Public Overridable Property Service_MdiParent() As System.Windows.Forms.Form
        Get
            Return MdiParent
        End Get
        Set(ByVal value As System.Windows.Forms.Form)
            MdiParent = value
        End Set
    End Property

    Public Overridable ReadOnly Property Service_Tsb() As ToolStripButton
        Get
            Return tsb
        End Get
    End Property

    Private Sub tsb_Click(ByVal sender As Object, ByVal e As EventArgs)
        Service_TsbOnClick(sender, e)
    End Sub

    ''' <summary>
    ''' By default the button does whatever the menu item does, including an overridden
    ''' Service_TsmiOnClick.
    ''' </summary>
    Protected Overridable Sub Service_TsbOnClick(ByVal sender As Object, ByVal e As EventArgs)
        ' default right call frontend menu item
        tsmi.PerformClick()
    End Sub

    Public Overridable ReadOnly Property Service_Tsmi() As ToolStripMenuItem
        Get
            Return tsmi
        End Get
    End Property

    Private Sub tsmi_Click(ByVal sender As Object, ByVal e As EventArgs)
        Service_TsmiOnClick(sender, e)
    End Sub

    Protected Overridable Sub Service_TsmiOnClick(ByVal sender As Object, ByVal e As EventArgs)
        ' default behaviour - show form
        Show()
        ' Show alone leaves a minimized form minimized, so the state is restored before the form
        ' takes focus.
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If
        Focus()
    End Sub

    Public Overridable ReadOnly Property Service_TsmiSettings() As ToolStripMenuItem
        Get
            Return tsmiSettings
        End Get
    End Property

    Private Sub tsmiSettings_Click(ByVal sender As Object, ByVal e As EventArgs)
        Service_TsmiSettingsOnClick(sender, e)
    End Sub

    Protected Overridable Sub Service_TsmiSettingsOnClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

End Class
