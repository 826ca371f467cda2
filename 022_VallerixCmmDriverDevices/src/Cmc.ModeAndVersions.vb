' Drives the motion controller's operating mode and reads its identity and firmware versions, all
' through Controller queries and assignments on numbered controller variables. Mode changes start
' in the Mode setter, which splits the requested value and picks a sequence of M949 commands. It
' hands each command to SetMode, which waits for M949 to read zero, sends the command, and may
' poll a variable until it reports the expected value, all bounded by ModeChangeTimeout. Override
' and ProbeChanging reuse SetMode the same way. Most identity and version getters share the ctx_
' cached fields: with ctx_updateforced set they query the controller and set ctx_changed on a
' mismatch without updating the cache, otherwise they return the cached value.
Imports System.Globalization
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Driver
Imports System.Threading
Imports System.Threading.Thread
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Services

Partial Public Class Cmc
    Inherits Vallerix.Services.Service
    'cmm
    'cmc

    Public Property Mode() As CmcModes
        Get
            ' Reads the current mode from M892 as a Double and converts it to CmcModes; every read
            ' is a fresh controller query, including the setter's own read of Me.Mode.
            Dim cmd As Double
            cmd = Controller.SendQuery("M892")
            Return CType(cmd, CmcModes)
        End Get
        Set(ByVal value As CmcModes)
            Dim currentModeNumber As Integer
            Dim currentMode As CmcModes
            Dim settingModeNumber As Integer
            Dim settingMode As CmcModes
            Dim m945 As Integer
            ' The requested value carries two parts: the low 16 bits are the mode itself, and the
            ' high bits become the value SetMode writes to M945 on the same line as the command.
            ' For example, (3 << 16) Or m splits into settingMode m and m945 3, and the sent text
            ' starts with "M945=3M949=".
            settingMode = CType(value And &HFFFFI, CmcModes)
            m945 = value >> 16
            ' The current mode is read once before anything is sent, so the preparatory steps
            ' below are chosen from the state at entry.
            currentMode = Me.Mode
            ' Most motion targets follow one pattern. From Emergency they first send M949=2 and
            ' wait for M892 to read 1. From any of the seven CNC-style modes they first send a
            ' bare M949=10, even when the target equals the current mode, as in CNC to CNC. They
            ' then send the target command and wait until M892 equals the low 16-bit mode.
            Select Case settingMode
                ' Emergency and Joystick skip the leave-Emergency step; they only stop a running
                ' CNC-style mode before sending their own command.
                Case CmcModes.Emergency
                    Select Case currentMode
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=1", "M892", settingMode, m945)
                Case CmcModes.Joystick
                    Select Case currentMode
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=2", "M892", settingMode, m945)
                Case CmcModes.CNC
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=5", "M892", settingMode, m945)
                Case CmcModes.Home
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=6", "M892", settingMode, m945)
                Case CmcModes.Stepping
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=14", "M892", settingMode, m945)
                Case CmcModes.Milling
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=15", "M892", settingMode, m945)
                Case CmcModes.Manual
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=9", "M892", settingMode, m945)
                ' UserStop sends only M949=10 and does not wait for M892 to change; the high bits
                ' of the value are not used, so M945 is written as 0.
                Case CmcModes.UserStop
                    SetMode("M949=10")
                Case CmcModes.Scan
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=16", "M892", settingMode, m945)
                Case CmcModes.CalibrationProbe
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    ' CalibrationProbe still performs the preparatory steps but, unlike the other
                    ' motion targets, passes no trigger variable, so it returns as soon as the
                    ' command has been sent.
                    SetMode("M949=17", , , m945)
                ' HomeProbe, ResetPHS, HomePHS, CalibrationMatrix and both rotary brake commands
                ' send their command with the m945 prefix and no trigger, so the setter never
                ' confirms the resulting mode for them.
                Case CmcModes.HomeProbe
                    SetMode("M949=18", , , m945)
                Case CmcModes.ScanRotary
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=19", "M892", settingMode, m945)
                Case CmcModes.ResetPHS
                    SetMode("M949=20", , , m945)
                ' CNCPHS and JoystickPHS wait for M892 to reach the mode but, unlike the other
                ' motion targets, send no preparatory stop or leave-Emergency command.
                Case CmcModes.CNCPHS
                    SetMode("M949=21", "M892", settingMode, m945)
                Case CmcModes.HomePHS
                    SetMode("M949=22", , , m945)
                Case CmcModes.JoystickPHS
                    SetMode("M949=23", "M892", settingMode, m945)
                Case CmcModes.CNCOptical
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=40", "M892", settingMode, m945)
                Case CmcModes.CNCImage
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=41", "M892", settingMode, m945)
                Case CmcModes.JoystickOptical
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=42", "M892", settingMode, m945)
                Case CmcModes.HomeOptical
                    Select Case currentMode
                        Case CmcModes.Emergency
                            SetMode("M949=2", "M892", 1)
                        Case CmcModes.CNC, CmcModes.Milling, CmcModes.Scan, CmcModes.CalibrationProbe, CmcModes.ScanRotary, CmcModes.CNCOptical, CmcModes.CNCImage
                            SetMode("M949=10")
                    End Select
                    SetMode("M949=45", "M892", settingMode, m945)
                Case CmcModes.CalibrationMatrix
                    SetMode("M949=59", , , m945)
                Case CmcModes.RotaryBrakeOpen
                    SetMode("M949=30", , , m945)
                Case CmcModes.RotaryBrakeClose
                    SetMode("M949=31", , , m945)
                ' The spindle commands ignore the high bits of the value: SetMode is called
                ' without m945, so M945 is written as 0, and no trigger is awaited.
                Case CmcModes.EnableSpindle
                    SetMode("M949=11")
                Case CmcModes.DisableSpindle
                    SetMode("M949=12")
                ' Any other mode is passed through as an M949 command built from the mode value
                ' itself, with the m945 prefix and without waiting for a result.
                Case Else
                    SetMode("M949=" & CStr(settingMode), , , m945)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Issues one controller command in two phases, both timed by a single Stopwatch against the
    ''' mode-change timeout in milliseconds. It polls M949 about every millisecond until it reads 0,
    ''' then sends M945 followed directly by cmd as one line. A triggerVariable of Nothing compares
    ''' equal to "" in VB, so the default returns right after sending. Otherwise the stopwatch
    ''' restarts for the trigger wait, so the total wait can reach about twice the timeout.
    ''' </summary>
    Private Sub SetMode(ByVal cmd As String, Optional ByVal triggerVariable As String = Nothing, Optional ByVal triggerValue As Integer = 0, Optional ByVal m945 As Integer = 0)
        Dim cmcError As CmcErrors
        Dim M949 As Double
        Dim startTime As System.Diagnostics.Stopwatch
        Dim timeout As Long
        ' The Double timeout is converted to Long once here, so fractional milliseconds are
        ' rounded away and a later change to ModeChangeTimeout does not affect a call already
        ' running.
        timeout = mModeChangeTimeout

        startTime = New Stopwatch
        startTime.Start()
        Do
            M949 = Controller.SendQuery("M949")
            ' M949 reading 0 is taken as ready for a new command; any other value sleeps 1 ms and
            ' retries until the outer timeout expires.
            If M949 = 0 Then
                ' No separator is inserted between the M945 assignment and cmd, so m945 0 and cmd
                ' "M949=5" send "M945=0M949=5".
                Controller.Send("M945=" & CStr(m945) & cmd)
                If Not triggerVariable = "" Then
                    startTime.Reset()
                    startTime.Start()
                    Do
                        Thread.Sleep(1)
                        M949 = Controller.SendQuery(triggerVariable)
                        ' The error register is consulted only after the trigger has failed to
                        ' match for more than 500 ms, so an error raised earlier is not seen until
                        ' then. cmcError starts at 0 and becomes nonzero only from this read.
                        If Not M949 = triggerValue And startTime.ElapsedMilliseconds > 500 Then
                            cmcError = Me.ErrorNumber
                        End If
                    Loop Until M949 = triggerValue Or startTime.ElapsedMilliseconds > timeout Or cmcError > 0
                    startTime.Stop()
                    ' A match takes precedence over an error or timeout detected in the same pass,
                    ' because the trigger value is checked first.
                    If M949 = triggerValue Then
                        Return
                    Else
                        ' A nonzero error number produces an exception naming it via GetErrorName;
                        ' otherwise the loop ended by timeout. Both messages include the command,
                        ' the expected trigger value and the elapsed time.
                        If cmcError > 0 Then
                            Throw New Exception("Error changing mode." & vbCrLf & "Error: " & CStr(cmcError) & " " & GetErrorName(cmcError) & vbCrLf & "Command: " & cmd & vbCrLf & "Expected: " & triggerVariable & "=" & triggerValue & vbCrLf & "Time elapsed: " & startTime.ElapsedMilliseconds & " ms")
                        Else
                            Throw New Exception("Timeout changing mode." & vbCrLf & "Command: " & cmd & vbCrLf & "Expected: " & triggerVariable & "=" & triggerValue & vbCrLf & "Time elapsed: " & startTime.ElapsedMilliseconds & " ms")
                        End If
                    End If
                Else
                    Return
                End If
            Else
                Thread.Sleep(1)
            End If
        Loop Until startTime.ElapsedMilliseconds > timeout
        startTime.Stop()
        ' Reached only when M949 never read 0 within the timeout; the message reports the last
        ' value read.
        Throw New Exception("Timeout controller not ready to change mode." & vbCrLf & "Command: " & cmd & vbCrLf & "Expected: M949=0" & vbCrLf & "Actual value: M949=" & Val(M949) & vbCrLf & "Time elapsed: " & startTime.ElapsedMilliseconds & " ms")
    End Sub

    ''' <summary>
    ''' Timeout in milliseconds for both the ready wait and the trigger wait in SetMode, since both
    ''' compare it with Stopwatch.ElapsedMilliseconds.
    ''' </summary>
    Public Property ModeChangeTimeout() As Double
        Get
            Return (mModeChangeTimeout)
        End Get
        Set(ByVal value As Double)
            mModeChangeTimeout = (value)
        End Set
    End Property
    Public Property Override() As Boolean
        Get
            ' Override counts as active only when M914 reads exactly 1; any other value counts as
            ' inactive.
            If Controller.SendQuery("M914") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Enabling goes through Emergency mode first, then sends M949=3 and waits for M914 to
            ' read 1, so it throws if override does not engage within the timeout.
            If value Then
                Me.Mode = CmcModes.Emergency
                SetMode("M949=3", "M914", 1, 0)
            Else
                ' Disabling acts only when override is currently active, and does so by switching
                ' to Joystick mode rather than writing M914; when override is already off, nothing
                ' is sent.
                If Me.Override Then
                    Me.Mode = CmcModes.Joystick
                End If
            End If
        End Set
    End Property

    Public Property ProbeChangeDetected() As Boolean
        Get
            ' P788 is read as a flag where 1 means set, and the setter writes 1 or 0 directly
            ' without the mode-change handshake.
            If Controller.SendQuery("P788") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Controller.SendAssignment("P788", 1)
            Else
                Controller.SendAssignment("P788", 0)
            End If
        End Set
    End Property
    Public Property ProbeChanging() As Boolean
        Get
            ' M851 reading 1 means a probe change is in progress. The setter starts or ends it
            ' with M949=7 or M949=8 through SetMode, waiting until M851 reports 1 or 0
            ' respectively.
            If Controller.SendQuery("M851") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SetMode("M949=7", "M851", 1, 0)
            Else
                SetMode("M949=8", "M851", 0, 0)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read from M936 on every access; SetMode treats any value above 0 as a failed mode change.
    ''' </summary>
    Public ReadOnly Property ErrorNumber() As CmcErrors
        Get
            Return CType(Controller.SendQuery("M936"), CmcErrors)
        End Get
    End Property
    Private ReadOnly Property MoveActive() As Boolean
        Get
            ' True only when M950 reads exactly 1.
            If Controller.SendQuery("M950") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Private ReadOnly Property MovesBufferFull() As Boolean
        Get
            ' The sense is inverted: the buffer counts as full when M955 reads 0, and any nonzero
            ' value returns False.
            If Controller.SendQuery("M955") = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    Public Property UserType() As Int16
        Get
            Dim val As Int16
            ' With ctx_updateforced set, the getter reads P1021 live and only sets ctx_changed
            ' when it differs from ctx_usertype, without storing the new value. Otherwise it
            ' returns the cache without a controller query.
            If ctx_updateforced Then
                val = Controller.SendQueryInt("P1021")
                If Not val = ctx_usertype Then
                    ctx_changed = True
                End If
                Return val
            Else
                Return ctx_usertype
            End If
        End Get
        Set(ByVal value As Int16)
            ' The value is always written to the controller, but the cache is updated and
            ' ControllerContextChanged raised only when it differs from ctx_usertype. The event
            ' carries the cached context fields plus the live Controller.CpuType.
            Controller.SendAssignment("P1021", value)
            If Not value = ctx_usertype Then
                ctx_usertype = value
                RaiseEvent ControllerContextChanged(Me, New Vallerix.Services.ControllerContextEventArgs(ctx_advanceduser, ctx_usertype, ctx_proboarddetected, ctx_avboarddetected, ctx_blboarddetected, ctx_optboarddetected, ctx_typenumber, ctx_pmacSwVersion, ctx_pmacSwDate, Controller.CpuType, ctx_pmacSwApp))
            End If
        End Set
    End Property

    Public ReadOnly Property ProBoardDetected() As Boolean
        Get
            Dim dummy As Double
            Dim val As Boolean
            If ctx_updateforced Then
                ' Board detection applies only to CPU types ordered at or above TURBO1 in
                ' PmacTypes; older types always report no board.
                If Controller.CpuType >= PmacTypes.TURBO1 Then
                    dummy = Controller.SendQuery("M1044")
                    ' The sense of M1044 is inverted: 1 means the board is absent, and any other
                    ' value means present.
                    If dummy = 1 Then
                        val = False
                    Else
                        val = True
                    End If
                Else
                    val = False
                End If
                If Not val = ctx_proboarddetected Then
                    ctx_changed = True
                End If
                Return val
            Else
                Return ctx_proboarddetected
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as ProBoardDetected, but P1770 is read directly: any nonzero value means
    ''' detected.
    ''' </summary>
    Public ReadOnly Property AVBoardDetected() As Boolean
        Get
            Dim dummy As Double
            Dim val As Boolean
            If ctx_updateforced Then
                If Controller.CpuType >= PmacTypes.TURBO1 Then
                    dummy = Controller.SendQuery("P1770")
                    If dummy = 0 Then
                        val = False
                    Else
                        val = True
                    End If
                Else
                    val = False
                End If
                If Not val = ctx_avboarddetected Then
                    ctx_changed = True
                End If
                Return val
            Else
                Return ctx_avboarddetected
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern, reading P1772, where any nonzero value means detected.
    ''' </summary>
    Public ReadOnly Property BLBoardDetected() As Boolean
        Get
            Dim dummy As Double
            Dim val As Boolean
            If ctx_updateforced Then
                If Controller.CpuType >= PmacTypes.TURBO1 Then
                    dummy = Controller.SendQuery("P1772")
                    If dummy = 0 Then
                        val = False
                    Else
                        val = True
                    End If
                Else
                    val = False
                End If
                If Not val = ctx_blboarddetected Then
                    ctx_changed = True
                End If
                Return val
            Else
                Return ctx_blboarddetected
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern, reading P1201, where any nonzero value means detected.
    ''' </summary>
    Public ReadOnly Property OPTBoardDetected() As Boolean
        Get
            Dim dummy As Double
            Dim val As Boolean
            If ctx_updateforced Then
                If Controller.CpuType >= PmacTypes.TURBO1 Then
                    dummy = Controller.SendQuery("P1201")
                    If dummy = 0 Then
                        val = False
                    Else
                        val = True
                    End If
                Else
                    val = False
                End If
                If Not val = ctx_optboarddetected Then
                    ctx_changed = True
                End If
                Return val
            Else
                Return ctx_optboarddetected
            End If
        End Get
    End Property
    Public ReadOnly Property TypeNumber() As CmcTypes
        Get
            Dim cmd As CmcTypes
            If ctx_updateforced Then
                ' P1020 is cast straight to CmcTypes; as with the other context getters, a
                ' mismatch with ctx_typenumber only sets ctx_changed.
                cmd = CType(Controller.SendQuery("P1020"), CmcTypes)
                If Not cmd = ctx_typenumber Then
                    ctx_changed = True
                End If
                Return cmd
            Else
                Return ctx_typenumber
            End If
        End Get
    End Property
    Public ReadOnly Property SoftwareApp() As AppTypes
        Get
            ' Derived from SoftwareVersion by range rather than read from the controller, and,
            ' unlike the other getters, it always overwrites ctx_pmacSwApp. For example, 45.2 and
            ' 72.0 map to Cmc, 65.0 to Smc, 80.5 to Sfc, 81.3 to Spice, and 55.0 or 90.0 to Tbd.
            Dim SoftwareVersion As Double
            SoftwareVersion = Me.SoftwareVersion
            If SoftwareVersion < 40 Or (SoftwareVersion >= 60 And SoftwareVersion < 70) Then
                ctx_pmacSwApp = AppTypes.Smc
            ElseIf (SoftwareVersion >= 40 And SoftwareVersion < 50) Or (SoftwareVersion >= 70 And SoftwareVersion < 80) Then
                ctx_pmacSwApp = AppTypes.Cmc
            ElseIf SoftwareVersion >= 80 And SoftwareVersion < 81 Then
                ctx_pmacSwApp = AppTypes.Sfc
            ElseIf SoftwareVersion >= 81 And SoftwareVersion < 82 Then
                ctx_pmacSwApp = AppTypes.Spice
            ElseIf (SoftwareVersion >= 50 And SoftwareVersion < 60) Or SoftwareVersion >= 82 Then
                ctx_pmacSwApp = AppTypes.Tbd
            Else
                ' Every real version falls into one of the ranges above, so this branch is reached
                ' only when all comparisons fail, such as for a NaN reading.
                ctx_pmacSwApp = AppTypes.Undefined
            End If
            Return ctx_pmacSwApp
        End Get
    End Property

    Public ReadOnly Property SoftwareVersion() As Double
        Get
            Dim cmd As Double
            If ctx_updateforced Then
                ' GetSoftwareVersionDate shows this value with seven decimals on TURBO1-and-later
                ' and PPMAC types and with four on older types.
                cmd = Controller.SendQuery("P1022") 'SoftwareVersion:F4
                If Not cmd = ctx_pmacSwVersion Then
                    ctx_changed = True
                End If
                Return cmd
            Else
                Return ctx_pmacSwVersion
            End If
        End Get
    End Property
    Public ReadOnly Property SoftwareDate() As Double
        Get
            Dim cmd As Double
            If ctx_updateforced Then
                cmd = Controller.SendQuery("P1023") 'SoftwareDate:F4
                If Not cmd = ctx_pmacSwDate Then
                    ctx_changed = True
                End If
                Return cmd
            Else
                Return ctx_pmacSwDate
            End If
        End Get
    End Property
    Public ReadOnly Property SoftwareSvn() As Double
        Get
            Dim cmd As Double
            If ctx_updateforced Then
                ' Only PPMAC controllers supply a value, from M1990; other types report 0, which
                ' is still compared against the cache like any reading.
                If Controller.CpuType = PmacTypes.PPMAC Then
                    cmd = Controller.SendQuery("M1990")
                Else
                    cmd = 0
                End If
                If Not cmd = ctx_pmacSwSvn Then
                    ctx_changed = True
                End If
                Return cmd
            Else
                Return ctx_pmacSwSvn
            End If
        End Get
    End Property

    Public ReadOnly Property SoftwareVersionNios() As NiosVersion
        Get
            Dim cmd As NiosVersion
            Dim g As Double
            Dim k As Double
            If ctx_updateforced Then
                If Controller.CpuType = PmacTypes.PPMAC Then
                    ' On PPMAC the first part is a 16-bit field read from I/O address $E00028 with
                    ' the second part fixed at 0. TURBO1-and-later types use an RX query of
                    ' $060FF1, and older types get (0, 0).
                    g = Controller.SendQuery("u.io:$E00028.0.16")
                    k = 0
                    cmd = New NiosVersion(g, k)
                Else
                    If Controller.CpuType >= PmacTypes.TURBO1 Then
                        cmd = New NiosVersion(Controller.SendQuery("RX:$060FF1"), 0)
                    Else
                        cmd = New NiosVersion(0, 0)
                    End If
                End If
                If cmd <> ctx_niosSwVersion Then
                    ctx_changed = True
                End If
                Return cmd

            Else
                Return ctx_niosSwVersion
            End If
        End Get
    End Property


    Public ReadOnly Property SoftwareVersionApp() As NiosVersion
        Get
            Dim cmd As NiosVersion
            Dim g As Double
            Dim k As Double
            If ctx_updateforced Then
                If Controller.CpuType = PmacTypes.PPMAC Then
                    ' Both parts come from M1995 and M1997 on PPMAC only; every other type yields
                    ' (0, 0).
                    g = Controller.SendQuery("M1995")
                    k = Controller.SendQuery("M1997")
                    cmd = New NiosVersion(g, k)
                Else
                    cmd = New NiosVersion(0, 0)
                End If
                If cmd <> ctx_appSwVersion Then
                    ctx_changed = True
                End If
                Return cmd

            Else
                Return ctx_appSwVersion
            End If
        End Get
    End Property

    Public ReadOnly Property SoftwareVersionNiosCompileDateTime() As String
        Get
            Dim val As Integer
            Dim combo As Long
            Dim cmd As String
            If ctx_updateforced Then
                ' Only non-PPMAC types at or above TURBO1 supply a packed timestamp, read with RL
                ' from $0600D1; PPMAC and older types get 0 and return an empty string.
                If Controller.CpuType = PmacTypes.PPMAC Then
                    combo = 0
                ElseIf Controller.CpuType >= PmacTypes.TURBO1 Then
                    combo = Controller.SendQuery("RL:$0600D1")
                Else
                    combo = 0
                End If

                ' A zero or negative reading means no timestamp and yields an empty string.
                If combo > 0 Then
                    Dim year, month, day, hour, minute As Integer
                    ' Rebuilds a packed value: bits 0-15 of combo are kept, bits 16-23 are
                    ' dropped, and bits 24 and up move down by 8 into bits 16 and up.
                    val = CType((combo And 65535L), Integer)
                    val = val + CType(((combo >> 8) And -65536L), Integer)
                    If val > 0 Then
                        ' Year sits in bits 20 and up, month in bits 16-19, day in bits 11-15,
                        ' hour in bits 6-10 and minute in bits 0-5; each step shifts out one field
                        ' and subtracts it. For example, val 3418503 decodes to year 3, month 4,
                        ' day 5, hour 6 and minute 7, formatted as "0003.0405 06:07".
                        year = val >> 20
                        val = val - (year << 20)
                        month = val >> 16
                        val = val - (month << 16)
                        day = val >> 11
                        val = val - (day << 11)
                        hour = val >> 6
                        val = val - (hour << 6)
                        minute = val
                        cmd = year.ToString("0000") + "." + month.ToString("00") + day.ToString("00") + " " + hour.ToString("00") + ":" + minute.ToString("00")
                    End If
                Else
                    cmd = ""
                End If
                If Not cmd = ctx_niosSwVersionCompileDateTime Then
                    ctx_changed = True
                End If
                Return cmd

            Else
                Return ctx_niosSwVersionCompileDateTime
            End If
        End Get
    End Property


    Public ReadOnly Property SoftwareVersionFPGA() As FpgaVersion
        Get
            Dim cmd As FpgaVersion
            Dim g As Double
            Dim k As Double
            If ctx_updateforced Then
                If Controller.CpuType = PmacTypes.PPMAC Then
                    ' On PPMAC the two parts are 32-bit reads from I/O addresses $E00000 and
                    ' $E00008; other types report (0, 0).
                    g = Controller.SendQuery("u.io:$E00000.0.32")
                    k = Controller.SendQuery("u.io:$E00008.0.32")
                    cmd = New FpgaVersion(g, k)
                Else
                    cmd = New FpgaVersion(0, 0)
                End If
                If Not cmd = ctx_fpgaSwVersion Then
                    ctx_changed = True
                End If
                Return cmd
            Else
                Return ctx_fpgaSwVersion
            End If
        End Get
    End Property

    Public ReadOnly Property SoftwareVersionFPGACompileDateTime() As String
        Get
            Dim val As Integer
            Dim combo As Long
            Dim cmd As String
            If ctx_updateforced Then
                If Controller.CpuType = PmacTypes.PPMAC Then
                    ' Only PPMAC controllers supply this timestamp, as one 32-bit read from
                    ' $E00004, decoded with the same field layout as the Nios compile time.
                    combo = Controller.SendQuery("u.io:$E00004.0.32")
                Else
                    combo = 0
                End If

                If combo > 0 Then
                    Dim year, month, day, hour, minute As Integer
                    val = CType((combo And 65535L), Integer)
                    val = val + CType(((combo >> 8) And -65536L), Integer)
                    If val > 0 Then
                        year = val >> 20
                        val = val - (year << 20)
                        month = val >> 16
                        val = val - (month << 16)
                        day = val >> 11
                        val = val - (day << 11)
                        hour = val >> 6
                        val = val - (hour << 6)
                        minute = val
                        cmd = year.ToString("0000") + "." + month.ToString("00") + day.ToString("00") + " " + hour.ToString("00") + ":" + minute.ToString("00")
                    End If
                Else
                    cmd = ""
                End If
                If Not cmd = ctx_fpgaSwVersionCompileDateTime Then
                    ctx_changed = True
                End If
                Return cmd

            Else
                Return ctx_fpgaSwVersionCompileDateTime
            End If
        End Get
    End Property

    Public Function GetSoftwareVersionDate() As String
        ' A version of 0 is treated as no firmware and returns "None".
        If SoftwareVersion = 0 Then
            Return "None"
        ElseIf Controller.CpuType = PmacTypes.PPMAC Then
            ' The invariant culture makes the decimal point always a period, and the PPMAC form
            ' adds the Svn number in parentheses after the version. With ctx_updateforced set,
            ' each property access here is a separate controller query, and SoftwareApp reads the
            ' version again itself.
            Return String.Format(NumberFormatInfo.InvariantInfo, "V {0:F7} ({2}) {1:F4} {3}", SoftwareVersion, SoftwareDate, SoftwareSvn, System.Enum.GetName(GetType(AppTypes), SoftwareApp))
        ElseIf Controller.CpuType >= PmacTypes.TURBO1 Then
            ' For example, version 45.1234567 and date 12.34 produce "V 45.1234567 12.3400 Cmc".
            Return String.Format(NumberFormatInfo.InvariantInfo, "V {0:F7} {1:F4} {2}", SoftwareVersion, SoftwareDate, System.Enum.GetName(GetType(AppTypes), SoftwareApp))
        Else
            ' Types below TURBO1 show the version with only four decimals.
            Return String.Format(NumberFormatInfo.InvariantInfo, "V {0:F4} {1:F4} {2}", SoftwareVersion, SoftwareDate, System.Enum.GetName(GetType(AppTypes), SoftwareApp))
        End If
    End Function

End Class
