' Reads a motion controller's current axis positions, velocities and following errors in one call,
' and sends queued move points to it. The read path branches on the controller's CPU type to
' choose which parameters and reply formats to use. It then scales the raw readings with buffered
' motor and servo timing values, converts rotary values when enabled, and fills in the unit
' strings. Before sending moves, a lazy initialisation caches move-buffer parameters and whether
' the DPRAM batch path is enabled. SendMoves then hands the whole queue to the device in one
' batch, or writes one move at a time through P-variable assignments guarded by an M911 handshake.
' Both paths dequeue only the moves the controller accepted.
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.BrileLin.Services
Imports System.Xml.Serialization
Imports Vallerix.Cmm.Server.Interface

Partial Public Class Cmc
    Inherits Service


#Region " When buffer is full then return false to send a move "
#End Region

#Region " Buffered Position Velocity Error query "

    ''' <summary>Refresh Position Velocity Error the buffer.</summary>
    Public Sub GetPositionVelocityFEWithUnits(Optional ByRef x As Double = 0, Optional ByRef y As Double = 0, Optional ByRef z As Double = 0, Optional ByRef r As Double = 0, _
                                              Optional ByRef d As Double = 0, Optional ByRef e As Double = 0, Optional ByRef cx As Double = 0, _
                                              Optional ByRef cy As Double = 0, Optional ByRef cz As Double = 0, Optional ByRef cr As Double = 0, _
                                              Optional ByRef xu As String = "", Optional ByRef yu As String = "", Optional ByRef zu As String = "", _
                                              Optional ByRef ru As String = "", Optional ByRef du As String = "", Optional ByRef eu As String = "", _
                                              Optional ByRef m11 As Double = 0, Optional ByRef m11u As String = "", _
                                              Optional ByRef m12 As Double = 0, Optional ByRef m12u As String = "", _
                                              Optional ByRef vx As Double = 0, Optional ByRef vy As Double = 0, Optional ByRef vz As Double = 0, _
                                              Optional ByRef vr As Double = 0, Optional ByRef vd As Double = 0, Optional ByRef ve As Double = 0, _
                                              Optional ByRef vxu As String = "", Optional ByRef vyu As String = "", Optional ByRef vzu As String = "", _
                                              Optional ByRef vru As String = "", Optional ByRef vdu As String = "", Optional ByRef veu As String = "", _
                                              Optional ByRef vm11 As Double = 0, Optional ByRef vm11u As String = "", _
                                              Optional ByRef vm12 As Double = 0, Optional ByRef vm12u As String = "", _
                                              Optional ByRef fx As Double = 0, Optional ByRef fy As Double = 0, Optional ByRef fz As Double = 0, _
                                              Optional ByRef fr As Double = 0, Optional ByRef fd As Double = 0, Optional ByRef fe As Double = 0, _
                                              Optional ByRef fxu As String = "", Optional ByRef fyu As String = "", Optional ByRef fzu As String = "", _
                                              Optional ByRef fru As String = "", Optional ByRef fdu As String = "", Optional ByRef feu As String = "", _
                                              Optional ByRef fm11 As Double = 0, Optional ByRef fm11u As String = "", _
                                              Optional ByRef fm12 As Double = 0, Optional ByRef fm12u As String = "", _
                                              Optional ByRef z2 As Double = 0, Optional ByRef cz2 As Double = 0, Optional ByRef z2u As String = "", _
                                              Optional ByRef vz2 As Double = 0, Optional ByRef vz2u As String = "", _
                                              Optional ByRef fz2 As Double = 0, Optional ByRef fz2u As String = "")


        ' Flags read from the parameter query: r1 enables rotary conversion of R, r2 enables the
        ' D/E values, and r3 and k enable the M11 and M12 values when positive. kmao is passed
        ' only to the unit helpers.
        Dim r1, r2, r3, k, kmao As Integer
        Dim retVal As String
        Dim mv22 As Double
        Dim values() As Double
        Dim rs() As String
        Dim Query() As String

        ' PPMAC-class CPUs are asked for 20 parameters. Older CPUs are asked only for the first 9,
        ' so the indices 9 to 19 used below are unset on those controllers.
        If Me.Controller.CpuType >= PmacTypes.PPMAC Then
            Query = New String() {"P175", "P176", "P177", "P178", "P360", "P1009", _
                                  "P378", "P987", "P988", "P1661", "P1641", "P4100", "P4200", _
                                  "P388", "P1190", "P1191", "P1192", "P1193", "P179", "P2014"}
            values = Controller.SendQuery(Query)

        Else
            Query = New String() {"P175", "P176", "P177", "P178", "P360", "P1009", _
                                  "P378", "P987", "P988"}
            values = Controller.SendQuery(Query)

        End If
        ' Pads the reply to 20 entries so that index 19 exists even for the 9-value query. On
        ' older CPUs the padded slots read as 0, which leaves cx, cy, cz, cr, z2, cz2, r3, k and
        ' kmao at zero, so the M11/M12 branches are skipped.
        ReDim Preserve values(19)

        x = Val(values(0))
        y = Val(values(1))
        z = Val(values(2))
        r = Val(values(3))

        z2 = Val(values(18))

        cx = Val(values(14)) '--- CAA_DA_Encoder_X[35]
        cy = Val(values(15)) '--- CAA_DA_Encoder_Y[65]
        cz = Val(values(16)) '--- CAA_DA_Encoder_Z[67]
        cr = Val(values(17)) '--- CAA_DA_Encoder_R[5]


        cz2 = Val(values(19))

        ' In full CAA mode the encoder readings cx, cy, cz are compensated, and x, y, z are
        ' replaced only when CAACompensate returns 0. On any other return the raw positions from
        ' the query remain in place.
        If Me.Options.CAA.ModeBuffered = CAAModes.ACTIVE_FULL Then
            Dim CAACOR(9) As Double
            Dim CAA(3) As Double
            Dim CAAMPOS(3) As Double

            CAA(0) = cx : CAA(1) = cy : CAA(2) = cz
            If Controller.Communication.Device.CAACompensate(CAA, CAAMPOS, CAACOR) = 0 Then
                x = CAAMPOS(0)
                y = CAAMPOS(1)
                z = CAAMPOS(2)
            End If


        End If

        r1 = values(4)
        r2 = values(5)
        r3 = values(11)
        k = values(12)
        kmao = values(13)

        ' cr and r share the same rotary unit handling, so both get converted or neither does.
        If r1 = 1 Then
            ConvertFromRevs(r)
            ConvertFromRevs(cr)
        End If

        If r2 = 1 Then
            d = Val(values(7))
            e = Val(values(8))
        End If

        If r3 > 0 Then
            m11 = values(9)
        End If
        If k > 0 Then
            m12 = values(10)
        End If

        ' Units are derived from the same flags as the values, so the unit strings stay consistent
        ' with what was filled in above.
        GetPositionUnits(r1, kmao, r2, xu, yu, zu, ru, du, eu, r3, k, m11u, m12u, z2u)

        ' TURBO2 reads velocities with an explicit motor list and gets nine fields in order X, Y,
        ' Z, R, Z2, D, E, M11, M12. The ReDim Preserve in the Else branch guarantees indices up to
        ' 7 exist, but here rs(8) is read without that padding.
        If Controller.CpuType = PmacTypes.TURBO2 Then

            retVal = Controller.Send("#1..4,6,9..12v")
            rs = Split(retVal)
            vx = Val(rs(0))
            vy = Val(rs(1))
            vz = Val(rs(2))
            vr = Val(rs(3))

            vz2 = Val(rs(4))

            vd = Val(rs(5))
            ve = Val(rs(6))
            vm11 = Val(rs(7))
            vm12 = Val(rs(8))
        Else
            ' Other CPUs use a single control character. The reply is padded to eight fields, and
            ' Z2 is taken from field 5 while field 4 is skipped.
            retVal = Controller.Send("" & Chr(22))
            rs = Split(retVal)

            ReDim _
                Preserve rs(7)
            vx = Val(rs(0))
            vy = Val(rs(1))
            vz = Val(rs(2))
            vr = Val(rs(3))
            vz2 = Val(rs(5))

            ' On PPMAC the D, E, M11 and M12 velocities come from a second reply, read between
            ' sending "##1" and "##0". Its first four fields are used, padded to four if the reply
            ' is shorter.
            If Me.Controller.CpuType >= PmacTypes.PPMAC Then
                Me.Controller.Send("##1")
                retVal = Controller.Send("" & Chr(22))
                rs = Split(retVal)
                ReDim Preserve rs(3)
                Me.Controller.Send("##0")
                vd = Val(rs(0))
                ve = Val(rs(1))
                vm11 = Val(rs(2))
                vm12 = Val(rs(3))
            Else
                ' Non-PPMAC, non-TURBO2 controllers report D and E in fields 6 and 7 of the first
                ' reply and have no M11/M12 velocity, so those are zeroed.
                vd = Val(rs(6))
                ve = Val(rs(7))
                vm11 = 0
                vm12 = 0
            End If
        End If

        ' mv22 is 8388608 divided by the buffered servo interrupt time. A zero servo time gives an
        ' infinite Double rather than an exception.
        mv22 = _
            Controller.ServoInterruptTimeBuffered
        mv22 = 8388608.0 / mv22

        ' TURBO2 readings need no clock factor. PPMAC multiplies by mv22. Other CPUs multiply by
        ' mv22 times each axis's period extension plus one, so an extension of 0 leaves the factor
        ' at mv22.
        If Controller.CpuType = PmacTypes.TURBO2 Then
            '--- velocity_clock_mult is already included
        ElseIf Controller.CpuType >= PmacTypes.PPMAC Then
            vx = vx *
                 mv22
            vy = vy *
                 mv22
            vz = vz *
                 mv22
            vr = vr *
                 mv22
            vz2 = vz2 *
                  mv22
        Else
            '--- Old code: kind of a crash workaround 
            vx = vx * (
                          mv22 * (_axes(CmcAxes.X).ServoCyclePeriodExtensionBuffered + 1))
            vy = vy * (
                          mv22 * (_axes(CmcAxes.Y).ServoCyclePeriodExtensionBuffered + 1))
            vz = vz * (
                          mv22 * (_axes(CmcAxes.Z).ServoCyclePeriodExtensionBuffered + 1))
            vr = vr * (
                          mv22 * (_axes(CmcAxes.R).ServoCyclePeriodExtensionBuffered + 1))
        End If

        ' Velocities are then scaled by ScaleResBuffered times 1000. Example: raw 2, mv22 4 and
        ' scale 0.001 on PPMAC give 2 * 4 * 0.001 * 1000 = 8.
        vx = vx * (_motors(CmcMotors.X).ScaleResBuffered * 1000)
        vy = vy * (_motors(CmcMotors.Y).ScaleResBuffered * 1000)
        vz = vz * (_motors(CmcMotors.Z).ScaleResBuffered * 1000)
        ' Z2 exists only on PPMAC-class CPUs. Elsewhere its velocity is forced to 0 after any
        ' scaling above.
        If Me.Controller.CpuType >= PmacTypes.PPMAC Then
            vz2 = vz2 * (_motors(CmcMotors.V).ScaleResBuffered * 1000)
        Else
            vz2 = 0
        End If

        vr = vr * (_motors(CmcMotors.R).ScaleResBuffered * 1000)

        If r1 = 1 Then
            ConvertFromRevs(vr)
        End If

        If r2 = 1 Then
            ' D and E follow the same clock rules as X to R. In the fallback branch the scale
            ' comes from motors W and A rather than D and E.
            If Controller.CpuType = PmacTypes.TURBO2 Then
                '--- velocity_clock_mult is already included
                vd = vd * (_motors(CmcMotors.D).ScaleResBuffered * 1000)
                ve = ve * (_motors(CmcMotors.E).ScaleResBuffered * 1000)
            ElseIf Controller.CpuType >= PmacTypes.PPMAC Then
                vd = vd * mv22
                ve = ve * mv22
                vd = vd * (_motors(CmcMotors.D).ScaleResBuffered * 1000)
                ve = ve * (_motors(CmcMotors.E).ScaleResBuffered * 1000)
            Else
                vd = vd * (
                              mv22 * (_axes(CmcAxes.D).ServoCyclePeriodExtensionBuffered + 1))
                ve = ve * (
                              mv22 * (_axes(CmcAxes.E).ServoCyclePeriodExtensionBuffered + 1))
                vd = vd * (_motors(CmcMotors.W).ScaleResBuffered * 1000)
                ve = ve * (_motors(CmcMotors.A).ScaleResBuffered * 1000)
            End If
        End If

        ' M11 and M12 velocities get the mv22 factor on every CPU except TURBO2, with no period
        ' extension, and are scaled only when their flag is positive.
        If r3 > 0 Then
            If Controller.CpuType = PmacTypes.TURBO2 Then
                '--- velocity_clock_mult is already included
            Else
                vm11 = vm11 * mv22
            End If
            vm11 = vm11 * (_motors(CmcMotors.M11).ScaleResBuffered * 1000)
        End If


        If k > 0 Then
            If Controller.CpuType = PmacTypes.TURBO2 Then
                '--- velocity_clock_mult is already included
            Else
                vm12 = vm12 * mv22
            End If
            vm12 = vm12 * (_motors(CmcMotors.M12).ScaleResBuffered * 1000)
        End If

        GetVelocityUnits(r1, kmao, r2, vxu, vyu, vzu, vru, vdu, veu, r3, k, vm11u, vm12u, vz2u)

        ' Following errors use the same reply layouts as velocities: nine fields for TURBO2, and
        ' otherwise a control character with an optional second PPMAC reply for D, E, M11 and M12.
        If Controller.CpuType = PmacTypes.TURBO2 Then
            retVal = Controller.Send("#1..4,6,9..12f")
            rs = Split(retVal)
            fx = Val(rs(0))
            fy = Val(rs(1))
            fz = Val(rs(2))
            fr = Val(rs(3))

            fz2 = Val(rs(4))

            fd = Val(rs(5))
            fe = Val(rs(6))
            fm11 = Val(rs(7))
            fm12 = Val(rs(8))
        Else
            retVal = Controller.Send("" & Chr(6))
            rs = Split(retVal)
            ReDim _
                Preserve rs(7)
            fx = Val(rs(0))
            fy = Val(rs(1))
            fz = Val(rs(2))
            fr = Val(rs(3))
            fz2 = Val(rs(5))

            If Me.Controller.CpuType >= PmacTypes.PPMAC Then
                Me.Controller.Send("##1")
                retVal = Controller.Send("" & Chr(6))
                rs = Split(retVal)
                ReDim Preserve rs(3)
                Me.Controller.Send("##0")
                fd = Val(rs(0))
                fe = Val(rs(1))
                fm11 = Val(rs(2))
                fm12 = Val(rs(3))
            Else
                fd = Val(rs(6))
                fe = Val(rs(7))
                fm11 = 0
                fm12 = 0
            End If
        End If


        ' Following errors are scaled by ScaleResBuffered only, without the 1000 factor or any
        ' clock factor used for velocities.
        fx = fx * _motors(CmcMotors.X).ScaleResBuffered
        fy = fy * _motors(CmcMotors.Y).ScaleResBuffered
        fz = fz * _motors(CmcMotors.Z).ScaleResBuffered
        If Me.Controller.CpuType >= PmacTypes.PPMAC Then
            fz2 = fz2 * _motors(CmcMotors.V).ScaleResBuffered
        Else
            fz2 = 0
        End If


        fr = fr * _motors(CmcMotors.R).ScaleResBuffered

        If r1 = 1 Then
            ConvertFromRevs(fr)
        End If

        ' When r2 is 1, D and E errors are always multiplied by 360, regardless of the rotary unit
        ' setting that ConvertFromRevs applies to R.
        If r2 = 1 Then
            fd = fd * _motors(CmcMotors.D).ScaleResBuffered
            fe = fe * _motors(CmcMotors.E).ScaleResBuffered

            fd = fd * 360
            fe = fe * 360
        End If

        If r3 > 0 Then
            fm11 = fm11 * _motors(CmcMotors.M11).ScaleResBuffered
        End If
        If k > 0 Then
            fm12 = fm12 * _motors(CmcMotors.M12).ScaleResBuffered
        End If

        GetFollowingErrorUnits(r1, kmao, r2, fxu, fyu, fzu, fru, fdu, feu, r3, k, fm11u, fm12u, fz2u)

    End Sub
    ''' <summary>
    ''' Converts a value in revolutions according to the rotary unit setting. Undefined, Revolutions
    ''' and any unlisted setting leave it unchanged.
    ''' </summary>
    Public Sub ConvertFromRevs(ByRef r As Double)
        Select Case Me._rotaryAxisUnitDefinition
            Case RotaryAxisUnit.Degrees
                r = r * 360
            Case RotaryAxisUnit.DegreesModulo360
                ' VB Mod on Doubles keeps the sign of the dividend. For example, 1.25 revs gives
                ' 450 Mod 360 = 90, while -0.25 revs gives -90, not 270.
                r = ((r * 360) Mod 360)
            Case RotaryAxisUnit.Undefined
            Case RotaryAxisUnit.Revolutions
        End Select
    End Sub
#End Region

#Region " Moves Collection"

    ''' <summary>
    ''' Determines wether single moves can be send to the move pointer bufer of the 
    ''' controller using DPRAM instead of the slow serial interface.
    ''' </summary>
    Public ReadOnly Property DprFastQueuePutEnabled() As Boolean
        Get
            ' -1 marks "not yet read". The first property access triggers the controller query,
            ' and later calls return the cached 0/1 decision.
            If dprPutQueueEnabled = -1 Then
                InitializationMoveBuffer()
            End If

            If dprPutQueueEnabled = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Caches move-buffer settings once. mpb_Start_Address 0 and dprPutQueueEnabled -1 each act as
    ''' the "not loaded" marker for their own block, so repeated calls do no controller I/O once
    ''' those values are set.
    ''' </summary>
    Private Sub InitializationMoveBuffer()
        Dim mq As Integer()
        If mpb_Start_Address = 0 Then
            mq = Controller.SendQueryInt("P133", "P135", "P136")
            mpb_Start_Address = mq(0)
            mpb_Length = mq(1)
            mpb_MP_Size = mq(2)
        End If
        If dprPutQueueEnabled = -1 Then
            ' Software versions below 30.03 never query P2580 and are fixed to the slow per-move
            ' path.
            If Me.SoftwareVersion >= 30.03 Then
                Me.dprPutQueueEnabled = Controller.SendQueryInt("P2580")
            Else
                Me.dprPutQueueEnabled = 0
            End If
            ' mpb_scale is loaded only inside the -1 check, so it is read together with the enable
            ' flag, on the first call only.
            Me.mpb_scale = Controller.SendQuery("P498")
        End If
    End Sub

    ''' <summary>
    ''' Sends one move point to the CNC.
    ''' </summary>
    Private Function SendMove(ByVal move As IMovePoint) As Boolean

        ' Returns False without touching the controller when the buffer is full, so the caller
        ' keeps the move queued.
        If MovesBufferFull = True Then
            Return False
        Else
            '--- Der motion program soll erkennen ob er fertig ist oder nicht
            If Controller.SendQuery("M911") = 0 Then
                ' Packs the move into one value: the low 12 bits of MoveID shifted up 12 bits,
                ' ORed with the type. Example: MoveID 4097 masks to 1, and with type 2 the result
                ' is 4096 Or 2 = 4098.
                Dim moveId As Integer = move.MoveID And 4095
                Dim moveType As Integer = moveId << 12 Or move.Type
                ' M911 is a handshake. A move is written only while it reads 0, and the same
                ' assignment sets it to 1, so the next call is refused until it returns to 0.
                ' Positioning moves also set velocity P103, measuring moves set P101, and other
                ' types send no velocity.
                If move.Type = CncMoveTypes.Positioning Then
                    Controller.SendAssignment("P103", move.Velocity, _
                                                  "P110", move.X, "P111", move.Y, "P112", move.Z, "P113", move.R, "P114", moveType, _
                                                  "P115", move.XRotation, "P116", move.YRotation, "P117", move.ZRotation, _
                                                  "P770", move.XRotationTarget, "P771", move.YRotationTarget, "P772", move.ZRotationTarget, _
                                                  "P773", move.PunctureCount, "M911", 1)
                ElseIf move.Type = CncMoveTypes.Measuring Then
                    Controller.SendAssignment("P101", move.Velocity, _
                                                "P110", move.X, "P111", move.Y, "P112", move.Z, "P113", move.R, "P114", moveType, _
                                                "P115", move.XRotation, "P116", move.YRotation, "P117", move.ZRotation, _
                                                "P770", move.XRotationTarget, "P771", move.YRotationTarget, "P772", move.ZRotationTarget, _
                                                "P773", move.PunctureCount, "M911", 1)
                Else
                    Controller.SendAssignment( _
                        "P110", move.X, "P111", move.Y, "P112", move.Z, "P113", move.R, "P114", moveType, _
                                                "P115", move.XRotation, "P116", move.YRotation, "P117", move.ZRotation, _
                                                "P770", move.XRotationTarget, "P771", move.YRotationTarget, "P772", move.ZRotationTarget, _
                                                "P773", move.PunctureCount, "M911", 1)

                End If
                Return True
            Else
                ' A nonzero M911 means the previous move has not been taken yet. False tells
                ' SendMoves to stop and keep the remaining queue.
                Return False
            End If
        End If

    End Function


    Public Function SendMoves(ByRef movepoints As Queue(Of IMovePoint)) As Integer
        ' Runs on every call. After the first run its guards make it cheap, and it ensures
        ' dprPutQueueEnabled is resolved before the branch below.
        InitializationMoveBuffer()
        ' A Nothing queue falls through and returns the default 0.
        If Not movepoints Is Nothing Then
            If dprPutQueueEnabled = 1 Then
                Return SendMovesFast(movepoints)
            Else
                Dim num As Integer
                If Not movepoints Is Nothing Then
                    ' Peeks before sending and dequeues only on success. The first refused move
                    ' ends the loop, so order is preserved and the count returned equals the moves
                    ' removed.
                    While movepoints.Count > 0
                        Dim movepoint As IMovePoint = movepoints.Peek
                        If Me.SendMove(movepoint) Then
                            movepoints.Dequeue()
                            num += 1
                        Else
                            Exit While
                        End If
                    End While
                End If
                Return num
            End If
        End If
    End Function

    ''' <summary>
    ''' Sends the queue as one batch. The device reports how many moves it accepted, and only that
    ''' many are removed from the front of the queue.
    ''' </summary>
    Private Function SendMovesFast(ByRef movepoints As Queue(Of IMovePoint)) As Integer
        If Not movepoints Is Nothing Then
            Dim pl As New List(Of [Interface].v400.tMovePoint)
            ' The countdown stops the loop after the last queued move, so every move is converted
            ' in queue order. An empty queue yields an empty list.
            Dim pc As Integer = movepoints.Count
            For Each m As IMovePoint In movepoints
                pl.Add(m.ToStructMovePoint())
                pc -= 1
                If pc = 0 Then Exit For
            Next
            pc = Controller.Communication.Device.SendMoves(pl)
            ' A negative device result is treated as an error. It is traced, the queue is left
            ' untouched and 0 is returned, so the caller can retry the same moves.
            If pc < 0 Then
                Trace.TraceEvent(Me.GetType().FullName, version, _
                    TraceEventType.Error, baseId + 53, "An error ocurred sending moves over DPRAM ret:" & pc)
                Return 0
            Else
                ' Removes exactly the accepted count from the front, matching the order in which
                ' the list was built. The count is assumed not to exceed the queue length.
                For i As Integer = 1 To pc
                    movepoints.Dequeue()
                Next
                Return pc
            End If
        End If
    End Function

#End Region


End Class
