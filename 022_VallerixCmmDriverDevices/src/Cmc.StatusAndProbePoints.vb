' Reads the controller's status words, positions, probe points and following-error units by
' sending batches of variable queries and decoding the returned numbers into ByRef outputs or
' ProbePoint objects. The branch taken depends on SoftwareVersion, Controller.CpuType and the
' lazily read dprGetQueueEnabled and dprPutQueueEnabled flags, and each branch asks for a
' differently ordered list whose indexes must match the reads that follow.
' InitializationProbePointBuffer must run before probe points are read, because it loads the ring
' buffer geometry (ppb_Start_Address, ppb_Length, ppb_PP_Size) and the fast-queue flag.
' GetProbePoints then takes the DPRAM path through GetProbePointsFast, or pulls a single point
' with GetFirstProbePoint and reads the ring buffer with RL commands. GetStatus and GetXtdStatus
' share the same status-word bit decoding.
Imports System.ComponentModel

Imports Vallerix.BrileLin.Driver
Imports Vallerix.BrileLin.Driver.Devices

Imports Vallerix.Cmm.Driver.Devices.v400
Imports Vallerix.Cmm.Driver.Interface.v400

Imports Vallerix.Services
Imports Vallerix.Diagnostics
Imports Vallerix.Diagnostics.Trace

#If COMVISIBLE Then
Imports System.Runtime.InteropServices
Imports System.Diagnostics
#End If

Partial Public Class Cmc
    Inherits Service


    ''' <summary>
    ''' Provides information about the composite status of the device.
    ''' </summary>
    ''' <param name="moveActive">Denotes whether a move is currently being executed, or that the buffer is loading up.</param>
    ''' <param name="probePointReady">Denotes that a probe point(s) exist in the probe point buffer.</param>
    ''' <param name="probeDeflected">Denotes whether the probe has been deflected.</param>
    ''' <param name="movesBufferFull">Denotes whether the move buffer is full or not.</param>
    ''' <param name="errorFlag">Denotes that an error has occurred.</param>
    ''' <param name="homeFlag">Denotes that the machine is in the home position.</param>
    ''' <param name="homePhsFlag">Denotes that the encoders are phased with the home value.</param>
    ''' <param name="endOfSequence">Denotes that the CMC is in the end of sequence state.</param>
    ''' <param name="mode">Indicates the current mode that the CMC is in.</param>
    ''' <param name="phase">Indicates the current routine phase that the CMC is executing.</param>
    ''' <param name="x">Returns the current Machine Coordinate System x position.</param>
    ''' <param name="y">Returns the current Machine Coordinate System y position.</param>
    ''' <param name="z">Returns the current Machine Coordinate System z position.</param>
    ''' <param name="r">Returns the current Machine Coordinate System rotary position.</param>
    ''' <param name="d">Returns the current Machine Coordinate System d position.</param>
    ''' <param name="e">Returns the current Machine Coordinate System e position.</param>
    ''' <param name="i">Returns the current Layer I following error value (x).</param>
    ''' <param name="j">Returns the current Layer J following error value (y).</param>
    ''' <param name="k">Returns the current Layer K following error value (z).</param>
    Public Sub GetStatus(Optional ByRef moveActive As Boolean = False, Optional ByRef probePointReady As Boolean = False, Optional ByRef probeDeflected As Boolean = False, Optional ByRef movesBufferFull As Boolean = False, Optional ByRef errorFlag As Boolean = False, Optional ByRef homeFlag As Boolean = False, Optional ByRef homePhsFlag As Boolean = False, Optional ByRef endOfSequence As Boolean = False, _
    Optional ByRef mode As CmcModes = CmcModes.Emergency, Optional ByRef phase As CmcPhases = CmcPhases.Progdeaktiv, Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef z As Double = 0, _
    Optional ByRef r As Double = 0, Optional ByRef d As Double = 0, Optional ByRef e As Double = 0, Optional ByRef i As Double = 0, Optional ByRef j As Double = 0, Optional ByRef k As Double = 0)

        Dim statusflag As Int32
        Dim rcpj As Int32
        Dim rcpa As Int32

        ' Above version 19 one batched query fills every output. Otherwise separate queries and
        ' other properties fill only some outputs, and the rest keep whatever the caller passed
        ' in.
        If SoftwareVersion > 19 Then

            Dim status() As String = Nothing
            Dim values() As Double
            Dim MoveActive_ As Int32
            Dim mpb_MPrcp As Double
            Dim rcpj_ As Double
            Dim v As Double
            Dim v1 As Double
            Dim vv As Double
            Dim vv1 As Double
            Dim r1 As Double
            Dim dr As Double
            Dim di As Double
            Dim dj As Double
            Dim probeX As Double
            Dim probeY As Double
            Dim probeZ As Double
            Dim ctagaus() As Double
            Dim mp() As Double
            Dim com() As Double

            ' When the fast get queue is on, M951 and P180..P182 are not requested, so rcpa stays
            ' 0 and readiness depends only on the P492 count.
            If SoftwareVersion >= 30.03 And Me.dprGetQueueEnabled = 1 Then
                values = Controller.SendQuery("M883", "P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "P492", "M355", "M356", "M357")
                statusflag = values(0)
                v = values(1)
                v1 = values(2)
                vv = values(3)
                vv1 = values(4)
                rcpj_ = values(5)
                r1 = values(6)
                dr = values(7)
                di = values(8)
                dj = values(9)
                mpb_MPrcp = values(10)
                i = values(11)
                j = values(12)
                k = values(13)
                ' The P492 value is floored before the readiness test, so 0.9 counts as no pending
                ' point while 1.0 counts as one.
                rcpj = System.Math.Floor(mpb_MPrcp)
                rcpa = 0
            Else
                ' The slower list adds M951 and P180..P182, which moves the last three values
                ' (M355..M357) to indexes 15 to 17.
                status = {"M883", "P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "P492", "M951", "P180", "P181", "P182", "M355", "M356", "M357"}
                values = Controller.SendQuery(status)
                statusflag = values(0)
                v = values(1)
                v1 = values(2)
                vv = values(3)
                vv1 = values(4)
                rcpj_ = values(5)
                r1 = values(6)
                dr = values(7)
                di = values(8)
                dj = values(9)
                mpb_MPrcp = values(10)
                MoveActive_ = values(11)
                probeX = values(12)
                probeY = values(13)
                probeZ = values(14)
                i = values(15)
                j = values(16)
                k = values(17)
                ' M951 counts toward readiness only when all three P180..P182 values are nonzero.
                ' If any of them is zero, rcpa is 0 whatever M951 holds.
                If probeX <> 0D And probeY <> 0D And probeZ <> 0D Then
                    rcpa = MoveActive_
                Else
                    rcpa = 0
                End If
                rcpj = System.Math.Floor(mpb_MPrcp)
            End If

            ' The low byte of the status word holds single-bit flags: 1 for move active, 4 for
            ' deflection, 8 for buffer space, 16 for error, 32 for home, 64 for home phased and
            ' 128 for end of sequence. Bit 2 is not read here.
            moveActive = ((statusflag And 1) = 1)

            ' Either source can mark a point ready. For example, with rcpa 0 and P492 = 2.0, rcpj
            ' is 2 and probePointReady is True.
            If rcpa + rcpj > 0 Then
                probePointReady = True
            Else
                probePointReady = False
            End If

            probeDeflected = ((statusflag And 4) = 4)
            ' The sense is inverted: a clear bit 8 reports the buffer as full and a set bit
            ' reports space.
            movesBufferFull = Not ((statusflag And 8) = 8)
            errorFlag = ((statusflag And 16) = 16)
            homeFlag = ((statusflag And 32) = 32)
            homePhsFlag = ((statusflag And 64) = 64)
            endOfSequence = ((statusflag And 128) = 128)
            ' The second byte is masked and reduced Mod 255. For a byte value b the result is
            ' b*256 Mod 255, which equals b when b is below 255. For example, statusflag 768 gives
            ' 768 Mod 255 = 3.
            mode = ((statusflag And 65280) Mod 255)
            ' The third byte is reduced the same way, by Mod 65535. For example, a field value of
            ' 2 gives 131072 Mod 65535 = 2.
            phase = ((statusflag And 16711680) Mod 65535)

            x = Val(v)
            y = Val(v1)
            z = Val(vv)
            r = Val(vv1)
            i = Val(i)
            j = Val(j)
            k = Val(k)
            ' vv and vv1 are reused here as the P360 and P1009 flags. Their earlier z and r values
            ' have already been copied out.
            vv = Val(rcpj_)
            vv1 = Val(r1)

            ' When P360 is exactly 1 the rotary value goes through ConvertFromRevs. Any other
            ' value leaves r as read.
            If vv = 1 Then
                Me.ConvertFromRevs(r)
            End If

            ' d and e are written only when P1009 is exactly 1. Otherwise the caller's values pass
            ' through unchanged.
            If vv1 = 1 Then
                d = Val(di)
                e = Val(dj)
            End If

            ' When _gecActive is set, x, y and z go through CAACompensate with com as input and mp
            ' as output. ReDim(3) gives four slots, and only the first three are used.
            If _gecActive = True Then
                ReDim ctagaus(9)

                ReDim mp(3)

                ReDim com(3)
                com(0) = x
                com(1) = y
                com(2) = z

                ' The compensated values replace the raw ones only on a zero return. Any other
                ' return keeps the uncompensated x, y and z.
                If (Me.Controller.Communication.Device.CAACompensate(com, mp, ctagaus) = 0) Then
                    x = mp(0)
                    y = mp(1)
                    z = mp(2)
                End If
            End If
        Else
            ' In the older path, x to k, homePhsFlag and endOfSequence are never assigned, and
            ' phase is always NotAvailable.
            moveActive = Me.MoveActive
            probePointReady = Me.ProbePointReady
            statusflag = Controller.SendQueryInt("M952")
            probeDeflected = ((statusflag And 1) = 1)
            movesBufferFull = Me.MovesBufferFull
            statusflag = Controller.SendQueryInt("M956")
            errorFlag = ((statusflag And 1) = 1)
            statusflag = Controller.SendQueryInt("M957")
            homeFlag = ((statusflag And 1) = 1)
            mode = Me.Mode
            phase = CmcPhases.NotAvailable
        End If
    End Sub

    ''' <summary>
    ''' Provides extended information about the composite status of the device.
    ''' </summary>
    Public Sub GetXtdStatus(Optional ByRef moveActive As Boolean = False, Optional ByRef probePointReady As Boolean = False, Optional ByRef probeDeflected As Boolean = False, Optional ByRef movesBufferFull As Boolean = False, Optional ByRef errorFlag As Boolean = False, Optional ByRef homeFlag As Boolean = False, Optional ByRef homePhsFlag As Boolean = False, Optional ByRef endOfSequence As Boolean = False, _
    Optional ByRef mode As CmcModes = CmcModes.Emergency, Optional ByRef phase As CmcPhases = CmcPhases.Progdeaktiv, Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef z As Double = 0, _
    Optional ByRef r As Double = 0, Optional ByRef d As Double = 0, Optional ByRef e As Double = 0, _
    Optional ByRef isOverrideActive As Boolean = False, Optional ByRef isProbeEnabled As Boolean = False, Optional ByRef isProbeChangeDetected As Boolean = False, Optional ByRef isProbeChangeInProgress As Boolean = False, Optional ByRef isServoPowerOn As Boolean = False, Optional ByRef isMovesBufferLocked As Boolean = False, Optional ByRef isEmergencyButtonPressed As Boolean = False, _
    Optional ByRef errorNumber As Integer = 0, Optional ByRef errorAxesBits As Integer = 0, Optional ByRef moveid As Integer = 0, Optional ByRef movesBufferCount As Integer = 0, Optional ByRef probePointsBufferCount As Integer = 0)

        ' InitializationMoveBuffer runs on every call before any query. mpb_MP_Size is read
        ' afterwards to turn the DPRAM byte count into moves.
        Me.InitializationMoveBuffer()

        Dim dprMoves As Int32
        Dim movesCount As Int32
        Dim rcpa As Int32
        Dim rcpj As Int32
        Dim statusflag As Int32

        If SoftwareVersion > 19 Then

            Dim values() As Double
            Dim vx As Double
            Dim vy As Double
            Dim vz As Double
            Dim vr As Double
            Dim revsFlag As Double
            Dim deFlag As Double
            Dim dr As Double
            Dim vd As Double
            Dim ve As Double
            Dim overrideValue As Double
            Dim probeEnabledValue As Double
            Dim probeChangeDetectedValue As Double
            Dim probeChangeInProgressValue As Double
            Dim servoValue As Double
            Dim bufferLockedValue As Double
            Dim emergencyValue As Double
            Dim errorValue As Double
            Dim errorAxesValue As Double
            Dim moveIdValue As Double
            Dim movesValue As Double
            Dim dprMovesValue As Double
            Dim probePointsValue As Double
            Dim probeReadyValue As Double
            Dim probeX As Double
            Dim probeY As Double
            Dim probeZ As Double

            ' PMAC2 and later CPUs use M1042 and M2586 in the list. Older CPUs use M975 and have
            ' no DPRAM move count, so their indexes shift by one after position 20.
            If Controller.CpuType >= PmacTypes.PMAC2 Then
                ' As in GetStatus, the fast queue path drops M951 and P180..P182, so only P492
                ' feeds the probe point count.
                If SoftwareVersion >= 30.03 And Me.dprGetQueueEnabled = 1 Then
                    values = Controller.SendQuery("M883", "P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "M914", "M916", "P788", "M851", "M1042", "P144", "M978", "M936", "M941", "M617", "P132", "M2586", "P492")
                    statusflag = values(0)
                    vx = values(1)
                    vy = values(2)
                    vz = values(3)
                    vr = values(4)
                    revsFlag = values(5)
                    deFlag = values(6)
                    dr = values(7)
                    vd = values(8)
                    ve = values(9)
                    overrideValue = values(10)
                    probeEnabledValue = values(11)
                    probeChangeDetectedValue = values(12)
                    probeChangeInProgressValue = values(13)
                    servoValue = values(14)
                    bufferLockedValue = values(15)
                    emergencyValue = values(16)
                    errorValue = values(17)
                    errorAxesValue = values(18)
                    moveIdValue = values(19)
                    movesValue = values(20)
                    dprMovesValue = values(21)
                    probePointsValue = values(22)
                    ' The DPRAM move count is used only when the put queue is on, and only with a
                    ' nonzero mpb_MP_Size, which avoids dividing by zero. For example, 300 / 20
                    ' gives 15 moves. The Double result is rounded when stored in an Int32, so 50
                    ' / 20 = 2.5 becomes 2.
                    If Me.dprPutQueueEnabled = 1 Then
                        movesCount = movesValue
                        If Me.mpb_MP_Size <> 0 Then
                            dprMoves = dprMovesValue / Me.mpb_MP_Size
                        Else
                            dprMoves = 0
                        End If
                    Else
                        movesCount = movesValue
                        dprMoves = 0
                    End If
                    rcpj = probePointsValue
                    rcpa = 0
                Else
                    ' The full list appends M951 and P180..P182 at indexes 23 to 26 for the
                    ' probe-ready check below.
                    values = Controller.SendQuery("M883", "P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "M914", "M916", "P788", "M851", "M1042", "P144", "M978", "M936", "M941", "M617", "P132", "M2586", "P492", "M951", "P180", "P181", "P182")
                    statusflag = values(0)
                    vx = values(1)
                    vy = values(2)
                    vz = values(3)
                    vr = values(4)
                    revsFlag = values(5)
                    deFlag = values(6)
                    dr = values(7)
                    vd = values(8)
                    ve = values(9)
                    overrideValue = values(10)
                    probeEnabledValue = values(11)
                    probeChangeDetectedValue = values(12)
                    probeChangeInProgressValue = values(13)
                    servoValue = values(14)
                    bufferLockedValue = values(15)
                    emergencyValue = values(16)
                    errorValue = values(17)
                    errorAxesValue = values(18)
                    moveIdValue = values(19)
                    movesValue = values(20)
                    dprMovesValue = values(21)
                    probePointsValue = values(22)
                    probeReadyValue = values(23)
                    probeX = values(24)
                    probeY = values(25)
                    probeZ = values(26)
                    If Me.dprPutQueueEnabled = 1 Then
                        movesCount = movesValue
                        If Me.mpb_MP_Size <> 0 Then
                            dprMoves = dprMovesValue / Me.mpb_MP_Size
                        Else
                            dprMoves = 0
                        End If
                    Else
                        movesCount = movesValue
                        dprMoves = 0
                    End If
                    ' The single pending point in M951 counts only when all three P180..P182
                    ' values are nonzero, matching the rule in GetStatus.
                    If probeX <> 0 And probeY <> 0 And probeZ <> 0 Then
                        rcpa = probeReadyValue
                    Else
                        rcpa = 0
                    End If
                    rcpj = probePointsValue
                End If

                ' On PMAC2 and later, servo power reads as on when the value is 0. The older-CPU
                ' branch below uses the opposite sense.
                If servoValue = 0 Then
                    isServoPowerOn = True
                Else
                    isServoPowerOn = False
                End If
            Else
                ' Here index 14 is M975 instead of M1042. Because M2586 is absent, P492 sits at
                ' index 21 and M951 at 22.
                values = Controller.SendQuery("M883", "P175", "P176", "P177", "P178", "P360", "P1009", "P378", "P987", "P988", "M914", "M916", "P788", "M851", "M975", "P144", "M978", "M936", "M941", "M617", "P132", "P492", "M951", "P180", "P181", "P182")
                statusflag = values(0)
                vx = values(1)
                vy = values(2)
                vz = values(3)
                vr = values(4)
                revsFlag = values(5)
                deFlag = values(6)
                dr = values(7)
                vd = values(8)
                ve = values(9)
                overrideValue = values(10)
                probeEnabledValue = values(11)
                probeChangeDetectedValue = values(12)
                probeChangeInProgressValue = values(13)
                servoValue = values(14)
                bufferLockedValue = values(15)
                emergencyValue = values(16)
                errorValue = values(17)
                errorAxesValue = values(18)
                moveIdValue = values(19)
                movesValue = values(20)
                probePointsValue = values(21)
                probeReadyValue = values(22)
                probeX = values(23)
                probeY = values(24)
                probeZ = values(25)

                ' For older CPUs, servo power is on only when the value is exactly 1.
                If servoValue = 1 Then
                    isServoPowerOn = True
                Else
                    isServoPowerOn = False
                End If

                movesCount = movesValue
                dprMoves = 0
                If probeX <> 0 And probeY <> 0 And probeZ <> 0 Then
                    rcpa = probeReadyValue
                Else
                    rcpa = 0
                End If
                rcpj = probePointsValue
            End If

            ' The status word is decoded exactly as in GetStatus, with the same inverted
            ' buffer-full bit and Mod-based mode and phase.
            moveActive = ((statusflag And 1) = 1)
            probeDeflected = ((statusflag And 4) = 4)
            movesBufferFull = Not ((statusflag And 8) = 8)
            errorFlag = ((statusflag And 16) = 16)
            homeFlag = ((statusflag And 32) = 32)
            homePhsFlag = ((statusflag And 64) = 64)
            endOfSequence = ((statusflag And 128) = 128)
            mode = ((statusflag And 65280) Mod 255)
            phase = ((statusflag And 16711680) Mod 65535)

            x = Val(vx)
            y = Val(vy)
            z = Val(vz)
            r = Val(vr)

            ' As in GetStatus, r is converted from revolutions only when P360 is 1, and d and e
            ' are set only when P1009 is 1.
            If revsFlag = 1 Then
                Me.ConvertFromRevs(r)
            End If

            If deFlag = 1 Then
                d = Val(vd)
                e = Val(ve)
            End If

            ' Each boolean below is True only for a value of exactly 1. Any other number,
            ' including 2, gives False.
            If overrideValue = 1 Then
                isOverrideActive = True
            Else
                isOverrideActive = False
            End If

            If probeEnabledValue = 1 Then
                isProbeEnabled = True
            Else
                isProbeEnabled = False
            End If

            If probeChangeDetectedValue = 1 Then
                isProbeChangeDetected = True
            Else
                isProbeChangeDetected = False
            End If

            If probeChangeInProgressValue = 1 Then
                isProbeChangeInProgress = True
            Else
                isProbeChangeInProgress = False
            End If

            If bufferLockedValue = 1 Then
                isMovesBufferLocked = True
            Else
                isMovesBufferLocked = False
            End If

            If emergencyValue = 1 Then
                isEmergencyButtonPressed = True
            Else
                isEmergencyButtonPressed = False
            End If

            ' The Double values are narrowed into Integer outputs, so fractional controller values
            ' are rounded.
            errorNumber = errorValue
            errorAxesBits = errorAxesValue
            moveid = moveIdValue
            ' The reported move count adds the controller queue and the DPRAM queue. For example,
            ' 4 queued plus 300 / 20 in DPRAM gives 19.
            movesBufferCount = movesCount + dprMoves
            ' The probe point count sums the M951 single point (rcpa) and the P492 buffered count
            ' (rcpj). probePointReady is derived from this sum instead of from a separate query.
            probePointsBufferCount = rcpa + rcpj

            If probePointsBufferCount > 0 Then
                probePointReady = True
            Else
                probePointReady = False
            End If
        Else
            ' The older path never assigns isProbeEnabled, isMovesBufferLocked,
            ' isEmergencyButtonPressed, errorAxesBits, homePhsFlag or endOfSequence. moveid is
            ' always 0.
            moveActive = Me.MoveActive
            probePointReady = Me.ProbePointReady
            statusflag = Controller.SendQueryInt("M952")
            probeDeflected = ((statusflag And 1) = 1)
            movesBufferFull = Me.MovesBufferFull
            statusflag = Controller.SendQueryInt("M956")
            errorFlag = ((statusflag And 1) = 1)
            statusflag = Controller.SendQueryInt("M957")
            homeFlag = ((statusflag And 1) = 1)
            mode = Me.Mode
            phase = CmcPhases.NotAvailable
            ' The three trailing zeros are passed as literals, so any values written back for them
            ' are discarded.
            Me.GetPosition(x, y, z, r, d, e, 0, 0, 0)
            isOverrideActive = Me.Override
            isProbeChangeDetected = Me.ProbeChangeDetected
            isProbeChangeInProgress = Me.ProbeChanging
            isServoPowerOn = Me.IsServoPowerOn
            errorNumber = Me.ErrorNumber
            moveid = 0
            movesBufferCount = Me.MovesBufferCount
            probePointsBufferCount = Me.ProbePointsBufferCount
        End If
    End Sub

    ''' <summary>
    ''' Reading is True only when M891 returns exactly 1. Setting writes 1.0 or 0.0 to M891.
    ''' </summary>
    Public Property EndOfSequence() As Boolean
        Get
            If Controller.SendQueryInt("M891") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Controller.SendAssignment("M891", 1.0)
            Else
                Controller.SendAssignment("M891", 0.0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A dprGetQueueEnabled of -1 means the flag has not been read yet, so the first access runs
    ''' InitializationProbePointBuffer. Only a flag of 1 reports True.
    ''' </summary>
    Public ReadOnly Property DprFastQueueGetEnabled() As Boolean
        Get
            If Me.dprGetQueueEnabled = -1 Then
                Me.InitializationProbePointBuffer()
            End If

            If Me.dprGetQueueEnabled = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' This is safe to call repeatedly: each part is loaded only while its sentinel still holds, a
    ''' zero start address or a -1 queue flag.
    ''' </summary>
    Private Sub InitializationProbePointBuffer()
        ' For a numeric field, comparing with Nothing tests for 0, so the geometry is queried
        ' again on every call while the start address is still 0.
        If Me.ppb_Start_Address = Nothing Then
            Dim mp_va() As Int32
            mp_va = Controller.SendQueryInt("P493", "P495", "P496")
            ' The buffer start is the first value plus the third value, which is the point size,
            ' so reads begin one point past the P493 value.
            Me.ppb_Start_Address = mp_va(0) + mp_va(2)
            Me.ppb_Length = mp_va(1)
            Me.ppb_PP_Size = mp_va(2)
        End If

        ' The queue flag comes from P2480 only on software 30.03 or later. Earlier versions are
        ' fixed at 0, which forces the RL ring-buffer path.
        If Me.dprGetQueueEnabled = -1 Then
            If SoftwareVersion >= 30.03 Then
                Me.dprGetQueueEnabled = Controller.SendQueryInt("P2480")
            Else
                Me.dprGetQueueEnabled = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one ProbePoint from P180..P189 and then clears P180..P182. It always returns True.
    ''' </summary>
    Private Function GetFirstProbePoint(ByRef probepoint As ProbePoint) As Boolean

        Dim j As Double
        Dim k As Double
        Dim l As Double
        Dim m As Double
        Dim DeflectionLimit As Double

        Dim values() As Double
        Dim v As Double
        Dim v1 As Double
        Dim v2 As Double
        Dim vv As Double

        values = Controller.SendQuery("P180", "P181", "P182", "P183", "P188", "P189", "P184", "P185", "P186", "P187")
        v = values(0)
        v1 = values(1)
        v2 = values(2)
        DeflectionLimit = values(3)
        j = values(4)
        k = values(5)
        l = values(6)
        m = values(7)
        vv = values(8)

        ' The P183 value is passed for all three deflection limit arguments. The twelfth argument
        ' is fixed at 0, and P187 is passed last.
        probepoint = New ProbePoint(v, v1, v2, DeflectionLimit, DeflectionLimit, DeflectionLimit, j, k, l, m, vv, 0, values(9))

        ' Zeroing P180..P182 marks this point as taken, so the all-nonzero checks in the status
        ' methods and in GetProbePoints no longer count it.
        Controller.Send("P180..182=0")

        Return True

    End Function

    ''' <summary>
    ''' Returns a collection of probe points depending on the DPRAM status. 
    ''' </summary>
    ''' <param name="probepoints">The empty probe points collection to fill.</param>
    ''' <returns>Returns a True or False depending on the successful retrieval of the collection.</returns>
    Public Function GetProbePoints(ByRef probepoints As List(Of IProbePoint)) As Boolean

        ' The geometry and queue flag must be loaded before either path runs. The ring-buffer
        ' arithmetic divides by ppb_PP_Size.
        Me.InitializationProbePointBuffer()

        If probepoints Is Nothing Then probepoints = New List(Of IProbePoint)

        Dim ret As Boolean

        ' With the fast get queue on, all reading goes through DPRAM, and none of the P-variable
        ' logic below runs.
        If Me.dprGetQueueEnabled = 1 Then
            ret = GetProbePointsFast(probepoints)
        Else

            Dim values() As Double
            Dim numberOfpp As Integer
            Dim mp_MP_address As Int64
            Dim mp_MP_Size_rcp As Int64
            Dim mp_MP_Size As Int64
            Dim prbpts_mp_pa As Int64
            Dim pointstabrcp As Int64

            Dim prbpts_dr As Int32
            Dim prbpts_valR As Int32

            Dim defrcpj As Int32
            Dim mppts As String = Nothing
            Dim probepoint As ProbePoint = Nothing

            Dim n As Int32

            ' The indexes used below are 0 P492 count, 1 P494 read address, 2 P539, 3 M951, 4 P781
            ' scale selector, 5 to 7 P180..P182, 8 P556 and 9 P360.
            values = Controller.SendQuery("P492", "P494", "P539", "M951", "P781", "P180", "P181", "P182", "P556", "P360")
            prbpts_mp_pa = CInt(values(0))
            mp_MP_address = CInt(values(1))
            pointstabrcp = CInt(values(2))
            prbpts_valR = values(4)
            prbpts_dr = values(9)

            ' The check comes after the query, so a Pmac1 controller still receives the query
            ' before the exception is thrown.
            If Controller.CpuType = PmacTypes.Pmac1 Then Throw New Exception("Get probed points over P-variables method is not implemented, change to fast probed point buffer")

            ' A single pending point exists when M951 is 1 and any of P180..P182 is nonzero.
            If values(3) = 1 And (values(5) <> 0 Or values(6) <> 0 Or values(7) <> 0) Then
                ' When P556 is 0, the single point is not read from P-variables. P180..P182 are
                ' cleared, and defrcpj = 1 adds one extra point to the ring-buffer read below.
                If values(8) = 0 Then
                    Controller.Send("P180..182=0")
                    defrcpj = 1
                Else
                    ' Otherwise the point is read through GetFirstProbePoint. M951 is reset
                    ' afterwards whether or not a point was added.
                    ret = Me.GetFirstProbePoint(probepoint)

                    If ret Then
                        If prbpts_dr = 1 Then
                            ' R is a property passed ByRef, so Visual Basic writes the parameter's
                            ' final value back to the property after the call.
                            Me.ConvertFromRevs(probepoint.R)
                        End If

                        probepoints.Add(probepoint)
                    End If
                    Controller.SendAssignment("M951", 0)
                End If
            End If

            '    probe points more or equal to 1
            If (prbpts_mp_pa > 0 Or defrcpj = 1) And pointstabrcp = 0 Then
                mppts = Nothing
                If defrcpj = 1 Then
                    ' Steps the read address back one whole point so that the point flagged by
                    ' defrcpj is read along with the rest. Before the buffer start it goes to the
                    ' last slot of the ring.
                    mp_MP_address = mp_MP_address - Me.ppb_PP_Size
                    If mp_MP_address < Me.ppb_Start_Address Then mp_MP_address = Me.ppb_Start_Address + Me.ppb_Length - Me.ppb_PP_Size
                End If
                ' This counts the whole points between the read address and the buffer end. For
                ' example, with start 1000, length 100, point size 10 and address 1080, it gives
                ' (1000 + 100 - 1080) / 10 = 2 slots.
                mp_MP_Size_rcp = CInt((Me.ppb_Start_Address + Me.ppb_Length - mp_MP_address) / Me.ppb_PP_Size)
                ' When more points are pending than fit before the end, the read wraps. In the
                ' example with 5 pending, RL 1080,20 reads 2 points, then the address resets to
                ' 1000 and the second read takes the remaining 3.
                If prbpts_mp_pa + defrcpj > mp_MP_Size_rcp Then
                    'cogemos todos los q haya en la estructura 
                    mppts = Controller.Send("RL" & mp_MP_address & "," & mp_MP_Size_rcp * Me.ppb_PP_Size)
                    mp_MP_Size = prbpts_mp_pa + defrcpj - mp_MP_Size_rcp
                    mp_MP_address = Me.ppb_Start_Address
                Else
                    'cogemos todos los que hay
                    mp_MP_Size = prbpts_mp_pa + defrcpj
                End If
                ' The second RL request also carries an assignment of the pending count to P539 on
                ' the same command line. Its reply is appended to any text from the first read.
                mppts = mppts & Controller.Send("RL" & mp_MP_address & "," & mp_MP_Size * Me.ppb_PP_Size & " P539=" & prbpts_mp_pa)
                ' Carriage returns become spaces, so replies from one or two reads split into a
                ' single flat token list.
                mppts = mppts.Replace(Chr(13), " ")
                'convertimos a aray los rl 
                Dim pts_array() As String = Split(mppts, " ")
                ' Each point takes ppb_PP_Size consecutive tokens, and only the first nine of each
                ' group are used.
                For n = 0 To (pts_array.Length - 1) / Me.ppb_PP_Size - 1
                    numberOfpp = (n * Me.ppb_PP_Size)
                    ' When P781 is below 999 or above 1999, the fourth to sixth words are divided
                    ' by 1000, so 2500 becomes 2.5. Values from 999 to 1999 keep those words
                    ' unscaled.
                    If prbpts_valR < 999 Or prbpts_valR > 1999 Then
                        probepoint = New ProbePoint(CLng(pts_array(numberOfpp + 0)), CLng(pts_array(numberOfpp + 1)), CLng(pts_array(numberOfpp + 2)), CLng(pts_array(numberOfpp + 3)) / 1000, CLng(pts_array(numberOfpp + 4)) / 1000, CLng(pts_array(numberOfpp + 5)) / 1000, CLng(pts_array(numberOfpp + 6)), CLng(pts_array(numberOfpp + 7)), CLng(pts_array(numberOfpp + 8)))
                    Else
                        probepoint = New ProbePoint(CLng(pts_array(numberOfpp + 0)), CLng(pts_array(numberOfpp + 1)), CLng(pts_array(numberOfpp + 2)), CDbl(CLng(pts_array(numberOfpp + 3))), CDbl(CLng(pts_array(numberOfpp + 4))), CDbl(CLng(pts_array(numberOfpp + 5))), CLng(pts_array(numberOfpp + 6)), CLng(pts_array(numberOfpp + 7)), CLng(pts_array(numberOfpp + 8)))
                    End If
                    If prbpts_dr = 1 Then
                        Me.ConvertFromRevs(probepoint.R)
                    End If
                    probepoints.Add(probepoint)
                Next
                ' ret is True once the ring buffer has been read, even if no tokens formed a
                ' point. ret stays False when neither source had a point and GetFirstProbePoint
                ' was not called.
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads points through the device's DPRAM probe point call. It returns True only when that
    ''' call reports a positive count.
    ''' </summary>
    Private Function GetProbePointsFast(ByRef probepoints As List(Of IProbePoint)) As Boolean

        If probepoints Is Nothing Then probepoints = New List(Of IProbePoint)

        Dim ret As Int32
        Dim numberPoints As List(Of tProbePoint)

        ' A zero return falls through both branches, and the function ends without a Return,
        ' giving its default False with nothing added.
        ret = Controller.Communication.Device.GetProbePoints(numberPoints)
        If ret > 0 Then
            ' As in the slow path, R is passed to ConvertFromRevs only when P360 is 1.
            Dim revsFlag As Int32 = Controller.SendQueryInt("P360")
            For Each p As tProbePoint In numberPoints
                Dim Points As New ProbePoint(p)
                If revsFlag = 1 Then
                    Me.ConvertFromRevs(Points.R)
                End If
                probepoints.Add(Points)
            Next
            Return True
        ElseIf ret < 0 Then
            ' A negative return is traced as an error with id baseId + 55, and the function then
            ' returns False.
            TraceEvent(Me.GetType.FullName, version, System.Diagnostics.TraceEventType.Error, baseId + 55, "An error ocurred getting probe points over DPRAM ret:" & ret)
        End If
    End Function

    ''' <summary>
    ''' Gets the units of the feining error values.
    ''' </summary>
    ''' <param name="xu">The units of the x feining error value.</param>
    ''' <param name="yu">The units of the y feining error value.</param>
    ''' <param name="zu">The units of the z feining error value.</param>
    ''' <param name="ru">The units of the r feining error value.</param>
    ''' <param name="du">The units of the d feining error value.</param>
    ''' <param name="eu">The units of the e feining error value.</param>
    ''' <param name="m11u">The units of the 11m feining error value.</param>
    ''' <param name="m12u">The units of the 12m feining error value.</param>
    ''' <param name="z2u">The units of the z2 feining error value.</param>
    Public Sub GetFollowingErrorUnits(Optional ByRef xu As String = "",
                       Optional ByRef yu As String = "",
                       Optional ByRef zu As String = "",
                       Optional ByRef ru As String = "",
                       Optional ByRef du As String = "",
                       Optional ByRef eu As String = "",
                       Optional ByRef m11u As String = "",
                       Optional ByRef m12u As String = "",
                       Optional ByRef z2u As String = "")

        Dim motorofficial As Int32
        Dim kincount As Int32
        Dim gantrycount As Int32
        Dim tlocomotives As Int32
        Dim locomotives As Int32
        Dim vv As Int32()

        ' PMAC2 and later supply all five inputs. Older CPUs read only P360 and P1009, and the
        ' other three are passed as 0.
        If Controller.CpuType >= PmacTypes.PMAC2 Then
            vv = Controller.SendQueryInt("P360", "P1009", "P4100", "P4200", "P388")
            motorofficial = vv(0)
            kincount = vv(1)
            gantrycount = vv(2)
            tlocomotives = vv(3)
            locomotives = vv(4)
        Else
            vv = Controller.SendQueryInt("P360", "P1009")
            motorofficial = vv(0)
            kincount = vv(1)
            gantrycount = 0
            tlocomotives = 0
            locomotives = 0
        End If

        ' The work is done by an overload that takes the numeric settings followed by the ByRef
        ' unit strings. P388's value is passed second, while the P4100 and P4200 values come after
        ' du and eu.
        Me.GetFollowingErrorUnits(motorofficial, locomotives, kincount, xu, yu, zu, ru, du, eu, gantrycount, tlocomotives, m11u, m12u, z2u)
    End Sub

End Class
