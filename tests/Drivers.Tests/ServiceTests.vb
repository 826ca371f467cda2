Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services

Public Class ServiceTests

    <Fact>
    Public Sub CreateServicesLoadsDriverServices()
        Dim configs As New Dictionary(Of String, String)
        ' Parent id 401 keeps this registry apart from the other tests. RunningServices is keyed
        ' by service type.
        Service.CreateServices(401, configs)
        Dim running = Service.RunningServices(401)
        Assert.True(running.ContainsKey(GetType(Controller)))
        Assert.True(running.ContainsKey(GetType(DataGathering)))
        Assert.True(running.ContainsKey(GetType(ProbeHead)))
        Assert.True(running.ContainsKey(GetType(HandTerminal)))
        Assert.True(running.Values.All(Function(s) s.Service_Loaded))
        ' The machine driver was handed the controller service.
        Dim cmc = CType(running(GetType(Vallerix.Cmm.Driver.Devices.Cmc)), Vallerix.Cmm.Driver.Devices.Cmc)
        ' The machine driver must hold the very controller instance that is registered, not a
        ' second one.
        Assert.Same(running(GetType(Controller)), cmc.Controller)
    End Sub

    ' A service's own settings class (a subclass of ApplicationSettingsBase) is saved on unload.
    <Fact>
    Public Sub UnloadSavesTheServiceSettings()
        Dim s As New Probe(402)
        ' Unload with an empty config dictionary must still call Save exactly once on the object
        ' that Service_Settings returns.
        s.Service_Unload(New Dictionary(Of String, String))
        Assert.Equal(1, s.Settings.Saves)
    End Sub

    ' While one service holds an exclusive block, the others' timer work does not run.
    <Fact>
    Public Sub ExclusiveBlockHoldsTheOthersDispatch()
        ' Worker and holder are both created under parent id 403. The worker's timer is enabled
        ' and its dispatch time is 0, so any tick may run its work.
        Dim worker As New Probe(403)
        Dim holder As New Holder(403)
        worker.Service_TimerEnabled = True
        Dim twoTicks As Action = Sub()
                                     worker.Service_DispatchThread()
                                     Threading.Thread.Sleep(20)
                                     worker.Service_DispatchThread()
                                 End Sub
        ' With the holder's block open, neither of the two ticks runs the worker's work, so the
        ' count stays 0.
        holder.Exclusive(True)
        twoTicks()
        Assert.Equal(0, worker.Dispatches)
        holder.Exclusive(False)
        twoTicks()
        ' The first tick runs the work too when a millisecond passes after it starts the watch.
        Assert.InRange(worker.Dispatches, 1, 2)
    End Sub

    ''' <summary>
    ''' Counts calls to Save instead of writing the settings store.
    ''' </summary>
    Private Class CountedSettings
        Inherits System.Configuration.ApplicationSettingsBase
        Public Saves As Integer
        Public Overrides Sub Save()
            Saves += 1
        End Sub
    End Class

    ''' <summary>
    ''' A minimal Service with zero priority and zero dispatch time. It exposes its settings object
    ''' and counts each OnDispatchThread call.
    ''' </summary>
    Private Class Probe
        Inherits Service
        Public ReadOnly Settings As New CountedSettings
        Public Dispatches As Integer
        Public Sub New(parentID As Integer)
            MyBase.New(parentID)
        End Sub
        Public Overrides ReadOnly Property Service_Name As String
            Get
                Return Me.GetType.Name
            End Get
        End Property
        Public Overrides ReadOnly Property Service_Priority As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property Service_Settings As Object
            Get
                Return Settings
            End Get
        End Property
        Public Overrides ReadOnly Property Service_DispatchThreadTime As Long
            Get
                Return 0
            End Get
        End Property
        Public Overrides Sub Service_OnDispatchThread()
            Dispatches += 1
        End Sub
    End Class

    ''' <summary>
    ''' Holder calls Dispatch_ExclusiveBlockBegin or End with itself as sender, so the test can open
    ''' and close the block.
    ''' </summary>
    Private Class Holder
        Inherits Probe
        Public Sub New(parentID As Integer)
            MyBase.New(parentID)
        End Sub
        Public Sub Exclusive(begin As Boolean)
            If begin Then
                Dispatch_ExclusiveBlockBegin(Me, EventArgs.Empty)
            Else
                Dispatch_ExclusiveBlockEnd(Me, EventArgs.Empty)
            End If
        End Sub
    End Class

End Class
