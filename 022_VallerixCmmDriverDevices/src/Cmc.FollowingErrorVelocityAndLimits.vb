' Reads per-axis following errors and velocities from the motion controller, converts them from
' raw counts to engineering values and reports a unit string for each axis. It also sends
' controller-wide abort, kill, PLC-disable and warm-restart commands, and maps home and end limit
' selections onto controller P-variables. Each read branches on Controller.CpuType: PMACUL gets
' one text query over a motor list, and other CPUs get a control-character query. CPUs at or above
' TURBO1 need a second query in motor context ##1 for the later values. After scaling with the
' buffered motor resolutions, the queried P360, P1009, P4100, P4200 and P388 values decide which
' extra conversions run and which unit strings the private helpers return. The limit properties
' touch the controller only when SoftwareVersion passes a threshold.
Imports Vallerix.Cmm.Driver.Devices.Motor
Imports Vallerix.Cmm.Driver.Devices.IO

Partial Public Class Cmc
    Inherits Services.Service
#Region "Fields"

#End Region

#Region "Temp"

    ''' <summary>
    ''' Fills the unit strings to match the conversions applied in GetFollowingErrorWithUnits, so
    ''' its branches must stay in step with that method. FiveAxis fixes x, y, z, r and z2. Every
    ''' other app uses mm for x, y and z, and uses mm for z2 only under CmmXW32. The d, e, m11 and
    ''' m12 units are set after the app branch in every case.
    ''' </summary>
    Private Sub GetFollowingErrorUnits(ByVal p360 As Integer, ByVal p388 As Integer, ByVal p1009 As Integer, ByRef xu As String, ByRef yu As String, ByRef zu As String, ByRef ru As String, ByRef du As String, ByRef eu As String, ByVal p4100 As Integer, ByVal p4200 As Integer, ByRef m11u As String, ByRef m12u As String, ByRef z2u As String)
        If Me.SoftwareApp = Services.AppTypes.FiveAxis Then
            xu = "deg"
            yu = "deg"
            zu = "mm"
            ru = "deg"
            z2u = "mm"
        Else
            xu = "mm"
            yu = "mm"
            zu = "mm"
            If Me.SoftwareApp = Services.AppTypes.CmmXW32 Then
                z2u = "mm"
            Else
                z2u = ""
            End If

            ' The r unit follows P360 in this order: 1 gives rev or deg from
            ' RotaryAxisUnitDefinition, 2 to 99 gives mm, and anything else falls back to P388.
            ' Any RotaryAxisUnit value not listed in the Select leaves ru as the caller passed it.
            If p360 = 1 Then
                Select Case RotaryAxisUnitDefinition
                    Case RotaryAxisUnit.Revolutions
                        ru = "rev"
                    Case RotaryAxisUnit.Degrees, RotaryAxisUnit.DegreesModulo360, RotaryAxisUnit.Undefined
                        ru = "deg"
                End Select
            Else
                If p360 > 1 And p360 < 100 Then
                    ru = "mm"
                Else
                    If p388 = 2 Or p388 = 3 Or p388 = 1 Then  '1 = circular grid, 2 = tangential arm, 3 = twister
                        ru = "mm"
                    Else
                        ru = ""
                    End If
                End If
            End If
        End If

        ' Only a P1009 of exactly 1 yields degrees, which matches the *360 conversion done by the
        ' caller. A positive P4100 or P4200 marks m11 or m12 in revolutions.
        If p1009 = 1 Then
            du = "deg"
            eu = "deg"
        Else
            du = ""
            eu = ""
        End If

        If p4100 > 0 Then
            m11u = "rev"
        Else
            m11u = ""
        End If
        If p4200 > 0 Then
            m12u = "rev"
        Else
            m12u = ""
        End If
    End Sub


    ''' <summary>
    ''' Convenience form that discards the units: the string literals go into ByRef slots, so the
    ''' unit results have nowhere to land and are dropped.
    ''' </summary>
    Public Sub GetFollowingError(Optional ByRef x As Double = 0.0, _
       Optional ByRef y As Double = 0.0, _
       Optional ByRef z As Double = 0.0, _
       Optional ByRef r As Double = 0.0, _
       Optional ByRef d As Double = 0.0, _
       Optional ByRef e As Double = 0.0, _
       Optional ByRef m11 As Double = 0.0, _
       Optional ByRef m12 As Double = 0.0, _
       Optional ByRef z2 As Double = 0.0)
        GetFollowingErrorWithUnits(x, y, z, r, d, e, "", "", "", "", "", "", m11, "", m12, "", z2, "")
    End Sub

    ''' <summary>
    ''' Returns following errors for nine axes in one call. The raw counts are read first, then
    ''' scaled per motor, then converted according to P-variables queried from the controller, and
    ''' finally the units come from GetFollowingErrorUnits using those same P-variable values.
    ''' </summary>
    Public Sub GetFollowingErrorWithUnits(Optional ByRef x As Double = 0.0, _
    Optional ByRef y As Double = 0.0, _
    Optional ByRef z As Double = 0.0, _
    Optional ByRef r As Double = 0.0, _
    Optional ByRef d As Double = 0.0, _
    Optional ByRef e As Double = 0.0, _
    Optional ByRef xu As String = "", _
    Optional ByRef yu As String = "", _
    Optional ByRef zu As String = "", _
    Optional ByRef ru As String = "", _
    Optional ByRef du As String = "", _
    Optional ByRef eu As String = "", _
    Optional ByRef m11 As Double = 0.0, _
    Optional ByRef m11u As String = "", _
    Optional ByRef m12 As Double = 0.0, _
    Optional ByRef m12u As String = "", _
    Optional ByRef z2 As Double = 0.0, _
    Optional ByRef z2u As String = "")

        ' To be as fast as possible we read all needed values as doubles in one command 
        ' in a row (from #1 to twelwe). We get back all available values, use only what we need.
        ' Done for single CPU. # list for all other CPUs.
        ' Needs the firmware command: Read Actual Positions and the following error (‘F many positions)
        ' in earlier versions of the firmware an older form was used.

        Dim F() As Integer

        '				t388
        'CircularGrid = 1
        'TangentialArm = 2
        'Twister = 3
        Dim replyString As String

        ' Replies are split on spaces and parsed with Val, so a field that Val cannot read becomes
        ' 0 rather than raising an error.
        Dim data() As String

        ' to get following errors all in counts at once
        If Controller.CpuType = BrileLin.Driver.PmacTypes.PMACUL Then
            ' The motor list 1..4,6,9..12 expands to nine motors, and their replies map in order
            ' to x, y, z, r, z2, d, e, m11 and m12. A reply with fewer than nine fields makes the
            ' indexing below throw.
            replyString = Controller.Send("#1..4,6,9..12f")
            data = Split(replyString)
            x = Val(data(0))
            y = Val(data(1))
            z = Val(data(2))
            r = Val(data(3))
            z2 = Val(data(4))
            d = Val(data(5))
            e = Val(data(6))
            m11 = Val(data(7))
            m12 = Val(data(8))
        Else
            replyString = Controller.Send(Chr(6)) ' ^F
            data = Split(replyString)
            ' ReDim Preserve forces exactly eight slots, so a short reply cannot cause an index
            ' error and a longer one is cut off. Index 4 is not used, and z2 comes from index 5.
            ReDim Preserve data(0 To 7)
            x = Val(data(0))
            y = Val(data(1))
            z = Val(data(2))
            r = Val(data(3))
            z2 = Val(data(5))
            If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                ' Switching to motor context ##1 makes the second ^F return the values for d, e,
                ' m11 and m12 in its first four fields. The context is set back with ##0 straight
                ' away, because later commands in this class expect context 0.
                Controller.Send("##1")
                replyString = Controller.Send(Chr(6)) ' ^F
                data = Split(replyString)
                ReDim Preserve data(0 To 3)
                Controller.Send("##0")
                d = Val(data(0))
                e = Val(data(1))
                m11 = Val(data(2))
                m12 = Val(data(3))
                ' z2 is scaled by motor V only on this Turbo path. On the PMACUL and older paths
                ' it stays as read.
                z2 *= Me._motors(CmcMotors.V).ScaleResBuffered
            Else
                d = Val(data(6))
                e = Val(data(7))
                m11 = 0.0
                m12 = 0.0
            End If
        End If

        ' x, y, z and r are always multiplied by their buffered motor resolution. For example, 200
        ' counts at a resolution of 0.0005 gives 0.1.
        x *= Me._motors(CmcMotors.X).ScaleResBuffered
        y *= Me._motors(CmcMotors.Y).ScaleResBuffered
        z *= Me._motors(CmcMotors.Z).ScaleResBuffered
        r *= Me._motors(CmcMotors.R).ScaleResBuffered

        Dim P360 As Integer
        Dim P1009 As Integer
        Dim P4100 As Integer
        Dim P4200 As Integer
        Dim T388 As Integer

        ' Turbo CPUs report all five setup values in one query, and the results arrive in the
        ' order the names are listed. Older CPUs read only P360 and P1009, and the other three
        ' values are forced to 0, which skips the m11 and m12 scaling and leaves their units
        ' blank.
        If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
            F = Controller.SendQueryInt("P360", _
                "P1009", "P4100", "P4200", "P388")
            P360 = F(0)
            P1009 = F(1)
            P4100 = F(2)
            P4200 = F(3)
            T388 = F(4)
        Else
            F = Controller.SendQueryInt("P360", "P1009")
            P360 = F(0)
            P1009 = F(1)
            P4100 = 0
            P4200 = 0
            T388 = 0
        End If

        If P360 = 1 Then
            ' ConvertFromRevs receives r after it has already been scaled by the motor R
            ' resolution.
            ConvertFromRevs(r)
        End If

        ' d and e are scaled only when P1009 is 1, and then turned from revolutions into degrees.
        ' For example, a scaled value of 0.002 becomes 0.72. With any other P1009 value they
        ' remain raw counts.
        If P1009 = 1 Then
            d *= Me._motors(CmcMotors.D).ScaleResBuffered
            e *= Me._motors(CmcMotors.E).ScaleResBuffered

            d = d * 360
            e = e * 360
        End If

        If P4100 > 0 Then
            m11 *= Me._motors(CmcMotors.M11).ScaleResBuffered
        End If

        If P4200 > 0 Then
            m12 *= Me._motors(CmcMotors.M12).ScaleResBuffered
        End If

        GetFollowingErrorUnits(P360, T388, P1009, xu, yu, zu, ru, du, eu, P4100, P4200, m11u, m12u, z2u)
    End Sub 'GetFollowingErrorWithUnits()


    ''' <summary>
    ''' Public form that only reports velocity units. It queries the same P-variables that
    ''' GetVelocityWithUnits uses, so the two agree on the controller's configuration. Overload
    ''' resolution picks the private worker because the P-variable arguments are Integers.
    ''' </summary>
    Public Sub GetVelocityUnits(Optional ByRef xu As String = "", _
        Optional ByRef yu As String = "", _
        Optional ByRef zu As String = "", _
        Optional ByRef ru As String = "", _
        Optional ByRef du As String = "", _
        Optional ByRef eu As String = "", _
        Optional ByRef m11u As String = "", _
        Optional ByRef m12u As String = "", _
        Optional ByRef z2u As String = "")
        Dim F() As Integer
        If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
            F = Controller.SendQueryInt("P360", _
                "P1009", "P4100", "P4200", "P388")
            Dim P360 As Integer = F(0)
            Dim P1009 As Integer = F(1)
            Dim P4100 As Integer = F(2)
            Dim P4200 As Integer = F(3)
            Dim T388 As Integer = F(4)

            GetVelocityUnits(P360, T388, P1009, xu, yu, zu, ru, du, eu, P4100, P4200, m11u, m12u, z2u)
        Else
            F = Controller.SendQueryInt("P360", "P1009")
            Dim P360 As Integer = F(0)
            Dim P1009 As Integer = F(1)
            ' Older CPUs cannot supply P388, P4100 or P4200, so zeros are passed, which yields an
            ' empty r unit unless P360 decides it.
            GetVelocityUnits(P360, 0, P1009, xu, yu, zu, ru, du, eu, 0, 0, m11u, m12u, z2u)
        End If
    End Sub

    ''' <summary>
    ''' Unit worker for velocities. Under FiveAxis and CmmXW32 only x, y, z, r and z2 are assigned,
    ''' so du, eu, m11u and m12u keep whatever the caller passed in. For CmmXW32, UserType 6 blanks
    ''' y and z2.
    ''' </summary>
    Private Sub GetVelocityUnits(ByVal p360 As Integer, ByVal p388 As Integer, ByVal p1009 As Integer, ByRef xu As String, ByRef yu As String, ByRef zu As String, ByRef ru As String, ByRef du As String, ByRef eu As String, ByVal p4100 As Integer, ByVal p4200 As Integer, ByRef m11u As String, ByRef m12u As String, ByRef z2u As String)
        If Me.SoftwareApp = Services.AppTypes.FiveAxis Then
            xu = "deg/s"
            yu = "deg/s"
            zu = "mm/s"
            ru = "deg/s"
            z2u = "mm/s"
        Else
            If Me.SoftwareApp = Services.AppTypes.CmmXW32 Then
                If Me.UserType = 6 Then
                    xu = "mm/s"
                    yu = ""
                    zu = "mm/s"
                    ru = "rev/s"
                    z2u = ""
                Else
                    xu = "mm/s"
                    yu = "mm/s"
                    zu = "mm/s"
                    ru = "rev/s"
                    z2u = "mm/s"
                End If
            Else
                xu = "mm/s"
                yu = "mm/s"
                zu = "mm/s"
                z2u = ""

                ' In this branch, Revolutions, Undefined and any other RotaryAxisUnit value give
                ' rev/s. This differs from the following-error helper, where Undefined gives deg.
                If p360 = 1 Then
                    Select Case RotaryAxisUnitDefinition
                        Case RotaryAxisUnit.Degrees, RotaryAxisUnit.DegreesModulo360
                            ru = "deg/s"
                        Case Else
                            ru = "rev/s"
                    End Select
                Else
                    If p360 > 1 And p360 < 100 Then
                        ru = "mm/s"
                    Else
                        If p388 = 2 Or p388 = 3 Or p388 = 1 Then  '1 = circular grid, 2 = tangential arm, 3 = twister
                            ru = "mm/s"
                        Else
                            ru = ""
                        End If
                    End If
                End If

                If p1009 = 1 Then
                    du = "deg/s"
                    eu = "deg/s"
                Else
                    du = ""
                    eu = ""
                End If
                If p4100 > 0 Then
                    m11u = "rev/s"
                Else
                    m11u = ""
                End If
                If p4200 > 0 Then
                    m12u = "rev/s"
                Else
                    m12u = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Convenience form that discards the units: the string literals go into ByRef slots, so the
    ''' unit results have nowhere to land and are dropped.
    ''' </summary>
    Public Sub GetVelocity(Optional ByRef x As Double = 0.0, _
       Optional ByRef y As Double = 0.0, _
       Optional ByRef z As Double = 0.0, _
       Optional ByRef r As Double = 0.0, _
       Optional ByRef d As Double = 0.0, _
       Optional ByRef e As Double = 0.0, _
       Optional ByRef m11 As Double = 0.0, _
       Optional ByRef m12 As Double = 0.0, _
       Optional ByRef z2 As Double = 0.0)
        GetVelocityWithUnits(x, y, z, r, d, e, "", "", "", "", "", "", m11, "", m12, "", z2, "")
    End Sub
    ''' <summary>
    ''' Returns velocities for nine axes. The raw reading is turned into a rate with a factor
    ''' derived from the servo interrupt time and then into mm or other units per second. The
    ''' P-variables then pick the extra conversions and the unit strings, as in
    ''' GetFollowingErrorWithUnits.
    ''' </summary>
    Public Sub GetVelocityWithUnits(Optional ByRef x As Double = 0.0, _
    Optional ByRef y As Double = 0.0, _
    Optional ByRef z As Double = 0.0, _
    Optional ByRef r As Double = 0.0, _
    Optional ByRef d As Double = 0.0, _
    Optional ByRef e As Double = 0.0, _
    Optional ByRef xu As String = "", _
    Optional ByRef yu As String = "", _
    Optional ByRef zu As String = "", _
    Optional ByRef ru As String = "", _
    Optional ByRef du As String = "", _
    Optional ByRef eu As String = "", _
    Optional ByRef m11 As Double = 0.0, _
    Optional ByRef m11u As String = "", _
    Optional ByRef m12 As Double = 0.0, _
    Optional ByRef m12u As String = "", _
    Optional ByRef z2 As Double = 0.0, _
    Optional ByRef z2u As String = "")

        ' To be as fast as possible we read all needed values as doubles in one command 
        ' (from #1 tom twelve) in a row.
        ' We get back all available values, use only what we need.
        ' Single processors (not Turbo or Pmac4 CPU) return not all velocities. Some above 32 are missing.
        ' Problem solved (not in change control) to set motor context (##1) that belongs to missing information, 
        ' to have a return value.

        Dim F() As Integer
        Dim replyString As String
        Dim data() As String

        ' to get velocities all in counts at once
        If Controller.CpuType = BrileLin.Driver.PmacTypes.PMACUL Then
            ' Same nine-motor list and field order as the following-error read, with v requesting
            ' velocities.
            replyString = Controller.Send("#1..4,6,9..12v")
            data = Split(replyString)
            x = Val(data(0))
            y = Val(data(1))
            z = Val(data(2))
            r = Val(data(3))
            z2 = Val(data(4))
            d = Val(data(5))
            e = Val(data(6))
            m11 = Val(data(7))
            m12 = Val(data(8))

        Else
            replyString = Controller.Send(Chr(22)) ' ^V
            data = Split(replyString)
            ' Eight slots are forced so that short replies can still be indexed. Index 4 is
            ' skipped, and z2 comes from index 5.
            ReDim Preserve data(0 To 7)
            x = Val(data(0))
            y = Val(data(1))
            z = Val(data(2))
            r = Val(data(3))
            z2 = Val(data(5))
            If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                ' The ##1 context gives the second ^V the values for d, e, m11 and m12. Resetting
                ' to ##0 must follow before any other command is sent.
                Controller.Send("##1")
                replyString = Controller.Send(Chr(22)) ' ^V
                data = Split(replyString)
                ReDim Preserve data(0 To 3)
                Controller.Send("##0")
                d = Val(data(0))
                e = Val(data(1))
                m11 = Val(data(2))
                m12 = Val(data(3))

            Else
                d = Val(data(6))
                e = Val(data(7))
                m11 = 0.0
                m12 = 0.0
            End If
        End If


        ' The rate factor is 8388608 divided by the buffered servo interrupt time. For example, a
        ' time of 4096 gives a factor of 2048. A time of zero gives an infinite factor, because
        ' this is Double division.
        Dim servodTimeout As Double = Me.Controller.ServoInterruptTimeBuffered
        servodTimeout = 8388608 / servodTimeout


        ' On Turbo CPUs the factor is applied as is, and z2 is also scaled by motor V here, since
        ' z2 is not handled in the common step below. On older CPUs the factor is multiplied by
        ' the axis servo cycle extension plus 1, so an extension of 1 doubles the result, and z2
        ' remains the raw reading.
        If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
            x *= servodTimeout
            y *= servodTimeout
            z *= servodTimeout
            r *= servodTimeout
            z2 *= servodTimeout
            z2 *= (Me._motors(CmcMotors.V).ScaleResBuffered * 1000.0)

        Else
            x *= (servodTimeout * (Me._axes(CmcAxes.X).ServoCyclePeriodExtensionBuffered + 1))
            y *= (servodTimeout * (Me._axes(CmcAxes.Y).ServoCyclePeriodExtensionBuffered + 1))
            z *= (servodTimeout * (Me._axes(CmcAxes.Z).ServoCyclePeriodExtensionBuffered + 1))
            r *= (servodTimeout * (Me._axes(CmcAxes.R).ServoCyclePeriodExtensionBuffered + 1))
        End If

        ' The *1000 applies to every CPU type and follows the rate factor, so x, y, z and r end up
        ' in the units set by GetVelocityUnits. For example, a value of 0.05 after the factor, at
        ' a resolution of 0.0005, gives 0.025.
        x *= (Me._motors(CmcMotors.X).ScaleResBuffered * 1000.0)
        y *= (Me._motors(CmcMotors.Y).ScaleResBuffered * 1000.0)
        z *= (Me._motors(CmcMotors.Z).ScaleResBuffered * 1000.0)
        r *= (Me._motors(CmcMotors.R).ScaleResBuffered * 1000.0)

        Dim P360 As Integer
        Dim P1009 As Integer
        Dim P4100 As Integer
        Dim P4200 As Integer
        Dim T388 As Integer

        If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
            F = Controller.SendQueryInt("P360", _
                "P1009", "P4100", "P4200", "P388")
            P360 = F(0)
            P1009 = F(1)
            P4100 = F(2)
            P4200 = F(3)
            T388 = F(4)
        Else
            F = Controller.SendQueryInt("P360", "P1009")
            P360 = F(0)
            P1009 = F(1)
            P4100 = 0
            P4200 = 0
            T388 = 0
        End If

        ' Only a P360 of exactly 1 sends r through ConvertFromRevs.
        If P360 = 1 Then
            ConvertFromRevs(r)
        End If

        ' d and e are converted only when P1009 is 1. Turbo CPUs scale them with the D and E motor
        ' resolutions, while older CPUs use the servo cycle extensions of axes D and E together
        ' with the W and A motor resolutions.
        If P1009 = 1 Then
            If Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
                d *= servodTimeout
                e *= servodTimeout
                d *= (Me._motors(CmcMotors.D).ScaleResBuffered * 1000.0)
                e *= (Me._motors(CmcMotors.E).ScaleResBuffered * 1000.0)
            Else
                d *= (servodTimeout * (Me._axes(CmcAxes.D).ServoCyclePeriodExtensionBuffered + 1))
                e *= (servodTimeout * (Me._axes(CmcAxes.E).ServoCyclePeriodExtensionBuffered + 1))

                d *= (Me._motors(CmcMotors.W).ScaleResBuffered * 1000.0)
                e *= (Me._motors(CmcMotors.A).ScaleResBuffered * 1000.0)
            End If
        End If

        ' m11 and m12 get the plain rate factor without any cycle extension, which only matters on
        ' Turbo CPUs because older CPUs set P4100 and P4200 to 0.
        If P4100 > 0 Then
            m11 *= servodTimeout
            m11 *= (Me._motors(CmcMotors.M11).ScaleResBuffered * 1000.0)
        End If

        If P4200 > 0 Then
            m12 *= servodTimeout
            m12 *= (Me._motors(CmcMotors.M12).ScaleResBuffered * 1000.0)
        End If

        ' The unit strings come from the same P-variable values that chose the conversions above.
        GetVelocityUnits(P360, T388, P1009, xu, yu, zu, ru, du, eu, P4100, P4200, m11u, m12u, z2u)
    End Sub

#End Region

#Region "ControllerCmds"

    ''' <summary>
    ''' Performs the same initialization as in a cold start. No absolute encoder reading possible
    ''' because homefound was not reset by #*zsd
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RestartWarm()

        ' Programs are aborted before the motors are killed, and both happen before PLC 1 is
        ' enabled again, so no program can drive motors during the restart.
        AbortAllPrograms()
        KillAllMotors()

        ' say Enable PLCs
        Controller.Send("Enable PLC 1")

        ' wait until PLCs are really enabled
        System.Threading.Thread.Sleep(100) ' wait 100 ms
        ' M968 is polled every 100 ms while it reads 1. After about 10 seconds the loop gives up
        ' and the restart continues, with no error raised.
        Dim watchIsRunning As New Stopwatch
        watchIsRunning.Start()
        While Controller.SendQueryInt("M968") = 1
            System.Threading.Thread.Sleep(100) ' wait 100 ms
            If watchIsRunning.ElapsedMilliseconds > 10000 Then
                watchIsRunning.Stop()
                Exit While
                ' was Enabling of PLCs not possible?
            End If
        End While

        'we have to initialize stuff>
        dprGetQueueEnabled = -1
        dprPutQueueEnabled = -1

        ' now we have to do the same like at connection, after register maps are read>
        Me.RefreshControllerContext(True)

    End Sub

    ''' <summary>
    ''' PMACUL receives text commands here, while other CPUs get a single control character. The
    ''' same split applies to StopAllPlcs and KillAllMotors.
    ''' </summary>
    Public Sub AbortAllPrograms()
        If Controller.CpuType = Vallerix.BrileLin.Driver.PmacTypes.PMACUL Then
            Controller.Send("&*a") 'also programs on other coodinate systems
        Else
            Controller.Send(Chr(01)) 'Abort currently running program (ctrl A) 
        End If
    End Sub

    Public Sub StopAllPlcs()
        If Controller.CpuType = Vallerix.BrileLin.Driver.PmacTypes.PMACUL Then
            Controller.Send("disable rticplc")
            ' PMACUL needs separate commands for the real-time PLC, the foreground PLCs 0 to 31
            ' and the background PLCs 0 to 31.
            Controller.Send("disable plc 0..31")
            Controller.Send("disable bgcplc 0..31")
        Else
            Controller.Send(Chr(04)) 'Disable PLCs
        End If
    End Sub

    Public Sub KillAllMotors()
        If Controller.CpuType = Vallerix.BrileLin.Driver.PmacTypes.PMACUL Then
            Controller.Send("#*k")
        Else
            Controller.Send(Chr(11))  'Kill all motors (ctrl K)
        End If
    End Sub

#End Region

#Region "Hardware Limits"

    ''' <summary>
    ''' Builds one display name for each configured limit name, keeping the order of the settings
    ''' list. A name found in the IO items, compared in upper case, maps to its NameSignal. The
    ''' exact text "No limit" is kept as is, and any other name becomes an empty string, so the
    ''' positions still line up. Without _ios the settings array is returned directly.
    ''' </summary>
    Public ReadOnly Property HardwareLimitInputNames As String()
        Get
            If _ios IsNot Nothing Then
                Dim tmp As New List(Of String)
                For Each name As String In ServiceSettings.Default.HardwareLimitNamesWpc2040
                    If IO.ItemBase.Items.ContainsKey(name.ToUpper) Then
                        tmp.Add(IO.ItemBase.Items(name.ToUpper).NameSignal)
                    ElseIf name = "No limit" Then
                        tmp.Add(name)
                    Else
                        tmp.Add("")
                    End If
                Next
                Return tmp.ToArray
            Else
                Return ServiceSettings.Default.HardwareLimitNamesWpc2040
            End If
        End Get
    End Property

#Region "Homing"

    ''' <summary>
    ''' Default indexed property that maps each HomeLimits axis to one P-variable, from P1275 for X
    ''' to P1278 for R. Below SoftwareVersion 30.58 the getter reports N_NoLimit and the setter
    ''' sends nothing. A HomeLimits value outside the four cases reads as 0 and writes nothing.
    ''' </summary>
    Default Public Property HomeLimit(ByVal hl As HomeLimits) As HardwareLimitInputs
        Get
            Dim ret As Integer = 0
            If Me.SoftwareVersion >= 30.58 Then
                Select Case hl
                    Case HomeLimits.HL_X
                        ret = Controller.SendQueryInt("P1275")

                    Case HomeLimits.HL_Y
                        ret = Controller.SendQueryInt("P1276")

                    Case HomeLimits.HL_Z
                        ret = Controller.SendQueryInt("P1277")

                    Case HomeLimits.HL_R
                        ret = Controller.SendQueryInt("P1278")

                End Select
                Return ret
            Else
                Return HardwareLimitInputs.N_NoLimit
            End If
        End Get
        Set(ByVal value As HardwareLimitInputs)
            If Me.SoftwareVersion >= 30.58 Then
                Select Case hl
                    Case HomeLimits.HL_X
                        Controller.SendAssignment("P1275", value)

                    Case HomeLimits.HL_Y
                        Controller.SendAssignment("P1276", value)

                    Case HomeLimits.HL_Z
                        Controller.SendAssignment("P1277", value)

                    Case HomeLimits.HL_R
                        Controller.SendAssignment("P1278", value)

                End Select
            End If
        End Set
    End Property

#End Region

#Region "End"
    ''' <summary>
    ''' Maps each HardwareLimits member to a P-variable: the n members for X, Y, Z and R use P1211
    ''' to P1214, and the p members use P1215 to P1218. The version check is a strict greater-than
    ''' 30.28, unlike the greater-or-equal check in HomeLimit. At or below that version the getter
    ''' reports N_NoLimit and the setter does nothing. An unlisted member reads as 0.
    ''' </summary>
    Public Property HardwareLimit(ByVal hl As HardwareLimits) As HardwareLimitInputs
        Get
            Dim ret As Integer = 0
            If Me.SoftwareVersion > 30.28 Then
                Select Case hl
                    Case HardwareLimits.HL_Xn
                        ret = Controller.SendQueryInt("P1211")

                    Case HardwareLimits.HL_Yn
                        ret = Controller.SendQueryInt("P1212")

                    Case HardwareLimits.HL_Zn
                        ret = Controller.SendQueryInt("P1213")

                    Case HardwareLimits.HL_Rn
                        ret = Controller.SendQueryInt("P1214")


                    Case HardwareLimits.HL_Xp
                        ret = Controller.SendQueryInt("P1215")

                    Case HardwareLimits.HL_Yp
                        ret = Controller.SendQueryInt("P1216")

                    Case HardwareLimits.HL_Zp
                        ret = Controller.SendQueryInt("P1217")

                    Case HardwareLimits.HL_Rp
                        ret = Controller.SendQueryInt("P1218")

                End Select
                Return ret
            Else
                Return HardwareLimitInputs.N_NoLimit
            End If
        End Get
        Set(ByVal value As HardwareLimitInputs)
            If Me.SoftwareVersion > 30.28 Then
                Select Case hl
                    Case HardwareLimits.HL_Xn
                        Controller.SendAssignment("P1211", value)

                    Case HardwareLimits.HL_Yn
                        Controller.SendAssignment("P1212", value)

                    Case HardwareLimits.HL_Zn
                        Controller.SendAssignment("P1213", value)

                    Case HardwareLimits.HL_Rn
                        Controller.SendAssignment("P1214", value)


                    Case HardwareLimits.HL_Xp
                        Controller.SendAssignment("P1215", value)

                    Case HardwareLimits.HL_Yp
                        Controller.SendAssignment("P1216", value)

                    Case HardwareLimits.HL_Zp
                        Controller.SendAssignment("P1217", value)

                    Case HardwareLimits.HL_Rp
                        Controller.SendAssignment("P1218", value)

                End Select
            End If
        End Set
    End Property

#End Region

#End Region

End Class 'Cmc
