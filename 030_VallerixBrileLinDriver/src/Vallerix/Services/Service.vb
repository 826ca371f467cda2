' Base class for plug-in services that are grouped by a parent ID and held in a shared registry.
' The registry keeps one instance per concrete type for each parent. CreateServices finds Service
' subclasses in the application's Vallerix assemblies, builds them, orders them by
' Service_Priority and loads them, telling every registered service about each one loaded. A
' service can claim an exclusive block, which disables the other services of its parent and forces
' their timers off until it ends the block. Service_DispatchThread calls the overridable work
' method at the interval a subclass returns. Load, unload and Controller communication events
' reach subclasses through overridable hooks.
Imports Vallerix.BrileLin.Driver
Imports System.Reflection
Imports Vallerix.Collections
Imports Vallerix.BrileLin.Driver.Communication
Imports Exception = System.Exception

Namespace Global.Vallerix.Services
  Public MustInherit Class Service
    Implements IService

    ''' <summary>
    ''' Registry keyed by parent ID; inside each entry a service is keyed by its runtime type, so
    ''' one parent holds at most one instance of each concrete type.
    ''' </summary>
    Private Shared WithEvents _runningServices As New Dictionary(Of Integer, SortedDictionaryByValue(Of Type, IService))
    Private Shared source As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
    Private Shared version As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    Private Shared baseId As Integer = 20000
    ''' <summary>
    ''' Per parent ID, the service currently holding the exclusive block, or Nothing when no block
    ''' is open.
    ''' </summary>
    Private Shared exService As New Dictionary(Of Integer, IService)
    Private _timerEnabled As Boolean
    Private _timerDisabledForced As Boolean
    Private _parentID As Integer

    ''' <summary>
    ''' Scans the application folder for Vallerix.*.dll and Vallerix.*.exe and creates every concrete
    ''' Service subclass through a constructor taking the parentID. It then loads the services in
    ''' priority order.
    ''' </summary>
    Public Shared Sub CreateServices(parentID As Integer, configs As Dictionary(Of String, String))
      Dim c As String = My.Application.Info.DirectoryPath
      Dim d As New IO.DirectoryInfo(c)
      Dim dlls As New List(Of IO.FileInfo)
      dlls.AddRange(d.GetFiles("Vallerix.*.dll"))
      dlls.AddRange(d.GetFiles("Vallerix.*.exe"))
      Dim srv As IService
      For Each f As IO.FileInfo In dlls
        ' These three assemblies are passed over by file name and never loaded or scanned.
        If f.Name = "Vallerix.Cmm.Socket.dll" Or f.Name = "Vallerix.Cmm.CAA.dll" Or f.Name = "Vallerix.Cmm.Temperature.dll" Then
          Continue For
        End If
        Try
          Dim currentAssembly As Reflection.Assembly = Reflection.Assembly.LoadFrom(f.FullName)
          For Each t As Type In currentAssembly.GetTypes
            If t.IsSubclassOf(GetType(Service)) AndAlso Not t.IsAbstract Then
              If Not RunningServices.ContainsKey(parentID) Then
                RunningServices.Add(parentID, New SortedDictionaryByValue(Of Type, IService))
              End If
              Try
                ' The type needs a public constructor taking one Integer. The Service constructor
                ' registers the new instance itself, so srv is only used for the trace. A second
                ' instance of an already registered type throws inside that constructor and lands
                ' in the catch below.
                srv = Activator.CreateInstance(t, parentID)
                Diagnostics.Trace.TraceData(GetType(Service).FullName, Service.version, TraceEventType.Information, baseId + 1, srv.Service_Name + " (" + t.Assembly.FullName + ") service created")
              Catch ex As Exception
                ' the exception will normaly occure when a device without connected hardware is created (possible?)
                ' in this case no significant no other service will work
                Diagnostics.Trace.TraceData(GetType(Service).FullName, Service.version, TraceEventType.Warning, baseId + 7, ex)
              End Try
            End If
          Next
        Catch ex As Exception
          ' An assembly that cannot be loaded, or whose types cannot be read, is only traced, and
          ' the scan goes on with the next file.
          Diagnostics.Trace.TraceData(GetType(Service).FullName, Service.version, TraceEventType.Warning, baseId + 2, ex)
          ' Matching assembly not found, no connection over the
          ' CAA or other requested assembly
        End Try
      Next

      ' RunningServices(parentID) must exist here, which holds once any service for this parent
      ' has been constructed or registered. Sort reorders the entries by the values' CompareTo,
      ' lowest Service_Priority first.
      RunningServices(parentID).Sort()

      Dim l As New List(Of IService)
      ' Loading can construct further services, for example through Service_GetRunningService. The
      ' loop works on a snapshot l, so the registry may change while it is walked. It repeats
      ' while the registry size differs from the snapshot: with three services where loading the
      ' first creates a fourth, the count is 4 against 3, and a second pass loads the new one.
      ' Services added this way are not sorted again.
      Do
        l.Clear()
        For Each srv In RunningServices(parentID).Values
          l.Add(srv)
        Next
        For Each s As IService In l
          If Not s.Service_Loaded Then
            s.Service_Load(configs)
            ' Every service in the snapshot is told, including the one just loaded;
            ' Service_ServiceLoaded ignores the call for itself.
            For Each srvr As IService In l
              srvr.Service_ServiceLoaded(s)
            Next
          End If
        Next
      Loop While RunningServices(parentID).Count <> l.Count
    End Sub

    ''' <summary>
    ''' Shared handler for every instance's Service_ExclusiveBlockBegin. The sender becomes
    ''' exclusive for its parent ID only when that slot is empty; any open block throws, even one
    ''' held by the same sender.
    ''' </summary>
    Private Shared Sub ServicesExclusiveBlockBegin(sender As IService, ByRef e As EventArgs)
      If Not sender Is Nothing Then

        If Not exService.ContainsKey(sender.Service_ParentID) Then
          exService.Add(sender.Service_ParentID, Nothing)
        End If

        If exService(sender.Service_ParentID) Is Nothing Then
          ' If the parent has no registry entry, the slot stays Nothing and no block is taken.
          If RunningServices.ContainsKey(sender.Service_ParentID) Then
            exService(sender.Service_ParentID) = sender
            For Each s As IService In RunningServices(sender.Service_ParentID).Values
              If Not sender Is s Then
                ' Base Service_Enabled discards assignments, so this only affects subclasses that
                ' override it. The forced flag makes Service_TimerEnabled read False, which stops
                ' dispatching.
                s.Service_Enabled = False
                s.Service_TimerDisabledForced = True
              End If
            Next
          End If
        Else
          Throw New Exception("ExclusiveBlockBegin: Last operation in ExclusiveBlock did not exit properly or is still running, can not start another ExclusiveBlock" + vbCrLf + "Exclusive service: " + exService(sender.Service_ParentID).GetType.Name + vbCrLf + "Caller service: " + sender.GetType.Name)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Only the service holding the block may end it, and any other caller throws. Nothing, or a
    ''' parent without a slot, is ignored. Ending re-enables the other services and releases their
    ''' timers.
    ''' </summary>
    Private Shared Sub ServicesExclusiveBlockEnd(sender As IService, ByRef e As EventArgs)
      If Not sender Is Nothing AndAlso exService.ContainsKey(sender.Service_ParentID) Then
        If sender Is exService(sender.Service_ParentID) Then
          If RunningServices.ContainsKey(sender.Service_ParentID) Then
            For Each s As IService In RunningServices(sender.Service_ParentID).Values
              If Not sender Is s Then
                s.Service_Enabled = True
                s.Service_TimerDisabledForced = False
              End If
            Next
            ' Clearing the slot lets the next Begin for this parent succeed.
            exService(sender.Service_ParentID) = Nothing
          End If
        Else
          Throw New Exception("ExclusiveBlockEnd: An operation in ExclusiveBlock is still running and can not be ended by another service" + vbCrLf + "Exclusive service: " + If(exService(sender.Service_ParentID) Is Nothing, "", exService(sender.Service_ParentID).GetType.Name) + vbCrLf + "Caller service: " + sender.GetType.Name)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Registration happens before the handlers are attached, so a duplicate type throws here and
    ''' the instance is never wired. Each instance sends its exclusive-block events to the shared
    ''' handlers above.
    ''' </summary>
    Public Sub New(parentID As Integer)
      _parentID = parentID
      Service_AddRunningService(parentID, Me)
      AddHandler Service_ExclusiveBlockBegin, AddressOf ServicesExclusiveBlockBegin
      AddHandler Service_ExclusiveBlockEnd, AddressOf ServicesExclusiveBlockEnd
    End Sub

    ''' <summary>
    ''' Returns the registered instance of the exact type for the parent, or constructs one, which
    ''' registers itself through its constructor. A newly constructed service is not loaded here.
    ''' Any failure is traced and yields Nothing.
    ''' </summary>
    Public Shared Function Service_GetRunningService(parentID As Integer, type As Type) As Services.IService
      Try
        If Not RunningServices.ContainsKey(parentID) Then
          RunningServices.Add(parentID, New SortedDictionaryByValue(Of Type, IService))
        End If
        Dim s As IService
        If RunningServices(parentID).ContainsKey(type) Then
          s = RunningServices(parentID)(type)
          Diagnostics.Trace.TraceData(GetType(Service).FullName, Service.version, TraceEventType.Information, baseId + 6, s.Service_Name + " (" + type.Assembly.FullName + ") service returned")
        Else
          s = Activator.CreateInstance(type, parentID)
          Diagnostics.Trace.TraceData(GetType(Service).FullName, Service.version, TraceEventType.Information, baseId + 9, s.Service_Name + " (" + type.Assembly.FullName + ") service created")
        End If
        Return s
      Catch ex As Exception
        Diagnostics.Trace.TraceData(GetType(Service).FullName, Service.version, TraceEventType.Warning, baseId + 5, "error returning service type " + type.ToString + " (" + type.Assembly.FullName + ")" + vbCrLf + ex.Message)
      End Try
      Return Nothing
    End Function

    Public Shared Sub Service_AddRunningService(parentID As Integer, srv As Services.IService)
      If Not RunningServices.ContainsKey(parentID) Then
        RunningServices.Add(parentID, New SortedDictionaryByValue(Of Type, IService))
      End If

      ' The key is the runtime type, so a second instance of the same class for the same parent is
      ' refused with an exception after the warning trace.
      If RunningServices(parentID).ContainsKey(srv.GetType) Then
        Diagnostics.Trace.TraceEvent(GetType(Service).FullName, Service.version, TraceEventType.Warning, baseId + 8, "Service: " + srv.GetType.ToString + " (" + srv.GetType.Assembly.FullName + ") already in RunningServices(" + CStr(parentID) + ") collection, can not add a new instance")
        Throw New Exception("Service: " + srv.GetType.ToString + " (" + srv.GetType.Assembly.FullName + ") already in RunningServices(" + CStr(parentID) + ") collection, can not add a new instance")
      Else
        RunningServices(parentID).Add(srv.GetType, srv)
      End If
    End Sub

    ''' <summary>
    ''' Parent of the one-argument forms, which the support application's plug-ins (083 ServiceUI and its subclasses) use.
    ''' </summary>
    Public Const DefaultParentID As Integer = 0

    Public Shared Function Service_GetRunningService(type As Type) As Services.IService
      Return Service_GetRunningService(DefaultParentID, type)
    End Function

    Public Shared Sub Service_AddRunningService(srv As Services.IService)
      Service_AddRunningService(DefaultParentID, srv)
    End Sub

    Public Shared ReadOnly Property RunningServices As Dictionary(Of Integer, SortedDictionaryByValue(Of Type, IService))
      Get
        Return _runningServices
      End Get
    End Property

    Protected Sub Dispatch_ExclusiveBlockBegin(sender As IService, ByRef e As EventArgs)
      RaiseEvent Service_ExclusiveBlockBegin(sender, e)
    End Sub

    Protected Sub Dispatch_ExclusiveBlockEnd(sender As IService, ByRef e As EventArgs)
      RaiseEvent Service_ExclusiveBlockEnd(sender, e)
    End Sub

    Public Event Service_ExclusiveBlockBegin As IService.Service_ExclusiveBlockBeginEventHandler Implements IService.Service_ExclusiveBlockBegin
    Public Event Service_ExclusiveBlockEnd As IService.Service_ExclusiveBlockEndEventHandler Implements IService.Service_ExclusiveBlockEnd

    Public MustOverride ReadOnly Property Service_Name() As String Implements IService.Service_Name

    Public ReadOnly Property Service_ID As Integer Implements IService.Service_ID
      Get
        ' Based on GetHashCode, so two instances are not guaranteed different IDs.
        Return GetHashCode()
      End Get
    End Property

    Public ReadOnly Property Service_ParentID As Integer Implements IService.Service_ParentID
      Get
        Return _parentID
      End Get
    End Property

    Public ReadOnly Property Service_TypeName As String Implements IService.Service_TypeName
      Get
        Return Me.GetType().FullName
      End Get
    End Property

    Public ReadOnly Property Service_Version As System.Version Implements IService.Service_Version
      Get
        Return Me.GetType().Assembly.GetName.Version
      End Get
    End Property

    Public ReadOnly Property Service_Source As String Implements IService.Service_Source
      Get
        Return Me.GetType().Assembly.GetName.Name
      End Get
    End Property

    Public Overridable ReadOnly Property Service_Settings As Object Implements IService.Service_Settings
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' The base reports False and discards assignments. A subclass must override both accessors for
    ''' enabling to have any effect, including the changes made by exclusive blocks.
    ''' </summary>
    Public Overridable Property Service_Enabled As Boolean Implements IService.Service_Enabled
      Get
        Return False
      End Get
      Set(value As Boolean)

      End Set
    End Property


    Public Overridable ReadOnly Property Service_Visible As Boolean Implements IService.Service_Visible
      Get
        Return False
      End Get
    End Property

    Public Property Service_TimerEnabled As Boolean Implements IService.Service_TimerEnabled
      Get
        ' A forced disable wins over the stored value without overwriting it, so ending an
        ' exclusive block brings back the earlier timer state.
        If _timerDisabledForced Then
          Return False
        Else
          Return _timerEnabled
        End If
      End Get
      Set(value As Boolean)
        ' The hook gets value by reference before it is stored, so an override can change or
        ' refuse the new state.
        Service_OnTimerEnabled(value)
        _timerEnabled = value
      End Set
    End Property

    Public Property Service_TimerDisabledForced As Boolean Implements IService.Service_TimerDisabledForced
      Get
        Return _timerDisabledForced
      End Get
      Set(value As Boolean)
        _timerDisabledForced = value
      End Set
    End Property

    Public Overridable Sub Service_OnTimerEnabled(ByRef value As Boolean)

    End Sub

    Private _loaded As Boolean
    Public Sub Service_Load(configs As Dictionary(Of String, String)) Implements IService.Service_Load
      ' Loading runs once until the service is unloaded; resetting _unloaded lets a later
      ' Service_Unload run again.
      If Not _loaded Then
        _unloaded = False
        _loaded = True
        Service_OnLoad(configs)
      End If
    End Sub

    Protected Overridable Sub Service_OnLoad(configs As Dictionary(Of String, String))
    End Sub

    Public ReadOnly Property Service_Loaded As Boolean Implements IService.Service_Loaded
      Get
        Return _loaded
      End Get
    End Property

    ''' <summary>
    ''' Measures the dispatch interval; created on the first dispatch that has a non-negative
    ''' interval.
    ''' </summary>
    Dim t As Stopwatch
    Public Overridable ReadOnly Property Service_DispatchThreadTime As Long Implements IService.Service_DispatchThreadTime
      Get
        ' A negative value, as in the base, turns dispatching off.
        Return -1
      End Get
    End Property

    Public Sub Service_DispatchThread() Implements IService.Service_DispatchThread
      ' A Static local in an instance method is kept per instance. It drops a re-entrant call,
      ' such as one made from inside Service_OnDispatchThread, instead of nesting it.
      Static dispatching As Boolean
      If Not dispatching Then
        dispatching = True
        Try
          ' Reads the property, so Service_TimerDisabledForced stops dispatching here.
          If (Service_TimerEnabled) Then
            If Service_DispatchThreadTime >= 0 Then
              If t Is Nothing Then
                t = New Stopwatch()
                t.Start()
              Else
                If Not t.IsRunning Then
                  t.Start()
                End If
              End If

              ' The work runs once more than the interval has passed since the stopwatch last
              ' started, and the stopwatch restarts only after the work returns. With an interval
              ' of 100 and a call every 30 ms from 0, the calls at 30, 60 and 90 do nothing and
              ' the call at 120 runs the work.
              If t.ElapsedMilliseconds > Service_DispatchThreadTime Then
                t.Stop()
                t.Reset()
                Service_OnDispatchThread()
                t.Start()
              End If
            End If
          End If
        Catch ex As Exception
          ' The flag is cleared before rethrowing, so one failure does not block later dispatches;
          ' a stopwatch left stopped is restarted on the next call.
          dispatching = False
          Throw ex
        End Try
        dispatching = False
      End If
    End Sub

    Public Overridable Sub Service_OnDispatchThread()

    End Sub

    Private _unloaded As Boolean
    Public Sub Service_Unload(configs As Dictionary(Of String, String)) Implements IService.Service_Unload
      If Not _unloaded Then
        _loaded = False
        _unloaded = True
        ' The service leaves the registry before the others are told, so it gets no notice of its
        ' own unload. Afterwards Service_GetRunningService would build a new instance of its type,
        ' and a later Service_Load does not register this one again.
        RunningServices(Service_ParentID).Remove(Me.GetType())
        For Each s As IService In RunningServices(Service_ParentID).Values
          s.Service_ServiceUnLoaded(Me)
        Next
        Service_OnUnload(configs)
        Dim settings As Object = Service_Settings
        ' Settings derived from ApplicationSettingsBase are saved after the subclass's unload
        ' hook; the Save call is late bound on Object.
        If Not settings Is Nothing AndAlso TypeOf settings Is System.Configuration.ApplicationSettingsBase Then
          settings.Save()
        End If
      End If
    End Sub

    Protected Overridable Sub Service_OnUnload(configs As Dictionary(Of String, String))
    End Sub

    Public ReadOnly Property Service_UnLoaded As Boolean Implements IService.Service_UnLoaded
      Get
        Return _unloaded
      End Get
    End Property

    Public Function CompareTo(other As Services.IService) As Integer Implements IService.CompareTo
      ' Orders services by ascending Service_Priority, which is what the registry Sort in
      ' CreateServices relies on.
      Return Service_Priority.CompareTo(other.Service_Priority)
    End Function

    Public MustOverride ReadOnly Property Service_Priority As Integer Implements IService.Service_Priority

    Public Sub Service_ServiceLoaded(s As IService) Implements IService.Service_ServiceLoaded
      If s IsNot Me Then
        ' Only the exact Controller type, not a subclass of it, has its Communication events
        ' routed to this service's hooks.
        If s.GetType Is GetType(Controller) Then
          With DirectCast(DirectCast(s, Controller), Controller)
            AddHandler .Communication.CommunicationOpening, AddressOf Service_CommunicationOpening
            AddHandler .Communication.CommunicationOpened, AddressOf Service_CommunicationOpened
            AddHandler .Communication.CommunicationClosed, AddressOf Service_CommunicationClosed
          End With
        End If
        Service_OnServiceLoaded(s)
      End If
    End Sub

    Public Sub Service_ServiceUnLoaded(s As IService) Implements IService.Service_ServiceUnLoaded
      If s IsNot Me Then
        ' Mirrors Service_ServiceLoaded, so the Controller's events stop reaching this service
        ' after the Controller unloads.
        If s.GetType Is GetType(Controller) Then
          With DirectCast(DirectCast(s, Controller), Controller)
            RemoveHandler .Communication.CommunicationOpening, AddressOf Service_CommunicationOpening
            RemoveHandler .Communication.CommunicationOpened, AddressOf Service_CommunicationOpened
            RemoveHandler .Communication.CommunicationClosed, AddressOf Service_CommunicationClosed
          End With
        End If

        Service_OnServiceUnLoaded(s)
      End If
    End Sub

    Protected Overridable Sub Service_OnServiceLoaded(s As IService)

    End Sub

    Protected Overridable Sub Service_OnServiceUnLoaded(s As IService)

    End Sub


    ' Communication
    Private Sub Service_CommunicationOpening(sender As IDevice, e As SettingsEventArgs)
      Service_OnCommunicationOpening(sender, e)
    End Sub

    Protected Overridable Sub Service_OnCommunicationOpening(sender As IDevice, e As SettingsEventArgs)

    End Sub


    Private Sub Service_CommunicationOpened(sender As IDevice, e As SettingsEventArgs)
      Service_OnCommunicationOpened(sender, e)
    End Sub

    ''' <summary>
    ''' This function will be called, when the communication successfully established
    ''' but independ of the connection state
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Service_OnCommunicationOpened(sender As IDevice, e As SettingsEventArgs)

    End Sub

    Private Sub Service_CommunicationClosed(sender As IDevice, e As EventArgs)
      Service_OnCommunicationClosed(sender, e)
    End Sub

    Protected Overridable Sub Service_OnCommunicationClosed(sender As IDevice, e As EventArgs)

    End Sub
  End Class
End Namespace
