' Wraps one controller motor and the Axis objects handed to it, turning property reads and writes
' into controller queries and assignments through SendQuery and SendAssignment inherited from
' CmcHelper. Most per-motor variable names are built from 30 + Number plus a two-digit suffix, and
' many properties are gated on TalkCmc.SoftwareVersion or the controller CPU type, returning 0 or
' -1 and skipping writes below the gate. The display name and validity come from one private
' routine that, as a side effect, rewrites the Type of matching axes, and CommutationPhaseAngle
' and both Enable methods later read those types. ScaleRes caches its last reading in a field that
' its setter resets to -1, and ScaleResBuffered and the deadband conversions rely on that scale.
' Enable and Kill gather commands for the axes into one string and send it with Controller.Send.
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.Services
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Diagnostics

'Class represents a motor and contains logic
'interdependencies between brileLin.Driver.Devices.Axis
'and brileLin.Server.Driver.Devices.Motor
Public Class Motor
    Inherits CmcHelper

    ''' <summary>
    ''' Motor identifier fixed by the constructor. It serves both as an enum in Select Case and,
    ''' through 30 + Number, as the numeric middle of variable names; for example a motor whose enum
    ''' value is 2 yields "P3204" for the current limit.
    ''' </summary>
    Private n As CmcMotors
    ''' <summary>
    ''' Filled by AddRange in the constructor, so this list is separate from the caller's list but
    ''' holds the same Axis objects; changes to an axis's Type or Ixx values are visible to every
    ''' holder of that Axis.
    ''' </summary>
    Private _axes As New List(Of Axis)
    ''' <summary>
    ''' Coordinate system number kept only for the CoordinateSystem property; nothing else in this
    ''' class reads it.
    ''' </summary>
    Private _cs As Integer


    ''' <summary>
    ''' cmc is only forwarded to the base constructor; the axes list is copied element by element,
    ''' so later additions to the caller's list are not seen here.
    ''' </summary>
    Public Sub New(ByRef cmc As Cmc, ByVal motor As CmcMotors, ByVal cs As Integer, ByVal axes As List(Of Axis))
        MyBase.New(cmc)
        n = motor
        _cs = cs
        Me._axes.AddRange(axes)
    End Sub

    ''' <summary>
    ''' Returns the internal list itself rather than a copy, so adding or removing items changes
    ''' what Enable, Kill, the deadband properties and CommutationPhaseAngle iterate over.
    ''' </summary>
    Public ReadOnly Property Axes() As List(Of Axis)
        Get
            Return Me._axes
        End Get
    End Property


    Public ReadOnly Property Number() As CmcMotors
        Get
            Return n
        End Get
    End Property

    ''' <summary>
    ''' Each read runs the full labeling routine, which queries the controller and may change axis
    ''' types, so the name is not cached.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return ToString()
        End Get
    End Property


    Public Property CoordinateSystem() As Integer
        Get
            Return _cs
        End Get
        Set(ByVal value As Integer)
            _cs = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the same labeling routine as ToString and keeps only the flag, so every read costs
    ''' controller queries and repeats the axis-type side effects.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Dim valid As Boolean
            ' valid is passed ByRef and set inside the private overload; the returned label is
            ' discarded.
            ToString(valid)
            Return valid
        End Get
    End Property

    ''' <summary>
    ''' Any implicit string conversion that calls ToString on a Motor triggers controller traffic
    ''' and axis-type updates; the validity flag is dropped.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim dummy As Boolean
        Return ToString(dummy)
    End Function

    ''' <summary>
    ''' Assignments to ToString below set this function's return value, as VB allows for the
    ''' function name. Three common values are always read first, while extra values depend on the
    ''' CPU type, the application and the motor number; whatever is not read is forced to 0, so
    ''' later branches treat it as absent.
    ''' </summary>
    Private Overloads Function ToString(ByRef valid As Boolean) As String
        Dim Ext, axis4, controller_slot, dc_brushless, PHS_Type, diff_PWM, PWM_Enable As Double
        'solution for NCWIN-720
        Dim values As Double()

        ' A >= comparison, so any CPU type ordered at or after PPMAC takes the extended path.
        If Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC Then
            ' For these three applications only the three common values are read, and all the
            ' extra values stay 0, so the M11 and M12 branches further down can never become valid
            ' for them.
            If TalkCmc.SoftwareApp = AppTypes.Dental Or TalkCmc.SoftwareApp = AppTypes.Lathe Or TalkCmc.SoftwareApp = AppTypes.Scopas Then
                values = SendQuery("P360", "P1009", "P996")
                axis4 = 0
                Ext = 0
                diff_PWM = 0
                PWM_Enable = 0
            ElseIf n >= 1 And n <= 4 Then
                'Get motor definition from P3x15
                values = SendQuery("P360", "P1009", "P996", ("P" & 30 + Number & "15"))
                ' The fourth value comes from the per-motor P3x15 variable, the same one DriveMode
                ' reads and writes. Only a value of exactly 1 counts as Ext and adds the "(EXT)"
                ' suffix at the end.
                Ext = values(3)
                axis4 = 0
                diff_PWM = 0
                PWM_Enable = 0

                'Set the Physical Axis Poweramp to EXT
                For Each a As Axis In _axes
                    ' Maps motor numbers 1 to 4 onto axes 21 to 24; for example Number 2 matches
                    ' axis 22. Ext equal to 1 sets that axis to Unknown, and any other value sets
                    ' it to EXT.
                    If a.Number = 21 + Number - 1 Then
                        If Ext = 1 Then
                            a.Type = CmcAxisType.Unknown
                        Else
                            a.Type = CmcAxisType.EXT
                        End If
                    End If
                Next
            Else
                ' Remaining motors on PPMAC-class CPUs read three more values. axis4, diff_PWM and
                ' PWM_Enable are only consulted by the M11 and M12 branches.
                values = SendQuery("P360", "P1009", "P996", "P1770", "P4100", "P4200")
                axis4 = values(3)
                Ext = 0
                diff_PWM = values(4)
                PWM_Enable = values(5)
            End If
        Else
            ' Older CPU types read just the three common values, which leaves the M11, M12 and EXT
            ' handling inactive.
            values = SendQuery("P360", "P1009", "P996")
            axis4 = 0
            Ext = 0
            diff_PWM = 0
            PWM_Enable = 0
        End If

        ' Indexes 0 to 2 are the same three variables in every query above, so these assignments
        ' hold on every path.
        dc_brushless = values(0)
        PHS_Type = values(1)
        controller_slot = values(2)
        ' valid starts False; any case that does not set it explicitly leaves the motor reported
        ' as invalid.
        valid = False

        'Use legacy algorithm to populate!
        'Note: These rules NEED to be cleaned up
        ToString = n.ToString()

        ' The label already defaults to the enum name, and the cases below replace it. For
        ' example, motor V under an application other than Dental or Lathe matches no inner
        ' branch, so it keeps its enum name and stays invalid.
        Select Case n
            ' The application type is checked before the controller value; dc_brushless is only
            ' consulted when the application is none of Lathe, Scopas or Dental.
            Case CmcMotors.X
                If TalkCmc.SoftwareApp = AppTypes.Lathe Then
                    valid = True
                    ToString = "Pitch"
                ElseIf TalkCmc.SoftwareApp = AppTypes.Scopas Then
                    valid = True
                    ToString = "Z"
                ElseIf TalkCmc.SoftwareApp = AppTypes.Dental Then
                    valid = True
                    ToString = "X"
                Else
                    ' dc_brushless here is the first common value. A value of 3 gives "X1", and
                    ' every other value, including 0, gives "X".
                    Select Case dc_brushless
                        Case 3
                            valid = True
                            ToString = "X1"
                        Case Else
                            valid = True
                            ToString = "X"
                    End Select
                End If
            ' Under Dental the label is "Y" in both cases, but a Service user gets valid = False,
            ' which hides the motor from that user.
            Case CmcMotors.Y
                If TalkCmc.SoftwareApp = AppTypes.Lathe Then
                    valid = True
                    ToString = "Yaw"
                ElseIf TalkCmc.SoftwareApp = AppTypes.Dental Then
                    If TalkCmc.UserType = CmcUserTypes.Service Then
                        valid = False
                    Else
                        valid = True
                    End If
                    ToString = "Y"
                Else
                    ' A dc_brushless value of 2 gives "Y1" and anything else gives "Y"; the value
                    ' 3 that renames X is not special here.
                    Select Case dc_brushless
                        Case 2
                            valid = True
                            ToString = "Y1"
                        Case Else
                            valid = True
                            ToString = "Y"
                    End Select
                End If
            ' Lathe and Scopas relabel this motor as "X", so labels do not follow enum names
            ' across applications.
            Case CmcMotors.Z
                If TalkCmc.SoftwareApp = AppTypes.Lathe Or TalkCmc.SoftwareApp = AppTypes.Scopas Then
                    valid = True
                    ToString = "X"
                ElseIf TalkCmc.SoftwareApp = AppTypes.Dental Then
                    valid = True
                    ' Under Dental the motor is valid for every user type, but the label depends
                    ' on the user: Service sees "Z" and everyone else sees "Z1".
                    If TalkCmc.UserType = CmcUserTypes.Service Then
                        ToString = "Z"
                    Else
                        ToString = "Z1"
                    End If
                Else
                    valid = True
                    ToString = "Z"
                End If
            ' Outside Lathe, axis 4 is first set to PositionLoop. The dual-scale and milling
            ' definitions then reset it to Unknown, while rotary-table and twin-drive definitions
            ' leave it as PositionLoop.
            Case CmcMotors.R
                If TalkCmc.SoftwareApp = AppTypes.Lathe Then
                    valid = True
                    ToString = "Swivel"
                Else
                    For Each a As Axis In _axes
                        If a.Number = 4 Then
                            a.Type = CmcAxisType.PositionLoop
                        End If
                    Next
                    ' An Axis4DefinitionBuffered value not listed below leaves valid False and the
                    ' enum name as the label, but axis 4 stays PositionLoop from the loop above.
                    Select Case TalkCmc.Options.Axis4DefinitionBuffered
                        Case Axis4Type.RotaryTable, Axis4Type.RotaryTableWithClamp
                            valid = True
                            ToString = "R"
                        Case Axis4Type.DualScaleY
                            valid = True
                            ToString = "Y2(2S)"
                            For Each a As Axis In _axes
                                If a.Number = 4 Then
                                    a.Type = CmcAxisType.Unknown
                                End If
                            Next
                        Case Axis4Type.DualScaleX
                            valid = True
                            ToString = "X2(2S)"
                            For Each a As Axis In _axes
                                If a.Number = 4 Then
                                    a.Type = CmcAxisType.Unknown
                                End If
                            Next
                        Case Axis4Type.TwinDriveY
                            valid = True
                            ToString = "Y2"
                        Case Axis4Type.TwinDriveX
                            valid = True
                            ToString = "X2"
                        Case Axis4Type.MillingVelocityControlled, Axis4Type.MillingVoltageOutput
                            valid = True
                            ToString = "MILL"
                            For Each a As Axis In _axes
                                If a.Number = 4 Then
                                    a.Type = CmcAxisType.Unknown
                                End If
                            Next
                    End Select
                End If
            ' Under Dental, Service users see the motor as invalid; Lathe shows it as "Z". Other
            ' applications fall through with the enum name and valid False.
            Case CmcMotors.V
                If TalkCmc.SoftwareApp = AppTypes.Dental Then
                    If TalkCmc.UserType = CmcUserTypes.Service Then
                        valid = False
                    Else
                        valid = True
                    End If
                    ToString = "Z2"
                ElseIf TalkCmc.SoftwareApp = AppTypes.Lathe Then
                    valid = True
                    ToString = "Z"
                End If
            ' Covers every motor not handled above. From version 30 on, D and E become PHS motors
            ' when PHS_Type is 1, and M11 and M12 depend on the extended PPMAC values; older
            ' versions use W and A for the PHS labels instead.
            Case Else
                If TalkCmc.SoftwareVersion >= 30 Then
                    ' PHS_Type is the second common value, and only exactly 1 enables the PHS
                    ' labels.
                    If PHS_Type = 1 Then
                        If n = CmcMotors.D Then
                            valid = True
                            ToString = "PHS D"
                        End If

                        If n = CmcMotors.E Then
                            valid = True
                            ToString = "PHS E"
                        End If
                    End If

                    ' M11 is labeled "M11" even when axis4 is 0. On any path that did not read
                    ' axis4, this leaves it named but invalid.
                    If n = CmcMotors.M11 Then
                        ToString = "M11"

                        ' When axis4 is positive, diff_PWM decides validity. A zero diff_PWM
                        ' renames the motor "None" and marks it invalid.
                        If axis4 > 0 Then
                            If diff_PWM > 0 Then
                                valid = True
                                For Each a As Axis In _axes
                                    'NCWIN-1028 The PWM8 motors can be switched ON/OFF at the config settings
                                    'Only if diff_PWM=1 it points out that the motors are activated at configuration,
                                    'now it's possible to change diff_PWM at the diag page.

                                    If a.Number = 35 Then
                                        ' diff_PWM of 2 makes axis 35 a current-loop axis. Any
                                        ' other positive value, such as 1, keeps the motor valid
                                        ' but sets axis 35 to Unknown.
                                        If diff_PWM = 2 Then
                                            a.Type = CmcAxisType.CurrentLoop
                                        Else
                                            a.Type = CmcAxisType.Unknown
                                        End If
                                    End If
                                Next
                            Else
                                valid = False
                                ToString = "None" ' during enumeration the software stops at 1st invalid axis
                            End If
                        End If
                    End If

                    ' Same scheme as M11, but PWM_Enable drives validity and the axis matched is
                    ' CmcAxes.VM11. A value of 2 gives CurrentLoop and other positive values give
                    ' Unknown.
                    If n = CmcMotors.M12 Then
                        ToString = "M12"

                        If axis4 > 0 Then
                            If PWM_Enable > 0 Then
                                valid = True

                                For Each a As Axis In _axes
                                    If a.Number = CmcAxes.VM11 Then
                                        If PWM_Enable = 2 Then
                                            a.Type = CmcAxisType.CurrentLoop
                                        Else
                                            a.Type = CmcAxisType.Unknown
                                        End If
                                    End If
                                Next
                            Else
                                valid = False
                                ToString = "None" ' during enumeration the software stops at 1st invalid axis
                            End If
                        End If
                    End If

                Else
                    'This Code was originaly created to support motor D and F
                    'Change D to W And F To A to be backwards compatible.
                    If PHS_Type = 1 Then
                        ' For versions below 30, motor W takes the "PHS D" label and motor A takes
                        ' "PHS E", both only when PHS_Type is 1.
                        If n = CmcMotors.W Then
                            valid = True
                            ToString = "PHS D"
                        End If

                        If n = CmcMotors.A Then
                            valid = True
                            ToString = "PHS E"
                        End If
                    End If
                End If
        End Select
        ' Ext can only be nonzero on the PPMAC path for motors 1 to 4, so "(EXT)" never appears
        ' elsewhere. IIf returns an Object that the concatenation turns back into text.
        ToString = ToString & IIf(Ext = 1, "(EXT)", "")
    End Function

    ''' <summary>
    ''' No query is made below version 30.15. At or above it, one query fetches all four counters
    ''' and indexes them by motor, and motors other than X, Y, Z and R get 0 even though the query
    ''' still ran.
    ''' </summary>
    Public ReadOnly Property DistanceCounter() As Double
        Get
            Dim values As Double()
            If TalkCmc.SoftwareVersion >= 30.15 Then
                values = SendQuery("P1162", "P1163", "P1164", "P1165")
                Select Case n
                    Case CmcMotors.X
                        Return values(0)
                    Case CmcMotors.Y
                        Return values(1)
                    Case CmcMotors.Z
                        Return values(2)
                    Case CmcMotors.R
                        Return values(3)
                    Case Else
                        Return 0
                End Select
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as DistanceCounter, using a different block of four variables; version and
    ''' motor gating are identical.
    ''' </summary>
    Public ReadOnly Property DistanceServiceCounter() As Double
        Get
            Dim values As Double()
            If TalkCmc.SoftwareVersion >= 30.15 Then
                values = SendQuery("P1167", "P1168", "P1169", "P1170")
                Select Case n
                    Case CmcMotors.X
                        Return values(0)
                    Case CmcMotors.Y
                        Return values(1)
                    Case CmcMotors.Z
                        Return values(2)
                    Case CmcMotors.R
                        Return values(3)
                    Case Else
                        Return 0
                End Select
            End If
            Return 0
        End Get
    End Property

    'Start pair of functions to read/write current limit P3x04
    Public Property CurrentLimit() As Double
        Get
            ' The name is "P" + (30 + Number) + "04", and the single-name SendQuery result is used
            ' as a scalar. Below version 30.15 the getter returns 0 without contacting the
            ' controller.
            If TalkCmc.SoftwareVersion >= 30.15 Then
                Dim v As Double = 0
                v = SendQuery(("P" + (30 + Number).ToString() + "04"))
                Return v
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            ' Below the version gate the value is dropped silently. The built name always starts
            ' with "P", so the non-empty test does not block the write.
            If TalkCmc.SoftwareVersion >= 30.15 Then
                Dim v As String = ("P" + (30 + Number).ToString() + "04")
                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property

    'Start pair of functions to read/write current limit debounce time P1598
    Public Property CurrentLimitDebounceTime() As Double
        Get
            ' P1598 has no motor number in it, so every Motor instance reads and writes the same
            ' controller variable, and a write through one motor changes it for all.
            If (TalkCmc.SoftwareVersion >= 31.2399) Then
                Return SendQuery(("P1598"))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.2399) Then
                SendAssignment(("P1598"), Value)
            Else
                Exit Property
            End If
        End Set
    End Property
    'End of pair of functions to read/write current limit debounce time P1598

    'Start pair of functions to read/write current limit counter
    Public Property CurrentLimitDebounceCount() As Double
        Get
            ' Q1490 is also shared by all motors. The gate here is 31.421, which is higher than
            ' the 31.2399 used for the debounce time.
            If (TalkCmc.SoftwareVersion >= 31.421) Then
                Return SendQuery(("Q1490"))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.421) Then
                SendAssignment(("Q1490"), Value)
            Else
                Exit Property
            End If
        End Set
    End Property
    'End of pair of functions to read/write current limit counter


    'Start pair of functions to read/write current stuff
    Public Property CurrentLimitAccelerationCorrection() As Boolean
        Get
            ' Any value greater than 0 counts as enabled; zero or a negative value reads as False,
            ' and below version 31.421 the getter returns False without a query.
            If (TalkCmc.SoftwareVersion >= 31.421) Then
                If (SendQuery("Q1484") > 0) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
        Set(ByVal udbeingEnabled As Boolean)
            ' The Boolean is written as the text "1" or "0", not as a number.
            If (TalkCmc.SoftwareVersion >= 31.421) Then
                If udbeingEnabled Then
                    SendAssignment("Q1484", "1")
                Else
                    SendAssignment("Q1484", "0")
                End If
            Else
                Exit Property
            End If
        End Set
    End Property

    'End of pair of functions to read/write current stuff

    'Start pair of functions to read/write acceleration debounce time P3x35
    Public Property AccelerationDebounceTime() As Double
        Get
            ' Per-motor variable with suffix "35"; for example a motor whose enum value is 1 reads
            ' "P3135". Below version 31.24 the getter returns 0 and the setter does nothing.
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As Double = 0
                v = SendQuery(("P" + (30 + Number).ToString() + "35"))
                Return v
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "35")
                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    'End of pair of functions to read/write acceleration debounce time


    'Start of pair of functions to read/write hold current P3x33
    Public Property HoldCurrent() As Double
        Get
            ' Same gate and shape as AccelerationDebounceTime, with suffix "33".
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As Double = 0
                v = SendQuery(("P" + (30 + Number).ToString() + "33"))
                Return v
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "33")
                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    'End of pair of functions to read/write hold current

    'Start of pair of functions to read/write max move current P3x34
    Public Property MoveCurrentMax() As Double
        Get
            ' Same gate and shape, with suffix "34".
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As Double = 0
                v = SendQuery(("P" + (30 + Number).ToString() + "34"))
                Return v
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "34")
                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    'End of pair of functions to read/write max move current


    'Start of pair of functions to read/write min move current P3x41
    Public Property MoveCurrentMin() As Double
        Get
            ' Same gate and shape, with suffix "41". The controller enforces nothing here to keep
            ' the minimum below MoveCurrentMax.
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As Double = 0
                v = SendQuery(("P" + (30 + Number).ToString() + "41"))
                Return v
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "41")
                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    'End of pair of functions to read/write min move current

    'Start of function to read actual position
    Public ReadOnly Property ActualPosition() As Double
        Get
            Dim dc_brushless, PHS_Type As Double

            'solution for NCWIN-720
            Dim values As Double()

            ' One fixed ten-variable query serves every motor, and the Select below picks the
            ' index. X to R map to indexes 2 to 5, V to index 9, and the PHS motors to 7 and 8.
            values = SendQuery("P360", "P1009", "P175", "P176", "P177", "P178", "P378", "P987", "P988", "P179")
            dc_brushless = values(0)
            PHS_Type = values(1)

            Select Case n
                Case CmcMotors.X
                    Return values(2)
                Case CmcMotors.Y
                    Return values(3)
                Case CmcMotors.Z
                    Return values(4)
                Case CmcMotors.R
                    Return values(5)
                Case CmcMotors.V
                    Return values(9)
                Case Else
                    If TalkCmc.SoftwareVersion >= 30 Then
                        ' With PHS_Type 1, a motor that is neither D nor E skips both inner
                        ' returns and reaches the final Return 0.
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                Return values(7)
                            End If

                            If n = CmcMotors.E Then
                                Return values(8)
                            End If
                        Else
                            Return 0
                        End If
                    Else
                        ' Versions below 30 map the PHS positions to motors W and A instead of D
                        ' and E, matching the labeling routine.
                        If PHS_Type = 1 Then
                            If n = CmcMotors.W Then
                                Return values(7)
                            End If

                            If n = CmcMotors.A Then
                                Return values(8)
                            End If
                        Else
                            Return 0
                        End If
                    End If
            End Select

            Return 0
        End Get
    End Property
    'End of function to read actual position

    'Start pair of functions to read/write actual position positive limit P2x50
    Public Property SoftwareLimitPositive() As Double
        Get
            Dim dc_brushless As Double
            Dim PHS_Type As Double
            Dim values As Double()

            ' PPMAC-class CPUs read ten variables. The older path reads seven, and ReDim Preserve
            ' grows the array to index 9 so that indexes 7 to 9 exist and read as 0; for example
            ' motor V on an older CPU returns 0.
            If Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC Then
                values = SendQuery("P360", "P1009", "P250", "P252", "P254", "P1004", "P1006", "P1665", "P1645", "P2020")
            Else
                values = SendQuery("P360", "P1009", "P250", "P252", "P254", "P1004", "P1006")
                ReDim Preserve values(9)
            End If

            dc_brushless = values(0)
            PHS_Type = values(1)

            Select Case n
                Case CmcMotors.X
                    Return values(2)
                Case CmcMotors.Y
                    Return values(3)
                Case CmcMotors.Z
                    Return values(4)
                Case CmcMotors.R
                    ' R reuses another axis's limit according to dc_brushless: 2 selects Y's value
                    ' and 3 selects X's. Any other value leaves the Select and returns 0.
                    If dc_brushless = 2 Then Return values(3)
                    If dc_brushless = 3 Then Return values(2)
                Case CmcMotors.V
                    Return values(9)
                Case CmcMotors.M11
                    Return values(7)
                Case CmcMotors.M12
                    Return values(8)
                ' D and E (or W and A before version 30) use indexes 5 and 6 only when PHS_Type is
                ' 1; any other motor returns 0.
                Case Else
                    If TalkCmc.SoftwareVersion >= 30 Then
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                Return values(5)
                            End If
                            If n = CmcMotors.E Then
                                Return values(6)
                            End If
                        Else
                            Return 0
                        End If
                    Else
                        If PHS_Type = 1 Then
                            If n = CmcMotors.W Then
                                Return values(5)
                            End If

                            If n = CmcMotors.A Then
                                Return values(6)
                            End If
                        Else
                            Return 0
                        End If
                    End If
            End Select

            Return 0
        End Get
        Set(ByVal Value As Double)
            Dim v As String
            Dim dc_brushless As Double
            Dim PHS_Type As Double
            Dim values As Double()
            v = ""

            ' Only the two selector values are read, because the setter needs to pick a variable
            ' name, not its current value.
            values = SendQuery("P360", "P1009")
            dc_brushless = values(0)
            PHS_Type = values(1)

            Select Case n
                Case CmcMotors.X
                    v = "P250"
                Case CmcMotors.Y
                    v = "P252"
                Case CmcMotors.Z
                    v = "P254"
                Case CmcMotors.R
                    ' Mirrors the getter: with dc_brushless 2 or 3, R writes Y's or X's limit. Any
                    ' other value leaves v empty and the write is skipped.
                    If dc_brushless = 2 Then v = "P252"
                    If dc_brushless = 3 Then v = "P250"
                Case CmcMotors.V
                    v = "P2020"
                Case CmcMotors.M11
                    ' M11 and M12 have limit variables only on PPMAC-class CPUs; on other CPUs v
                    ' stays empty and nothing is sent.
                    If (Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                        v = "P1665"
                    End If
                Case CmcMotors.M12
                    If (Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                        v = "P1645"
                    End If
                Case Else
                    If TalkCmc.SoftwareVersion >= 30 Then
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                v = "P1004"
                            End If
                            If n = CmcMotors.E Then
                                v = "P1006"
                            End If
                        End If
                    Else
                        If PHS_Type = 1 Then
                            If n = CmcMotors.W Then
                                v = "P1004"
                            End If

                            If n = CmcMotors.A Then
                                v = "P1006"
                            End If
                        End If
                    End If
            End Select

            ' An empty name means the motor or configuration has no positive limit variable, so
            ' the write is skipped without error.
            If v <> "" Then
                SendAssignment(v, Value)
            End If
        End Set
    End Property
    'End pair of functions to read/write actual position positive limit


    'Start pair of functions to read/write actual position negative limit P2x51
    Public Property SoftwareLimitNegative() As Double
        Get
            Dim dc_brushless As Double
            Dim PHS_Type As Double
            Dim values As Double()

            If Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC Then
                ' Negative limits use the variables one number above each positive one (P251
                ' against P250, and so on). The padding on older CPUs works the same way as in the
                ' positive getter.
                values = SendQuery("P360", "P1009", "P251", "P253", "P255", "P1005", "P1007", "P1666", "P1646", "P2021")
            Else
                values = SendQuery("P360", "P1009", "P251", "P253", "P255", "P1005", "P1007")
                ReDim Preserve values(9)
            End If

            dc_brushless = values(0)
            PHS_Type = values(1)

            Select Case n
                Case CmcMotors.X
                    Return values(2)
                Case CmcMotors.Y
                    Return values(3)
                Case CmcMotors.Z
                    Return values(4)
                Case CmcMotors.R
                    ' Same R selection as the positive limit: dc_brushless 2 takes Y's value, 3
                    ' takes X's, and anything else returns 0.
                    If dc_brushless = 2 Then Return values(3)
                    If dc_brushless = 3 Then Return values(2)
                Case CmcMotors.V
                    Return values(9)
                Case CmcMotors.M11
                    Return values(7)
                Case CmcMotors.M12
                    Return values(8)
                Case Else
                    If TalkCmc.SoftwareVersion >= 30 Then
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                Return values(5)
                            End If
                            If n = CmcMotors.E Then
                                Return values(6)
                            End If
                        Else
                            Return 0
                        End If
                    Else
                        If PHS_Type = 1 Then
                            If n = CmcMotors.W Then
                                Return values(5)
                            End If
                            If n = CmcMotors.A Then
                                Return values(6)
                            End If
                        Else
                            Return 0
                        End If
                    End If
            End Select

            Return 0

        End Get
        Set(ByVal Value As Double)
            Dim v As String
            Dim dc_brushless As Double
            Dim PHS_Type As Double
            Dim values As Double()

            v = ""

            ' Reads only the two selector values, exactly as the positive-limit setter does.
            values = SendQuery("P360", "P1009")
            dc_brushless = values(0)
            PHS_Type = values(1)

            Select Case n
                Case CmcMotors.X
                    v = "P251"
                Case CmcMotors.Y
                    v = "P253"
                Case CmcMotors.Z
                    v = "P255"
                Case CmcMotors.R
                    ' The same R mapping as the getter, so a write with dc_brushless 2 changes Y's
                    ' negative limit.
                    If dc_brushless = 2 Then v = "P253"
                    If dc_brushless = 3 Then v = "P251"
                Case CmcMotors.V
                    v = "P2021"
                Case CmcMotors.M11
                    If (Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                        v = "P1666"
                    End If
                Case CmcMotors.M12
                    If (Controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                        v = "P1646"
                    End If
                Case Else
                    If TalkCmc.SoftwareVersion >= 30 Then
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                v = "P1005"
                            End If
                            If n = CmcMotors.E Then
                                v = "P1007"
                            End If
                        End If
                    Else
                        If PHS_Type = 1 Then
                            If n = CmcMotors.W Then
                                v = "P1005"
                            End If
                            If n = CmcMotors.A Then
                                v = "P1007"
                            End If
                        End If
                    End If
            End Select

            ' No write happens when no variable was chosen, for example M11 on an older CPU or R
            ' with dc_brushless 0.
            If v <> "" Then
                SendAssignment(v, Value)
            End If

        End Set

    End Property
    'End pair of functions to read/write actual position negative limit

    Private _scaleResBuffered As Double = -1

    'Start pair of functions to read/write scale res P29x
    Public Property ScaleRes() As Double
        Get
            ' Reads all candidate scale variables in one query and stores the selected one in
            ' _scaleResBuffered, so every ScaleRes read also refreshes the cache ScaleResBuffered
            ' returns.
            Dim PHS_Type, Type, scale_res_361, dc_brushless As Double
            Dim values As Double()

            ' The cache is set to 0 before selection, so a motor that matches no branch returns 0
            ' and caches 0 instead of -1, and ScaleResBuffered then serves 0 without re-querying.
            _scaleResBuffered = 0

            If TalkCmc.SoftwareVersion >= 30 Then
                values = SendQuery("P360", "P1009", "P290", "P361", "P641", "P292", "P293", "P4101", "P4201", "P388", "P2010")
                PHS_Type = values(1)
                Type = values(0)
                ' Here dc_brushless comes from index 9 (P388), whereas the labeling routine reads
                ' it from the first common value. Type takes index 0.
                dc_brushless = values(9)

                Select Case n
                    Case CmcMotors.X
                        _scaleResBuffered = values(2)
                    Case CmcMotors.Y
                        _scaleResBuffered = values(5)
                    Case CmcMotors.Z
                        _scaleResBuffered = values(6)
                    ' The order of checks matters. Lathe wins first, then Type 1 takes the
                    ' reciprocal (0.5 becomes 2), Type 2 uses Y's value and Type 3 uses X's;
                    ' dc_brushless is consulted only when Type is none of these. Double division
                    ' by a zero reading gives Infinity, not an exception.
                    Case CmcMotors.R
                        If TalkCmc.SoftwareApp = AppTypes.Lathe Then
                            _scaleResBuffered = values(3)
                        ElseIf Type = 1 Then
                            _scaleResBuffered = 1 / values(3)
                        ElseIf Type = 2 Then
                            _scaleResBuffered = values(5)
                        ElseIf Type = 3 Then
                            _scaleResBuffered = values(2)
                        ElseIf dc_brushless = 2 Then
                            _scaleResBuffered = values(5)
                        ElseIf dc_brushless = 3 Or dc_brushless = 1 Then
                            _scaleResBuffered = values(2)
                        End If

                    Case CmcMotors.V
                        _scaleResBuffered = values(10)
                    Case Else
                        ' D and E share index 4 and store its reciprocal. M11 and M12 use the
                        ' reciprocals of indexes 7 and 8, which return Infinity if those values
                        ' read 0.
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                _scaleResBuffered = 1 / values(4)
                            End If

                            If n = CmcMotors.E Then
                                _scaleResBuffered = 1 / values(4)
                            End If
                        End If

                        If n = CmcMotors.M11 Then
                            _scaleResBuffered = 1 / values(7)
                        End If

                        If n = CmcMotors.M12 Then
                            _scaleResBuffered = 1 / values(8)
                        End If
                End Select

            Else
                ' Before version 30 a seven-value query is used. Y and Z fall back to X's value
                ' when their own reads 0; for example a Y value of 0 with an X value of 0.001
                ' yields 0.001.
                values = SendQuery("P360", "P1009", "P290", "P361", "P195", "P292", "P293")
                PHS_Type = values(1)
                Type = values(0)

                Select Case n
                    Case CmcMotors.X
                        _scaleResBuffered = values(2)
                    Case CmcMotors.Y
                        If values(5) = 0 Then
                            _scaleResBuffered = values(2)
                        Else
                            _scaleResBuffered = values(5)
                        End If
                    Case CmcMotors.Z
                        If values(6) = 0 Then
                            _scaleResBuffered = values(2)
                        Else
                            _scaleResBuffered = values(6)
                        End If
                    Case CmcMotors.R
                        ' On these versions R only knows Type 1 to 3. Any other Type leaves the
                        ' cache at 0.
                        If Type = 1 Then
                            _scaleResBuffered = 1 / values(3)
                        ElseIf Type = 2 Then
                            If values(5) = 0 Then
                                _scaleResBuffered = values(2)
                            Else
                                _scaleResBuffered = values(5)
                            End If
                        ElseIf Type = 3 Then
                            _scaleResBuffered = values(2)
                        End If
                End Select

                ' Runs after the Select for every motor, and the PHS value at index 4 is used
                ' directly rather than as a reciprocal, unlike the version 30 path.
                If PHS_Type = 1 Then
                    If n = CmcMotors.W Then
                        _scaleResBuffered = values(4)
                    End If

                    If n = CmcMotors.A Then
                        _scaleResBuffered = values(4)
                    End If
                End If
            End If

            Return _scaleResBuffered
        End Get
        Set(ByVal Value As Double)
            ' Mirrors the getter's mapping. Wherever the getter takes a reciprocal, the setter
            ' inverts Value before writing, so a round trip keeps the value; for example setting 2
            ' on R with Type 1 writes 0.5 to P361.
            Dim v As String

            v = ""
            Dim type, PHS_Type, dc_brushless As Double
            Dim values As Double()

            ' dc_brushless is read from P388, matching the version 30 getter, so both directions
            ' pick the same variable for R.
            values = SendQuery("P360", "P1009", "P388")
            type = values(0)
            PHS_Type = values(1)
            dc_brushless = values(2)

            If TalkCmc.SoftwareVersion >= 30 Then
                Select Case n
                    Case CmcMotors.X
                        v = "P290"
                    Case CmcMotors.Y
                        v = "P292"
                    Case CmcMotors.Z
                        v = "P293"
                    Case CmcMotors.R
                        If TalkCmc.SoftwareApp = AppTypes.Lathe Then
                            v = "P361"
                        ElseIf type = 1 Then
                            v = "P361"
                            Value = 1 / Value
                        ElseIf type = 2 Then
                            v = "P292"
                        ElseIf type = 3 Then
                            v = "P290"
                        ElseIf dc_brushless = 2 Then
                            v = "P292"
                        ElseIf dc_brushless = 3 Or dc_brushless = 1 Then
                            v = "P290"
                        End If

                    Case CmcMotors.V
                        v = "P2010"
                    ' D and E write only when PHS_Type is 1; otherwise v stays empty and nothing
                    ' is sent.
                    Case CmcMotors.D, CmcMotors.E
                        If PHS_Type = 1 Then
                            If n = CmcMotors.D Then
                                v = "P641"
                                Value = 1 / Value
                            End If

                            If n = CmcMotors.E Then
                                v = "P641"
                                Value = 1 / Value
                            End If
                        End If
                    ' For M11 and M12, v is a compound text that puts the reciprocal into an
                    ' M-variable assignment followed by the P-variable name. For example Value 4
                    ' becomes 0.25 and v becomes "M4191=0.25P4101", and the reciprocal is also
                    ' passed as the value.
                    Case Else
                        If n = CmcMotors.M11 Then
                            Value = 1 / Value
                            v = "M4191=" & Value & "P4101"
                        End If

                        If n = CmcMotors.M12 Then
                            Value = 1 / Value
                            v = "M4291=" & Value & "P4201"
                        End If
                End Select
            Else
                Select Case n
                    Case CmcMotors.X
                        v = "P290"
                    Case CmcMotors.Y
                        v = "P292"
                    Case CmcMotors.Z
                        v = "P293"
                    Case CmcMotors.R
                        If type = 1 Then
                            v = "P361"
                            Value = 1 / Value
                        ElseIf type = 2 Then
                            v = "P292"
                        ElseIf type = 3 Then
                            v = "P290"
                        End If
                    Case Else
                        If PHS_Type = 1 Then
                            If n = CmcMotors.W Then
                                v = "P195"
                            End If

                            If n = CmcMotors.A Then
                                v = "P195"
                            End If
                        End If
                End Select
            End If

            ' After a write the cache is reset to -1, so the next ScaleResBuffered read queries
            ' the controller again; when no variable was chosen the cache is left untouched.
            If v <> "" Then
                SendAssignment(v, Value)
                _scaleResBuffered = -1
            End If
        End Set
    End Property
    'End pair of functions to read/write scale res


    Public ReadOnly Property ScaleResBuffered() As Double
        Get
            ' -1 means nothing is cached or the last write invalidated it, so ScaleRes is queried,
            ' and that query refills the cache. Any other value, including a cached 0, is returned
            ' without controller traffic.
            If (_scaleResBuffered = -1) Then
                Return ScaleRes
            Else
                Return _scaleResBuffered
            End If
        End Get
    End Property

    'Start pair of functions to read/write allowed following error P3x03
    Public Property FollowingErrorLimit() As Double
        Get
            ' Per-motor variable with suffix "03", gated on version 30.25; below the gate the
            ' getter returns 0 and the setter does nothing.
            If (TalkCmc.SoftwareVersion >= 30.25) Then
                Dim v As Double = 0

                v = SendQuery(("P" + (30 + Number).ToString() + "03"))
                Return v
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 30.25) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "03")

                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    'End pair of functions to read/write allowed following error

    'Start pair of functions to read/write Motor type P3x00 for motor A to F
    Public Property MotorType() As Double
        Get
            ' Per-motor variable with suffix "00", gated on version 31.24.
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Return SendQuery(("P" + (30 + Number).ToString() + "00"))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Double)
            If (TalkCmc.SoftwareVersion >= 31.24) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "00")

                If v <> "" Then
                    SendAssignment(v, Value)
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    'End pair of functions to read/write Motor type


    'Start pair of functions to read/write phase position offset
    Public Property PhasePositionOffset() As Double
        Get
            ' Uses the PPMAC-class CPU gate instead of a software version. Other CPUs read -1
            ' rather than 0, and writes are ignored.
            If (_controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                Return SendQuery(("P" + (30 + Number).ToString() + "75"))
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Double)
            If (_controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                Dim v As String = ("P" + (30 + Number).ToString() + "75")
                SendAssignment(v, Value)
            End If
        End Set
    End Property
    'End pair of functions to read/write phase position offset

    'Start pair of functions to read/write actual phase position
    Public Property ActualPhasePosition() As Double
        Get
            ' Reads an M-variable with suffix "71" instead of a P-variable; it has the same -1
            ' return and ignored writes on other CPUs.
            If (_controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                Return SendQuery(("M" + (30 + Number).ToString() + "71"))
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Double)
            If (_controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC) Then
                Dim v As String = ("M" + (30 + Number).ToString() + "71")
                SendAssignment(v, Value)
            End If
        End Set
    End Property
    'End pair of functions to read/write actual phase position

    'CmcAxis Start pair of functions to read/write deadband size P3x65
    Default Public Property DeadbandSize(ByVal axis As CmcAxes) As Double
        Get
            ' Default indexed property. The matching axis supplies the raw value, with the last
            ' match in the list winning; if no axis matches, the raw value stays 0 and the result
            ' is 0.
            Dim ixx65 As Double

            For Each a As Axis In _axes
                If a.Number = axis Then
                    ixx65 = a.Ixx65DeadbandSize
                End If

            Next

            ' The equality test means only exactly PPMAC skips the division by 16. For example, on
            ' other CPUs a raw value of 32 with ScaleRes 0.0005 gives 32 × 0.0005 / 16 = 0.001.
            ' ScaleRes here is the querying getter, not the buffered value.
            If _controller.CpuType = brileLin.Driver.PmacTypes.PPMAC Then
                Return ixx65 * ScaleRes
            Else
                Return ((ixx65 * ScaleRes) / 16)
            End If

        End Get
        Set(ByVal value As Double)
            Dim IxxValue As Double

            ' A zero scale writes a raw value of 0 instead of dividing. The ScaleRes getter may
            ' run twice in this chain, querying the controller each time; for example 0.001 with
            ' ScaleRes 0.0005 on a non-PPMAC CPU gives 0.001 × 16 / 0.0005 = 32.
            If ScaleRes = 0 Then
                IxxValue = 0
            ElseIf _controller.CpuType = brileLin.Driver.PmacTypes.PPMAC Then
                IxxValue = value / ScaleRes
            Else
                IxxValue = ((value * 16) / ScaleRes)
            End If

            For Each a As Axis In _axes
                If a.Number = axis Then
                    ' Every axis with the requested number is updated; if none matches, the value
                    ' is discarded.
                    a.Ixx65DeadbandSize = IxxValue
                End If
            Next
        End Set
    End Property
    'CmcAxis End pair of functions to read/write deadband size

    'CmcAxis Start pair of functions to read/write deadband gain factor
    Public Property DeadbandGainFactor(ByVal axis As CmcAxes) As Double
        Get
            Dim ixx64 As Double

            For Each a As Axis In _axes
                If a.Number = axis Then
                    ixx64 = a.Ixx64DeadbandGainFactor
                End If
            Next

            ' On CPUs other than PPMAC the raw value is offset by 16 and scaled by 1/16, so raw 0
            ' reads as 1 and raw 16 reads as 2; PPMAC returns the raw value as is.
            If _controller.CpuType = brileLin.Driver.PmacTypes.PPMAC Then
                Return ixx64
            Else
                Return ((ixx64 + 16) / 16)
            End If
        End Get
        Set(ByVal Value As Double)
            Dim IxxValue As Double

            If _controller.CpuType = brileLin.Driver.PmacTypes.PPMAC Then
                IxxValue = Value
            Else
                ' Inverse of the getter's conversion: a factor of 1 stores 0 and a factor of 2
                ' stores 16.
                IxxValue = ((Value * 16) - 16)
            End If

            For Each a As Axis In _axes
                If a.Number = axis Then
                    a.Ixx64DeadbandGainFactor = IxxValue
                End If
            Next
        End Set
    End Property
    'CmcAxis End pair of functions to read/write deadband gain factor


    'Start pair of functions to read/write I2T parameters
    Public Property I2TMaxCurrent() As Double
        Get
            ' Unlike most properties here, there is no version or CPU gate; the suffix "37"
            ' variable is always queried.
            Return SendQuery(("P" & 30 + Number & "37"))
        End Get
        Set(ByVal value As Double)
            SendAssignment(("P" & 30 + Number & "37"), value)
        End Set
    End Property

    'Start pair of functions to read/write I2T nominal current
    Public Property I2TNomCurrent() As Double
        Get
            ' Same ungated pattern, with suffix "36".
            Return SendQuery(("P" & 30 + Number & "36"))
        End Get
        Set(ByVal value As Double)
            SendAssignment(("P" & 30 + Number & "36"), value)
        End Set
    End Property
    'End pair of functions to read/write I2T nominal current

    'Start pair of functions to read/write I2T time
    Public Property I2TTime() As Double
        Get
            ' Same ungated pattern, with suffix "38".
            Return SendQuery(("P" & 30 + Number & "38"))
        End Get
        Set(ByVal value As Double)
            SendAssignment(("P" & 30 + Number & "38"), value)
        End Set
    End Property
    'End pair of functions to read/write I2T parameters

    'Start pair of functions to read/write commutation phase angle P3x72
    Public Property CommutationPhaseAngle() As Integer
        Get
            Dim v As Double

            ' Selects axes by testing the CurrentLoop bit with And, so combined flag values also
            ' match; the last matching axis wins. The labeling routine sets some axis types to
            ' CurrentLoop, so its earlier runs affect which axis is read, and with no match v
            ' stays 0.
            For Each a As Axis In _axes
                If (a.Type And CmcAxisType.CurrentLoop) = CmcAxisType.CurrentLoop Then
                    v = a.Ixx72CommutationPhaseAngle
                End If
            Next

            ' 2048 raw units make one full turn; for example 512 becomes 90 degrees, and 1536
            ' becomes 270, which the wrap below turns into -90.
            v = v / 2048 * 360
            v = System.Math.Round(v)

            ' just to be sure
            If v > 180.0 Then v -= 360.0
            If v < -180.0 Then v += 360.0

            Return System.Math.Round(v)
        End Get

        Set(value As Integer)
            Dim Ixx72 As Double
            ' Degrees back to raw units, so -90 gives -512. CPUs other than PPMAC add 2048 to
            ' negative results, giving 1536, while PPMAC keeps the negative value.
            Ixx72 = (value / 360) * 2048

            Ixx72 = System.Math.Round(Ixx72)
            If (_controller.CpuType <> brileLin.Driver.PmacTypes.PPMAC) Then
                If (Ixx72 < 0) Then
                    Ixx72 += 2048
                End If

            End If
            ' The same raw angle is written to every current-loop axis, not just one.
            For Each a As Axis In _axes
                If (a.Type And CmcAxisType.CurrentLoop) = CmcAxisType.CurrentLoop Then
                    a.Ixx72CommutationPhaseAngle = Ixx72
                End If

            Next
        End Set
    End Property
    'End pair of functions to read/write commutation phase angle

    'Start pair of functions to read/write drive mode P3x15
    Public Property DriveMode() As Integer
        Get
            ' Reads the same P3x15 variable that the labeling routine treats as Ext for motors 1
            ' to 4. On that path, writing 1 here makes the next Name read end in "(EXT)" and sets
            ' the motor's axis to Unknown.
            If _controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC Then
                Return (SendQuery(("P" & (30 + n) & "15")))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If _controller.CpuType >= brileLin.Driver.PmacTypes.PPMAC Then
                SendAssignment(("P" & (30 + Number) & "15"), Value)
            End If

        End Set
    End Property
    'End pair of functions to read/write drive mode

    'Start pair of functions to read/write overtorque setting for D/E motors
    Public Property Overtorque() As Boolean
        Get
            ' Only motors D and E have an overtorque variable; any other motor reads False without
            ' a query.
            If n = CmcMotors.D Then
                Dim val As Double
                val = SendQuery("M743")
                If val > 0 Then Return True
                Return False
            End If
            If n = CmcMotors.E Then
                Dim val As Double
                val = SendQuery("M747")
                If val > 0 Then Return True
                Return False
            End If
            Return False
        End Get

        Set(value As Boolean)
            ' The flag is written as the text "1" or "0", and for motors other than D and E the
            ' write is ignored.
            Dim v As String
            If value Then
                v = "1"
            Else
                v = "0"
            End If
            If n = CmcMotors.D Then
                SendAssignment("M743", v)
                Return
            End If
            If n = CmcMotors.E Then
                SendAssignment("M747", v)
                Return
            End If
        End Set
    End Property
    'End pair of functions to read/write overtorque setting for D/E motors

    'Start pair of functions to read/write Polepairs P3x70
    Public Property PolePairs() As Integer

        Get
            ' Ungated per-motor variable with suffix "70".
            Return SendQuery(("P" & 30 + Number & "70"))
        End Get
        Set(ByVal value As Integer)
            SendAssignment(("P" & 30 + Number & "70"), value)
        End Set
    End Property
    'End pair of functions to read/write Polepairs

    'Start pair of functions to read/write phase finding setup
    Public Property PhaseFindingOutputValue() As Integer

        Get
            ' Ungated per-motor variable with suffix "73".
            Return SendQuery(("P" & 30 + Number & "73"))
        End Get
        Set(ByVal value As Integer)
            SendAssignment(("P" & 30 + Number & "73"), value)
        End Set
    End Property

    'Start pair of functions to read/write phase finding setup
    Public Property PhaseFindingTime() As Integer

        Get
            ' Ungated per-motor variable with suffix "74".
            Return SendQuery(("P" & 30 + Number & "74"))
        End Get
        Set(ByVal value As Integer)
            SendAssignment(("P" & 30 + Number & "74"), value)
        End Set
    End Property
    'End pair of functions to read/write phase finding parameter


    Public Sub Enable()
        ' Each enabled axis's command is prepended, so the last axis in the list comes first in
        ' the sent string. Velocity-loop axes get "J=0" and others "J/"; for example axis 1 in
        ' position loop followed by axis 2 in velocity loop gives "#2J=0#1J/".
        Dim s As String
        For Each a As Axis In _axes
            If a.Enabled Then
                If (a.Type And CmcAxisType.VelocityLoop) = CmcAxisType.VelocityLoop Then
                    s = "#" & CStr(a.Number) & "J=0" & s
                Else
                    s = "#" & CStr(a.Number) & "J/" & s
                End If
            End If
        Next
        ' With no enabled axes s stays Nothing and nothing is sent; VB string comparison treats
        ' Nothing and the empty string alike.
        If s = Nothing Then Exit Sub
        Controller.Send(s)

    End Sub

    ''' <summary>
    ''' Acts only on the first axis with the given number. On PPMAC a disabled axis sends nothing;
    ''' on other CPUs the Enabled flag and the velocity-loop type are ignored, so axis 3 in open
    ''' loop sends "#3O0".
    ''' </summary>
    Public Sub Enable(ByVal axis As CmcAxes, Optional ByVal open_loop As Boolean = False)
        Dim s As String = Nothing
        For Each a As Axis In _axes
            If a.Number = axis Then
                If _controller.CpuType = brileLin.Driver.PmacTypes.PPMAC Then
                    If a.Enabled Then
                        If open_loop Then
                            ' The PPMAC open-loop command uses "out0" where other CPUs use "O0".
                            s = "#" & CStr(a.Number) & "out0"
                        ElseIf (a.Type And CmcAxisType.VelocityLoop) = CmcAxisType.VelocityLoop Then
                            s = "#" & CStr(a.Number) & "J=0" & s
                        Else
                            s = "#" & CStr(a.Number) & "J/" & s
                        End If
                    End If
                Else
                    If open_loop Then
                        s = "#" & CStr(a.Number) & "O0"
                    Else
                        s = "#" & CStr(a.Number) & "J/"
                    End If
                End If
                ' Stops at the first match, so duplicate axis numbers later in the list are never
                ' commanded.
                Exit For
            End If
        Next
        If s = Nothing Then Exit Sub
        Controller.Send(s)

    End Sub

    ''' <summary>
    ''' Unlike Enable, every axis is killed whatever its Enabled flag, in list order; for example
    ''' axes 1 and 2 give "#1K#2K".
    ''' </summary>
    Public Sub Kill()
        Dim s As String

        For Each a As Axis In _axes
            s = s & "#" & CStr(a.Number) & "K"
        Next
        ' An empty axis list leaves s as Nothing, so no command is sent.
        If s = Nothing Then Exit Sub
        Controller.Send(s)

    End Sub
End Class
