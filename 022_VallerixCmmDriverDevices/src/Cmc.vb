' Builds and tears down a device model for a motion controller whenever the underlying
' communication opens or closes. On open it caches the controller context without raising its
' event. It then builds options, modes, motors with their axes, LEDs, temperature sensors and an
' IO set, each chosen by CPU type and the detected boards. On close it drops those objects, so the
' matching properties return Nothing until the next open. Base-service, probe head and hand
' terminal events are re-raised with this service as sender, and the opened events fire only after
' the whole model is built.
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Cmm.Server.Interface
Imports Vallerix.BrileLin.Driver.Communication
Imports System.Reflection
Imports Vallerix.Diagnostics
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Vallerix.Cmm.Driver.Devices.IO
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.Services

Partial Public Class Cmc
    Inherits Service

    ''' <summary>
    ''' Read once when the type initialises; version is passed with every trace entry this file
    ''' writes.
    ''' </summary>
    Public Shared source As String = Assembly.GetExecutingAssembly.GetName.Name
    Public Shared version As String = Assembly.GetExecutingAssembly.GetName.Version.ToString
    ''' <summary>
    ''' Trace event ids are offsets from this base: open failures log 2005 (baseId + 5) and close
    ''' failures log 2007 (baseId + 7).
    ''' </summary>
    Public Shared baseId As Integer = 2000

    Private _options As Options
    Private _modes As Modes
    Private _motors As Motors
    Private _leds As LEDs
    Private _tBus As TBus
    Private _controller As BrileLin.Driver.Controller
    Private _probehead As BrileLin.Driver.ProbeHead
    Private _handterminal As BrileLin.Driver.HandTerminal

    Private _ios As IOs
    Private _axes As Axes

    ''' <summary>
    ''' Held True only while RefreshControllerContext reads the context properties from AdvancedUser
    ''' through SoftwareVersionApp, and False again before SoftwareApp is read.
    ''' </summary>
    Private ctx_updateforced As Boolean

    ''' <summary>
    ''' Cached controller context filled by RefreshControllerContext; the event args use only a
    ''' subset, so the Nios, FPGA, app, SVN and WPC values are cached but not passed on.
    ''' </summary>
    Private ctx_pmacSwVersion As Double
    Private ctx_pmacSwDate As Double
    Private ctx_pmacSwSvn As Double
    Private ctx_niosSwVersion As NiosVersion
    Private ctx_niosSwVersionCompileDateTime As String
    Private ctx_wpcFamily As Boolean = False
    Private ctx_advanceduser As Boolean
    Private ctx_usertype As Short
    Private ctx_proboarddetected As Boolean
    Private ctx_avboarddetected As Boolean
    Private ctx_blboarddetected As Boolean
    Private ctx_optboarddetected As Boolean
    Private ctx_typenumber As Vallerix.Services.CmcTypes
    ''' <summary>
    ''' Reset to False at the start of each refresh; the context event fires only if something run
    ''' by the reads has set it True by the end.
    ''' </summary>
    Private ctx_changed As Boolean
    Private ctx_pmacSwApp As AppTypes
    Private ctx_fpgaSwVersion As Vallerix.Services.FpgaVersion
    Private ctx_fpgaSwVersionCompileDateTime As String
    Private ctx_appSwVersion As Vallerix.Services.NiosVersion

    Private _gecActive As Boolean = False

    Private _rotaryAxisUnitDefinition As RotaryAxisUnit = RotaryAxisUnit.Undefined

    Public Event CommunicationOpening As CommunicationOpeningEventHandler
    Public Event CommunicationOpened As CommunicationOpenedEventHandler
    Public Event CommunicationClosed As CommunicationClosedEventHandler
    Public Event PHCommunicationOpened As PHCommunicationOpenedEventHandler
    Public Event PHCommunicationClosed As PHCommunicationClosedEventHandler
    Public Event HTCommunicationOpened As HTCommunicationOpenedEventHandler
    Public Event HTCommunicationClosed As HTCommunicationClosedEventHandler

    Public Event ControllerContextChanged As ControllerContextChangedEventHandler

    Private mModeChangeTimeout As Double = 30000

    Public DownloadFilePath As String
    Public DownloadFileCancel As Boolean
    Public DownloadFileProcent As Integer
    Public DownloadFileException As System.Exception

    Private dprPutQueueEnabled As Integer = -1
    Private mpb_scale As Double = -1
    Private mpb_Start_Address As Long
    Private mpb_Length As Long
    Private mpb_MP_Size As Long

    Private ppb_Start_Address As Long
    Private ppb_Length As Long
    Private ppb_PP_Size As Long

    Private dprGetQueueEnabled As Integer = -1

    Public Sub New(ByVal parentID As Integer)
        MyBase.New(parentID)
    End Sub

    ''' <summary>
    ''' Updates changed properties in the current controler context
    ''' </summary>
    ''' <param name="allowEvent">if true, event "ControllerContextChanged" is raised</param>
    Private Sub RefreshControllerContext(Optional ByVal allowEvent As Boolean = True)
        ' Clearing the flag first means only a change seen during this refresh can trigger the
        ' event, not one left over from an earlier call.
        ctx_changed = False
        ctx_updateforced = True
        ctx_advanceduser = AdvancedUser
        ctx_wpcFamily = IsWPCFamily
        ctx_usertype = UserType
        ctx_proboarddetected = ProBoardDetected
        ctx_avboarddetected = AVBoardDetected
        ctx_blboarddetected = BLBoardDetected
        ctx_optboarddetected = OPTBoardDetected
        ctx_typenumber = TypeNumber
        ctx_pmacSwDate = SoftwareDate
        ctx_pmacSwVersion = SoftwareVersion
        ctx_pmacSwSvn = SoftwareSvn

        ctx_niosSwVersion = SoftwareVersionNios
        ctx_niosSwVersionCompileDateTime = SoftwareVersionNiosCompileDateTime

        ctx_fpgaSwVersion = SoftwareVersionFPGA
        ctx_fpgaSwVersionCompileDateTime = SoftwareVersionFPGACompileDateTime
        ctx_appSwVersion = SoftwareVersionApp

        ctx_updateforced = False

        ' Read after ctx_updateforced is cleared, so this value is fetched outside the forced
        ' window.
        ctx_pmacSwApp = SoftwareApp

        ' With allowEvent False, as on communication open, the context is still cached but nothing
        ' is raised here; the CPU type in the args is read live from Controller rather than
        ' cached.
        If (ctx_changed And allowEvent) Then
            RaiseEvent ControllerContextChanged(Me, New ControllerContextEventArgs(ctx_advanceduser, ctx_usertype, ctx_proboarddetected, ctx_avboarddetected, ctx_blboarddetected, ctx_optboarddetected, ctx_typenumber, ctx_pmacSwVersion, ctx_pmacSwDate, Controller.CpuType, ctx_pmacSwApp))
        End If
    End Sub

#Region "Base service"

    Protected Overrides Sub Service_OnCommunicationOpened(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As SettingsEventArgs)
        Try
            ' Caches the context without its event; the event is raised once at the end of this
            ' handler, after the model is complete.
            RefreshControllerContext(False)
            _options = New Options(Me)
            _modes = New Modes(Me)
            _motors = New Motors
            _leds = New LEDs

            _tBus = New TBus(_controller)

            _axes = New Axes

            Dim num As Integer = 0

            Dim axes As New List(Of Axis)

            ' The PITABLE motor gets third argument 0 and is created while the axes list is still
            ' empty.
            _motors.Add(CmcMotors.PITABLE, New Motor(Me, CmcMotors.PITABLE, 0, axes))

            ' Motors 1 to 4: on TURBO1 or higher each gets position-loop axis n plus encoder axis
            ' n + 20, so motor 3 gets axes 3 and 23; below TURBO1 only axis n. All use third
            ' argument 1.
            For num = 1 To 4
                axes.Clear()

                Dim axis As New Axis(Me, CType(num, CmcAxes), _axes)
                axis.Type = CmcAxisType.PositionLoop
                axes.Add(axis)


                If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                    Dim axis2 As New Axis(Me, CType(num + 20, CmcAxes), _axes)
                    axis2.Type = CmcAxisType.IncrementalEncoder
                    axes.Add(axis2)
                End If

                _motors.Add(CType(num, CmcMotors), New Motor(Me, CType(num, CmcMotors), 1, axes))
            Next

            ' Only TURBO1 or higher CPUs get motors 9 and 10, motor 6 and the 16 temperature
            ' sensors; older CPUs get motors 7 and 8 instead.
            If _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                For num = 9 To 10
                    axes.Clear()

                    Dim axis As New Axis(Me, CType(num, CmcAxes), _axes)
                    axis.Type = CmcAxisType.PositionLoop
                    axes.Add(axis)

                    _motors.Add(CType(num, CmcMotors), New Motor(Me, CType(num, CmcMotors), 2, axes))
                Next

                ' The AV board adds motors 11 and 12 with encoder axes offset by 30 (11 gets 41,
                ' 12 gets 42), plus LEDs 1 to 20, each switched off right after creation.
                If AVBoardDetected Then
                    For num = 11 To 12
                        axes.Clear()

                        Dim axis As New Axis(Me, CType(num, CmcAxes), _axes)
                        axis.Type = CmcAxisType.PositionLoop
                        axes.Add(axis)

                        Dim axis2 As New Axis(Me, CType(num + 30, CmcAxes), _axes)
                        axis2.Type = CmcAxisType.IncrementalEncoder
                        axes.Add(axis2)

                        _motors.Add(CType(num, CmcMotors), New Motor(Me, CType(num, CmcMotors), 3, axes))
                    Next

                    For num = 1 To 20
                        _leds.Add(num, New LED(Me, num))
                        _leds.Item(num).Enable = False
                    Next

                End If

                'Condor3: Motoren für Probehead
                num = 6
                ' Motor 6 follows the pattern of motors 1 to 4: axes 6 and 26 and third argument
                ' 1.
                axes.Clear()

                Dim axis0 As New Axis(Me, CType(num, CmcAxes), _axes)
                axis0.Type = CmcAxisType.PositionLoop
                axes.Add(axis0)

                Dim axis4 As New Axis(Me, CType(num + 20, CmcAxes), _axes)
                axis4.Type = CmcAxisType.IncrementalEncoder
                axes.Add(axis4)

                _motors.Add(CType(num, CmcMotors), New Motor(Me, CType(num, CmcMotors), 1, axes))

                'Condor3: Temperatursensoren

                For num = 1 To 16
                    ' Sensors are keyed 1 to 16 in the TBus.
                    _tBus.Add(num, New TemperatureSensor(Me, num))
                Next

            Else
                ' Below TURBO1, motors 7 and 8 take third argument 2 and have no encoder axis.
                For num = 7 To 8
                    axes.Clear()

                    Dim axis As New Axis(Me, CType(num, CmcAxes), _axes)
                    axis.Type = CmcAxisType.PositionLoop
                    axes.Add(axis)

                    _motors.Add(CType(num, CmcMotors), New Motor(Me, CType(num, CmcMotors), 2, axes))
                Next

            End If


            ' An IO set left from a previous session is disposed before a new one is built, since
            ' closing does not release it.
            If Not (_ios Is Nothing) Then
                _ios.Dispose()
                _ios = Nothing
            End If

            ' Snapshot of the shared ItemBase.Items, so the Dispose calls below do not run while
            ' that dictionary is being enumerated.
            Dim items As New List(Of IItem)

            For Each item As Vallerix.Cmm.Driver.Devices.IO.IItem In Vallerix.Cmm.Driver.Devices.IO.ItemBase.Items.Values
                items.Add(item)
            Next

            For Each item As Vallerix.Cmm.Driver.Devices.IO.IItem In items
                item.Dispose()
            Next

            ' PPMAC is tested before the TURBO1 comparison, so it takes its own branch whatever
            ' its rank in PmacTypes. Within each CPU branch the AV board selects the Condor layout
            ' and the Pro board the Pro variant; CPUs below TURBO1 get the Wpc2030 set regardless
            ' of boards.
            If _controller.CpuType = BrileLin.Driver.PmacTypes.PPMAC Then
                If (AVBoardDetected = True) Then
                    ' Condor SSi configuration is compatible to PPmac config.
                    If (ProBoardDetected = True) Then
                        _ios = IO.IOs.CreateIOsProCondor(SoftwareVersion, SoftwareApp, Me.Controller)
                    Else
                        _ios = IO.IOs.CreateIOsBasicCondor(SoftwareVersion, SoftwareApp, Me.Controller)
                    End If
                Else
                    If (ProBoardDetected = True) Then
                        _ios = IO.IOs.CreateIOsProPPMAC(SoftwareVersion, SoftwareApp, Me.Controller)
                    Else
                        _ios = IO.IOs.CreateIOsBasicPPMAC(SoftwareVersion, SoftwareApp, Me.Controller)
                    End If
                End If
            ElseIf _controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                If (AVBoardDetected = True) Then
                    ' Condor SSi
                    If (ProBoardDetected = True) Then
                        _ios = IO.IOs.CreateIOsProCondor(SoftwareVersion, SoftwareApp, Me.Controller)
                    Else
                        _ios = IO.IOs.CreateIOsBasicCondor(SoftwareVersion, SoftwareApp, Me.Controller)
                    End If
                Else
                    If (ProBoardDetected = True) Then
                        _ios = IO.IOs.CreateIOsPro(SoftwareVersion, SoftwareApp, Me.Controller)
                    Else
                        _ios = IO.IOs.CreateIOsBasic(SoftwareVersion, SoftwareApp, Me.Controller)
                    End If
                End If
            Else
                _ios = IO.IOs.CreateIOsWpc2030(Me.Controller)
            End If


        Catch ex As BrileLin.Driver.Communication.Exception
            ' Communication errors pass through unwrapped; any other error is traced and rethrown
            ' as a Devices exception carrying only its message. In both cases the opened events
            ' below are not raised.
            Throw ex
        Catch ex As System.Exception
            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 5, ex)
            Throw New Vallerix.Cmm.Driver.Devices.Exception(ex.Message)
        End Try

        ' Reached only if the whole model was built; CommunicationOpened precedes
        ' ControllerContextChanged, and the context args use the values cached at the start.
        RaiseEvent CommunicationOpened(Me, New CommunicationOpenedEventArgs(e.Settings, _controller.CpuType))
        RaiseEvent ControllerContextChanged(Me, New ControllerContextEventArgs(ctx_advanceduser, ctx_usertype, ctx_proboarddetected, ctx_avboarddetected, ctx_blboarddetected, ctx_optboarddetected, ctx_typenumber, ctx_pmacSwVersion, ctx_pmacSwDate, _controller.CpuType, ctx_pmacSwApp))
    End Sub

    Protected Overrides Sub Service_OnCommunicationOpening(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As Vallerix.BrileLin.Driver.Communication.SettingsEventArgs)
        ' Forwards the connection settings before the link is open, with this service as sender.
        RaiseEvent CommunicationOpening(Me, New CommunicationOpeningEventArgs(e.Settings))
    End Sub

    Protected Overrides Sub Service_OnCommunicationClosed(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As EventArgs)
        Try
            ' Dropping these references makes the matching properties return Nothing until the
            ' next open; _ios, the controller, probe head and hand terminal fields are kept.
            _options = Nothing
            _modes = Nothing
            _motors = Nothing
            _tBus = Nothing
            _leds = Nothing
            If Not _axes Is Nothing Then
                ' Axes is cleared before its reference is released, unlike the other collections.
                _axes.Clear()
                _axes = Nothing
            End If

        Catch ex As BrileLin.Driver.Communication.Exception
            ' Same error handling as on open, traced with id 2007.
            Throw ex
        Catch ex As System.Exception
            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 7, ex)
            Throw New Vallerix.Cmm.Driver.Devices.Exception(ex.Message)
        End Try
        ' Raised only when clearing succeeded, passing the caller's EventArgs through unchanged.
        RaiseEvent CommunicationClosed(Me, e)
    End Sub

    Private Sub ph_CommunicationOpened(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As EventArgs)
        ' Relays the probe head event with this service as sender.
        RaiseEvent PHCommunicationOpened(Me, e)
    End Sub

    Private Sub ph_CommunicationClosed(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As EventArgs)
        RaiseEvent PHCommunicationClosed(Me, e)
    End Sub

    Private Sub ht_CommunicationOpened(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As EventArgs)
        ' Relays the hand terminal event with this service as sender.
        RaiseEvent HTCommunicationOpened(Me, e)
    End Sub

    Private Sub ht_CommunicationClosed(ByVal sender As Vallerix.BrileLin.Driver.Communication.IDevice, ByVal e As EventArgs)
        RaiseEvent HTCommunicationClosed(Me, e)
    End Sub

#End Region

    Public ReadOnly Property Controller() As BrileLin.Driver.Controller
        Get
            Return _controller
        End Get
    End Property

    Public ReadOnly Property ProbeHead() As BrileLin.Driver.ProbeHead
        Get
            Return _probehead
        End Get
    End Property

    Public ReadOnly Property HandTerminal() As BrileLin.Driver.HandTerminal
        Get
            Return _handterminal
        End Get
    End Property

    ''' <summary>
    ''' Nothing before the first open and after each close, like Modes, Motors, Axes, LEDs and TBus.
    ''' </summary>
    Public ReadOnly Property Options() As Options
        Get
            Return _options
        End Get
    End Property

    Public ReadOnly Property Modes() As Modes
        Get
            Return _modes
        End Get
    End Property

    Public ReadOnly Property Motors() As Motors
        Get
            Return _motors
        End Get
    End Property

    Public ReadOnly Property Axes() As Axes
        Get
            Return _axes
        End Get
    End Property

    ''' <summary>
    ''' Returns the set built on the last open; it is not cleared on close, so after closing it
    ''' still refers to the previous session.
    ''' </summary>
    Public ReadOnly Property IOs() As IIOs
        Get
            Return _ios
        End Get
    End Property

    ''' <summary>
    ''' Populated only on TURBO1 or higher with an AV board; otherwise the collection is empty while
    ''' open.
    ''' </summary>
    Public ReadOnly Property LEDs() As LEDs
        Get
            Return _leds
        End Get
    End Property

    ''' <summary>
    ''' Holds sensors only on TURBO1 or higher CPUs; otherwise it is empty while open.
    ''' </summary>
    Public ReadOnly Property TBus() As ITBus
        Get
            Return _tBus
        End Get
    End Property

End Class
