' Runs the positioning/measuring ramp test on the selected motor and records the velocity and
' position extremes of each test phase. OnStart derives trajectory limits from the CNC mode maxima
' and the service-setting percentages, and asks the user to confirm any override. It then
' downloads an embedded motion program with the brake placeholders filled in and sets that
' program's controller variables. Next it narrows the coordinate-system motor list to the tested
' axis, starts a data gather and polls until a plot name arrives or cancel is set, then restores
' the motor list. The gathered series are charted, exported as CSV and scanned by their M84 phase
' value to fill pData for the axis, while MotorSelected sets rotaryFlag beforehand and OnKill sets
' the cancel flag that ends the wait.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports Vallerix.Cmm
Imports Vallerix.Cmm.Driver
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Toolbox
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Wizzard
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Driver

''' <summary>
''' Report page built on RepContent; its overridden properties give the key, title and panel
''' requirements that RepContent reads.
''' </summary>
Public Class ReportPosMes
    Inherits RepContent

    ''' <summary>
    ''' Shared, so every instance returns the same value from Key.
    ''' </summary>
    Public Shared ClassKey As Integer = 10
    ''' <summary>
    ''' Result record that keeps CSV data, chart images and min/max values per axis across runs;
    ''' OnDataCollectionChanged puts it into the shared data collection.
    ''' </summary>
    Private pData As New ReportPosMesData
    ''' <summary>
    ''' Chooses in OnStart between the trapezoid formulas with the Report_PosMes program and the
    ''' advanced formulas with the Report_PosMes_PVT program.
    ''' </summary>
    Private linear_flag As Boolean
    ''' <summary>
    ''' Set by MotorSelected and read by OnStart to pick "rev", "deg" or "mm" as the unit label.
    ''' </summary>
    Private rotaryFlag As Boolean
    ''' <summary>
    ''' Controller I-variable values queried at each start, the ip set for pAxis and the iv set for
    ''' vAxis; ip08 and iv08 are passed to CreateDataItemSetMoves.
    ''' </summary>
    Private ip08 As Integer
    Private iv08 As Integer
    Private ip09 As Integer
    Private iv09 As Integer
    Private ip60 As Integer
    Private iv60 As Integer
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Handlers are removed before the values are re-read and added back afterwards, so the re-read
    ''' cannot trigger them part way through.
    ''' </summary>
    Protected Overrides Sub MotorSelected()
        RemoveHandlers()

        ReadValues()
        ' VB evaluates And before Or, so this reads (A with the rotary option enabled) Or D Or E:
        ' axis A counts as rotary only when that option is on, while D and E always do. Example:
        ' pAxis = A with RotEnable False gives rotaryFlag False, and the run labels units "mm".
        If pAxis = CmcAxes.A And talkCmc.Options.Rotary.RotEnable Or pAxis = CmcAxes.D Or pAxis = CmcAxes.E Then
            rotaryFlag = True
        Else
            rotaryFlag = False
        End If

        AddHandlers()
    End Sub
    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorStatusNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsBrakeSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorControlsNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsTwinDriveNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Positioning / Measuring"
        End Get
    End Property
    Public Overrides ReadOnly Property Dispatch_Thread_Time As Integer
        Get
            Return 500
        End Get
    End Property
    ''' <summary>
    ''' Keeps pData in the shared collection exactly once, however often the collection changes.
    ''' </summary>
    Protected Overrides Sub OnDataCollectionChanged()
        If Not pDataCollection.Contains(pData) Then
            pDataCollection.Add(pData)
        End If

    End Sub
    Public Overrides Sub OnDoJob()
        Start_PerformClick()
    End Sub

    ''' <summary>
    ''' Besides sending M85=0, sets cancel, which is what ends the polling loop in OnStart.
    ''' </summary>
    Protected Overrides Sub OnKill()
        talkCmc.Controller.Send("M85=0")
        abort = True
        cancel = True
    End Sub
    ''' <summary>
    ''' All trajectory set-up, the program download and the gather start happen only when the ramp
    ''' tab is selected. With any other tab, auto stays False, plot_time stays 0, the motor list is
    ''' left alone and no gather is started.
    ''' </summary>
    Protected Overrides Sub OnStart()
        'Start report
        Dim max As Integer 'Number of motors
        Dim plot_time As Single 'End of plot time
        Dim pam As Double 'positive Acceleration Distance
        Dim pee As Double 'positive End Velocity Distance
        Dim pbt As Double 'positive End Velocity Time
        Dim nam As Double 'negative Acceleration Distance
        Dim nee As Double 'negative End Velocity Distance
        Dim nbt As Double 'negative End Velocity Time
        Dim nramp As Double 'negative Ramp Position distance
        Dim pap As Double 'positive Acceleration Time
        Dim pve As Double 'positive Ramp End Velocity
        Dim nap As Double 'negative Acceleration Time
        Dim pae As Double 'positive Ramp End Acceleration
        Dim ndt As Double 'negative Ramp Time
        Dim dtime As Double 'delta time in sec. between two samples
        Dim auto As Boolean
        Dim vmax_VelMax As Double 'used measuring velocity
        Dim vmax_VelMin As Double 'used positioning velocity
        Dim y_apx As Double
        Dim y_vxx As Double
        Dim k As Integer
        Dim pc1_measx1 As Integer
        Dim pc2_measx12 As Integer
        Dim pk_measx1 As Integer
        Dim pk_measx12 As Integer
        Dim pc1_measx As Integer
        Dim pc2_measx As Integer
        Dim pk_measx As Integer
        Dim pk_measx2 As Integer
        Dim y_max_meapx1 As Double
        Dim y_max_meapx12 As Double
        Dim y_max_meapx As Double
        Dim y_max_meapx2 As Double
        Dim y_min_meapx1 As Double
        Dim y_min_meapx12 As Double
        Dim y_min_meapx As Double
        Dim y_min_meapx2 As Double
        Dim y_max_measx1 As Double
        Dim y_max_measx12 As Double
        Dim y_max_measx As Double
        Dim y_max_measx2 As Double
        Dim y_min_measx1 As Double
        Dim y_min_measx12 As Double
        Dim y_min_measx As Double
        Dim y_min_measx2 As Double
        lMotorStatus.Text = "..."
        ' Only warns: the run continues after the box is closed, whether or not servo power has
        ' been switched on.
        If talkCmc.IsServoPowerOn = False Then
            MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, Report.source & "-Report " & Title)
        End If
        ReadValues() 'update all parameter

        Dim amax_VelMax As Double 'used measuring acceleration
        Dim amax_VelMin As Double 'used positioning acceleration
        Dim brakeClose As String
        Dim brakeRelease As String 'Brake Close Release Motor movement if closed
        Dim dAxis As String
        Dim mtList() As String 'Motor lists
        Dim di As IDataItem
        Dim currentDataItemSet As String
        Dim dist_magn As Double 'positioning + measuring magnitude
        Dim ndist As Double
        Dim pdist As Double
        Dim units As String 'rev or deg
        Dim dvel As String
        Dim scaleRes As Double
        Dim bList() As String

        ' Converts unit-per-second limits into the Ixx16/Ixx17 values below, and supplies the
        ' 1/scaleRes factor in the motor definition sent later.
        scaleRes = talkCmc.Motors(motor).ScaleRes

        ' A rotary A axis gets "rev", rotary D and E get "deg", and everything else gets "mm"; the
        ' label appears only in dialogs and in the chart subtitle.
        If rotaryFlag Then
            If pAxis = CmcAxes.A Then
                units = "rev"
            Else
                units = "deg"
            End If
        Else
            units = "mm"
        End If
        talkCmc.Controller.Send(Chr(CtrlChars.S)) 'Stop data echo from controller
        Dim ln As String = Nothing

        ' Chart title; for a motor named X it reads "Positioning / Measuring X Axis".
        dAxis = Title() & " " & talkCmc.Motors(pAxis).Name & " Axis"

        ' With no brake release configured, both strings stay empty, so the ";Release Brake" and
        ' ";Close Brake" lines of the downloaded program are blanked instead of carrying commands.
        brakeClose = ""
        brakeRelease = ""
        If wbs.BrakeRelease <> "" Then 'only if valid brake release is set
            brakeClose = wbs.BrakeClose.Replace("=", "==") ' neccessary because of Wait command
            brakeRelease = wbs.BrakeRelease.Replace("=", "==")
        End If

        If twin_motor <> 0 Then
            If wtd.TwinDriveEnabled = True Then 'twindrive motor

                ' wbs returns the brake commands of the motor last passed to SetMotor. It is
                ' switched to the twin motor to read that motor's commands, then switched back, so
                ' later reads such as BrakeDelay refer to the primary motor again. The twin
                ' commands follow a carriage return so each lands on its own program line.
                Call wbs.SetMotor(twin_motor) 'Set twinmotor brake command
                If wbs.BrakeRelease <> "" Then 'only if valid brake release is set exists
                    brakeClose = brakeClose & vbCr & wbs.BrakeClose.Replace("=", "==")
                    brakeRelease = brakeRelease & vbCr & wbs.BrakeRelease.Replace("=", "==")
                End If
                Call wbs.SetMotor(motor)
            End If
        End If

        Dim mpos_magn As Double 'measuring position return magnitude
        Dim cmd As String
        Dim am As Double 'measurung acceleration
        Dim max_acc As Double
        Dim fJMAX As Double
        Dim ampmax As Double 'maximum measuring acceleration
        Dim vmmax As Double 'maximum measuring velocity
        Dim appmax As Double 'maximum positioning acceleration
        Dim pv As Double 'maximum positioning velocity
        Dim max_vel As Double
        Dim v1Jerk As Double
        Dim msn As MemoryStream
        Dim vm As Double 'measurung velocity
        Dim ap As Double 'positioning acceleration
        Dim vp As Double 'positioning velocity
        Dim btn As MsgBoxResult 'Dialog result
        Dim srd As StreamReader
        Dim swr As StreamWriter
        Dim nep As Double 'negative Ramp End Position
        Dim pep As Double 'positive Ramp End Position
        Dim i As Integer
        Dim i1 As Integer
        Dim csvData As CsvData
        Dim dataChart As DataChart
        Dim dataJitter As Double
        Dim legColl As DataChart
        Dim cImgP As System.Drawing.Image
        Dim imgList As List(Of LineChartSeries)
        Dim seriesPosMesMax As LineChartSeries
        Dim seriesKey As String
        Dim sAxX As LineChartSeries
        Dim sVxX As LineChartSeries
        Dim sAxY As LineChartSeries
        Dim sVxY As LineChartSeries
        Dim velocity_list As List(Of LineChartSeries)
        Dim seriesM84 As LineChartSeries
        Dim dataChartJerkX As DataChart
        Dim cImg As System.Drawing.Image
        Dim velocityImg As List(Of LineChartSeries)
        Dim pk As PointF

        Select Case TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                ' A rotary A axis leaves here, before anything is sent to the controller.
                If pAxis = CmcAxes.A And talkCmc.Options.Rotary.RotEnable Then
                    Exit Sub
                End If

                '  ---------------- Positioning parameters
                pv = talkCmc.Modes.CNC.PositioningVelocityMaximum
                ' Positioning velocity is a percentage of the CNC positioning maximum; 200 at 50
                ' percent gives 100. Positioning acceleration is the maximum itself.
                appmax = talkCmc.Modes.CNC.PositioningAccelerationMaximum
                vp = pv * ServiceSettings.Default.PosMesVelocityPosLinearPercent / 100
                ap = appmax

                '  ---------------- Measuring parameters
                vmmax = talkCmc.Modes.CNC.MeasuringVelocityMaximum
                ampmax = talkCmc.Modes.CNC.MeasuringAccelerationMaximum
                ' Measuring values follow the same rule, using their own percentage setting.
                vm = vmmax * ServiceSettings.Default.PosMesVelocityMesLinearPercent / 100
                am = ampmax

                ' Allowed total move distance; it is compared with the calculated travel further
                ' down.
                mpos_magn = ServiceSettings.Default.DistanceRangeLinear

                'Set limit values for velocities
                If pv > vmmax Then
                    ' max_vel and max_acc hold the larger of the positioning and measuring limits,
                    ' so the program limits written to the axis cover both halves of the move.
                    max_vel = pv
                Else
                    max_vel = vmmax
                End If

                'Set limit values for accelerations
                If appmax > ampmax Then
                    max_acc = appmax
                Else
                    max_acc = ampmax
                End If

                ' Needed for Controller
                v1Jerk = max_vel / (scaleRes * 1000)
                ' Example: max_vel 50 and scaleRes 0.0005 give Ixx16 = 50 / 0.5 = 100;
                ' acceleration is divided by scaleRes * 1000000 in the same way.
                fJMAX = max_acc / (scaleRes * 1000000)
                TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity = v1Jerk 'Change device value
                TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration = fJMAX
                ' Read back so that the values copied to the twin motor are the ones the primary
                ' axis reports, not the computed ones.
                v1Jerk = TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity
                fJMAX = TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration

                If twin_motor <> 0 Then
                    If wtd.TwinDriveEnabled = True Then
                        TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = v1Jerk
                        TalkCmc.Axes(twin_motor).Ixx17MaximumProgramAcceleration = fJMAX
                    End If
                End If

                ' vmax_VelMin is the positioning velocity actually used; the dialog appears only
                ' when the percentage pushes vp above pv.
                vmax_VelMin = vp
                If vp > pv Then
                    bList = New String() {"Desired positioning velocity is greater than the maximum velocity set in the axis settings.", _
                                          vbCrLf & "Press 'Yes' to override maximum velocity, 'No' to try to move with desired velocity or 'Cancel' to abort move.", _
                                          vbCrLf & "Desired velocity: " & vp & " " & units & "/s", _
                                          vbCrLf & "Maximum velocity: " & pv & " " & units & "/s"}
                    btn = MsgBox(String.Concat(bList), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Report.source & "-Report " & Title)
                    ' Yes keeps vp and raises Ixx16 only when vp also exceeds max_vel. No falls
                    ' back to pv, and Cancel sets cancel and returns before any download. Example:
                    ' pv 200 at 120 percent gives vp 240; with a measuring maximum of 150, Yes
                    ' writes 240 / (scaleRes * 1000) to Ixx16.
                    If btn = MsgBoxResult.Yes Then
                        If vp > max_vel Then
                            v1Jerk = vp / (scaleRes * 1000)
                            TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity = v1Jerk
                            If twin_motor <> 0 AndAlso wtd.TwinDriveEnabled Then TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = v1Jerk
                            max_vel = vp
                        End If
                        pv = vp
                    ElseIf btn = MsgBoxResult.No Then
                        vmax_VelMin = pv
                    Else
                        cancel = True
                        Exit Sub
                    End If

                End If

                ' Same dialog and choices for the measuring velocity, so vmax_VelMax ends up as
                ' either vm or vmmax.
                vmax_VelMax = vm
                If vm > vmmax Then
                    bList = New String() {"Desired positioning velocity is greater than the maximum velocity set in the axis settings.", _
                                          vbCrLf & "Press 'Yes' to override maximum velocity, 'No' to try to move with desired velocity or 'Cancel' to abort move.", _
                                          vbCrLf & "Desired velocity: " & vm & " " & units & "/s", _
                                          vbCrLf & "Maximum velocity: " & vmmax & " " & units & "/s"}
                    btn = MsgBox(String.Concat(bList), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Report.source & "-Report " & Title)

                    If btn = MsgBoxResult.Yes Then
                        If vm > max_vel Then
                            v1Jerk = vm / (scaleRes * 1000)
                            TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity = v1Jerk
                            If twin_motor <> 0 AndAlso wtd.TwinDriveEnabled Then TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = v1Jerk
                            max_vel = vm
                        End If
                        vmmax = vm
                    ElseIf btn = MsgBoxResult.No Then
                        vmax_VelMax = vmmax
                    Else
                        cancel = True
                        Exit Sub
                    End If

                End If

                ' The acceleration dialogs mirror the velocity ones. Yes raises Ixx17 when the
                ' value exceeds max_acc, and No falls back to the configured maximum.
                amax_VelMin = ap
                If ap > appmax Then

                    bList = New String() {"Desired positioning acceleration is greater than the maximum acceleration set in the axis settings.", _
                                          vbCrLf & "Press 'Yes' to override maximum acceleration, 'No' to try to move with desired acceleration or 'Cancel' to abort move.", _
                                          vbCrLf & "Desired acceleration: " & ap & " " & units & "/s2", _
                                          vbCrLf & "Maximum acceleration: " & appmax & " " & units & "/s2"}
                    btn = MsgBox(String.Concat(bList), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Report.source & "-Report " & Title)

                    If btn = MsgBoxResult.Yes Then
                        If ap > max_acc Then
                            fJMAX = ap / (scaleRes * 1000000)
                            TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration = fJMAX
                            max_acc = ap
                        End If
                        appmax = ap
                    ElseIf btn = MsgBoxResult.No Then
                        amax_VelMin = appmax
                    Else
                        cancel = True
                        Exit Sub
                    End If
                End If

                amax_VelMax = am
                If am > ampmax Then
                    bList = New String() {"Desired positioning acceleration is greater than the maximum acceleration set in the axis settings.", _
                                          vbCrLf & "Press 'Yes' to override maximum acceleration, 'No' to try to move with desired acceleration or 'Cancel' to abort move.", _
                                          vbCrLf & "Desired acceleration: " & am & " " & units & "/s2", _
                                          vbCrLf & "Maximum acceleration: " & ampmax & " " & units & "/s2"}
                    btn = MsgBox(String.Concat(bList), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, Report.source & "-Report " & Title)
                    If btn = MsgBoxResult.Yes Then
                        If am > max_acc Then
                            fJMAX = am / (scaleRes * 1000000)
                            TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration = fJMAX
                            max_acc = am
                        End If
                        ampmax = am
                    ElseIf btn = MsgBoxResult.No Then
                        amax_VelMax = ampmax
                    Else
                        cancel = True
                        Exit Sub
                    End If

                End If

                ''''<---------------------------------------------------------TRAPEZOID RAMP
                If linear_flag Then
                    ' Trapezoid ramp: pep = 2v/a, and the move is 1.5 * v * pep long, which makes
                    ' pap equal to pdist and leaves pbt at 0. Example: v 100 and a 1000 give pep
                    ' 0.2, pdist 30, pap 30 and pbt 0.
                    pep = 2 * vmax_VelMin / ap
                    pdist = vmax_VelMin * pep * 1.5
                    amax_VelMin = 2 * vmax_VelMin / pep
                    pep = 2 * vmax_VelMin / amax_VelMin
                    pap = 1.5 * pep * vmax_VelMin
                    If pap >= System.Math.Abs(pdist) Then
                        pbt = 0
                    Else
                        pbt = (System.Math.Abs(pdist) - pap) / vmax_VelMin
                    End If

                    ' Same construction for the measuring half; vm 20 and am 500 give nep 0.08 and
                    ' ndist 2.4.
                    nep = 2 * vmax_VelMax / am
                    ndist = vmax_VelMax * nep * 1.5
                    amax_VelMax = 2 * vmax_VelMax / nep
                    nep = 2 * vmax_VelMax / amax_VelMax
                    nam = 1.5 * nep * vmax_VelMax
                    If nam >= System.Math.Abs(ndist) Then
                        nbt = 0
                    Else
                        nbt = (System.Math.Abs(ndist) - nam) / vmax_VelMax
                    End If

                    ' In milliseconds, each half adds 2 * (constant-velocity time + 2 * ramp time)
                    ' * 1000, and twice BrakeDelay is added on top. With the examples above: 2 *
                    ' 0.4 * 1000 + 2 * 0.16 * 1000 = 1120, plus 2 * BrakeDelay.
                    plot_time = 2 * (pbt + 2 * pep) * 1000 + 2 * (nbt + 2 * nep) * 1000 + 2 * wbs.BrakeDelay
                Else

                    '<---------------------------------------------------------ADVANCED RAMP
                    dtime = 0.05 'Sample time in seconds
                    ' Advanced ramp: a 0.05 s sample time and 0.5 end slopes, which are also sent
                    ' to the controller below, multiplied by 1000.
                    pve = 0.5 'Ramp End Velocity
                    pae = 0.5 'Ramp End Acceleration

                    amax_VelMin = ap
                    ' Worked example with vp 100, ap 1000, vm 20, am 500: pap 0.2, pam 10, pee 5,
                    ' pbt 50; nap 0.16, nam 9.6, nee 1, nbt 10, ndt 0.08, nramp 0.8.
                    pap = 2 * vmax_VelMin / amax_VelMin 'acceleration Time
                    pam = vmax_VelMin * pap / 2 'Acceleration Distance
                    pee = dtime * vmax_VelMin 'End Velocity Distance
                    pbt = vmax_VelMin * pve 'End Velocity Time
                    ' The negative-direction acceleration covers only the drop from positioning to
                    ' measuring velocity. nap therefore uses vmax_VelMin minus vmax_VelMax, and
                    ' nam adds the distance covered at measuring velocity to the triangle above
                    ' it.
                    nap = 2 * (vmax_VelMin - vmax_VelMax) / amax_VelMin 'Acceleration Time
                    nam = nap * vmax_VelMax + nap * (vmax_VelMin - vmax_VelMax) / 2 'Acceleration Distance
                    amax_VelMax = am
                    nee = dtime * vmax_VelMax 'End Velocity Distance
                    nbt = vmax_VelMax * pae 'End Velocity Time
                    ndt = 2 * vmax_VelMax / amax_VelMax 'Rampe,Position
                    nramp = vmax_VelMax * ndt / 2 'Rampe,Position dist

                    ' With the example values, pdist = 10 + 10 + 50 = 70 and ndist = 9.6 + 2 + 10
                    ' + 0.8 = 22.4.
                    pdist = pam + 2 * pee + pbt 'Position distance
                    ndist = nam + 2 * nee + nbt + nramp 'Position distance

                    ' Example: (0.2 + 0.2 + 0.5 + 0.16 + 0.5 + 0.08) * 1000 * 2 = 3280, plus twice
                    ' BrakeDelay.
                    plot_time = (pap + 4 * dtime + pve + nap + pae + ndt) * 1000 * 2 + 2 * wbs.BrakeDelay
                End If

                ' Total travel of both directions: 70 + 22.4 = 92.4 in the example, so the
                ' distance range must be at least 92.4 to avoid the dialog.
                dist_magn = pdist + ndist
                If mpos_magn < dist_magn Then
                    bList = New String() {"The calculated move distance by the velocity and acceleration set in report settings is greater than the moves distance range. Do you want to move and increase the moves distance range?", _
                                          vbCrLf & "Move distance = " & dist_magn & "[" & units & "]", vbCrLf & vbCrLf & "'Cancel' to abort move."}
                    btn = MsgBox(String.Concat(bList), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Report.source & "-Report " & Title)

                    ' OK stores the calculated travel as the new range setting and continues;
                    ' Cancel ends the run before the download.
                    If btn = MsgBoxResult.Ok Then
                        If pAxis = CmcAxes.A And talkCmc.Options.Rotary.RotEnable Then
                            ServiceSettings.Default.DistanceRangeRotary = dist_magn
                        Else
                            ServiceSettings.Default.DistanceRangeLinear = dist_magn
                        End If
                    Else
                        cancel = True
                        Exit Sub
                    End If
                End If

                'This string is loaded into the chart subtitle.
                ln = " d=" & dist_magn & "[" & units & "] vp=" & vmax_VelMin & "[" & units & "/s] ap=" & amax_VelMin & "[" & units & "/s²] vm=" & vmax_VelMax & "[" & units & "/s] am=" & amax_VelMax & "[" & units & "/s²]"

                ' The program text comes from the embedded resource that matches the ramp type and
                ' is rewritten line by line into a memory stream.
                If linear_flag Then
                    srd = New StreamReader(New MemoryStream(My.Resources.Report_PosMes))
                Else
                    srd = New StreamReader(New MemoryStream(My.Resources.Report_PosMes_PVT))
                End If

                msn = New MemoryStream
                swr = New StreamWriter(msn)

                While srd.EndOfStream = False
                    cmd = srd.ReadLine

                    ' Brake placeholders are replaced by the commands built above, or by an empty
                    ' string when no brake release is configured.
                    cmd = cmd.Replace(";Release Brake", brakeRelease)
                    cmd = cmd.Replace(";Close Brake", brakeClose)

                    swr.WriteLine(cmd)
                    ' Flushing after each line keeps the writer's buffer empty, so the base stream
                    ' holds the whole program when it is passed to DownloadFile.
                    swr.Flush()

                End While

                ' The reader and the streams are closed only after DownloadFile has been given the
                ' stream.
                Call talkCmc.DownloadFile(swr.BaseStream)
                swr.Close()
                srd.Close()
                msn.Close()

                ' Marks that a program was downloaded; the motor-list rewrite below and its
                ' restore after the gather both depend on it.
                auto = True ' Execute Program

                ' The trapezoid program receives four P variables. The PVT program receives every
                ' time and distance computed above, with times multiplied by 1000.
                If linear_flag Then
                    'Positioning velocity
                    talkCmc.Controller.SendAssignment("P891", vmax_VelMin)

                    'Positioning acceleration
                    talkCmc.Controller.SendAssignment("P898", amax_VelMin)

                    'Measuring velocity
                    talkCmc.Controller.SendAssignment("P896", vmax_VelMax)

                    'Measuring Acceleration
                    talkCmc.Controller.SendAssignment("P899", amax_VelMax)
                Else
                    ''''<---------------------------------------------------------ADVANCED RAMP 
                    talkCmc.Controller.SendAssignment("P2681", vmax_VelMin) 'velocity for positive trajectory
                    talkCmc.Controller.SendAssignment("P2682", amax_VelMin) 'acceleration
                    talkCmc.Controller.SendAssignment("P2691", vmax_VelMax) 'velocity for negative trajectory
                    talkCmc.Controller.SendAssignment("P2692", amax_VelMax) 'acceleration
                    talkCmc.Controller.SendAssignment("P2600", dtime * 1000) 'Sample time in milliseconds
                    talkCmc.Controller.SendAssignment("P2688", pve * 1000) 'Velocity slope ramp end velocity
                    talkCmc.Controller.SendAssignment("P2697", pae * 1000) 'Acceleration slope ramp end acceleration
                    talkCmc.Controller.SendAssignment("P2684", pap * 1000) 'Time from 0 to acceleration
                    talkCmc.Controller.SendAssignment("P2685", pam) 'Acceleration distance
                    talkCmc.Controller.SendAssignment("P2686", pee) 'end velocity distance
                    talkCmc.Controller.SendAssignment("P2687", pbt) 'end velocity time
                    talkCmc.Controller.SendAssignment("P2664", nap * 1000) 'Time from 0 to acceleration
                    talkCmc.Controller.SendAssignment("P2665", nam) 'Acceleration distance
                    talkCmc.Controller.SendAssignment("P2693", nee) 'end velocity distance
                    talkCmc.Controller.SendAssignment("P2694", ndt * 1000) 'ramp time
                    talkCmc.Controller.SendAssignment("P2695", nramp) 'ramp distance
                    talkCmc.Controller.SendAssignment("P2696", nbt) 'end velocity time
                    talkCmc.Controller.SendAssignment("P2697", pae * 1000) 'Acceleration slope ramp end acceleration
                End If

                ' Both program types receive the brake delay read from wbs after it was switched
                ' back to the primary motor.
                talkCmc.Controller.SendAssignment("P889", wbs.BrakeDelay) 'Brake activating Delay
        End Select

        ' Queried on every start, whatever tab is selected. The axis number goes between "I" and
        ' the suffix, so axis 3 gives "I308".
        ip08 = talkCmc.Controller.SendQuery("I" & Val(pAxis) & "08") 'Only for SetMoves Data(Selected motor)
        ip09 = talkCmc.Controller.SendQuery("I" & Val(pAxis) & "09")
        ip60 = talkCmc.Controller.SendQuery("I" & Val(pAxis) & "60")
        iv08 = talkCmc.Controller.SendQuery("I" & Val(vAxis) & "08") 'Only for SetMoves Data(vAxis)
        iv09 = talkCmc.Controller.SendQuery("I" & Val(vAxis) & "09")
        iv60 = talkCmc.Controller.SendQuery("I" & Val(vAxis) & "60")


        ' Two-digit motor tag: axis 3 gives "M03" and the data item set "Report.Moves.M03".
        dvel = "M" & Val(pAxis).ToString("00")
        currentDataItemSet = "Report.Moves." & dvel
        CreateDataItemSetMoves(currentDataItemSet, dvel, units, scaleRes, ip08, iv08)

        ' The current coordinate-system motor definitions are saved so the run can use only the
        ' tested axis and its twin; they are written back after the gather.
        mtList = Nothing
        If auto = True Then
            max = talkCmc.Motors.MaxNumber
            If max > 0 Then
                ' Sized max + 1 so motor numbers 1 to max index it directly; entry 0 stays unused.
                ReDim mtList(max)

                For i = 1 To max
                    ' Each reply is that motor's current definition, kept for the restore loop
                    ' after the gather.
                    mtList(i) = talkCmc.Controller.Send("&" & cs & "#" & i & "->") 'Send back each name
                Next i

                talkCmc.Controller.Send("&" & cs & "UNDEFINE") 'Free list variable

                talkCmc.Controller.Send("&" & cs & "A") 'Clear List

                ' The tested axis is defined as 1/scaleRes X; scaleRes 0.0005 gives a factor of
                ' 2000. An enabled twin motor is mapped to X with the same factor.
                talkCmc.Controller.Send("&" & cs & "#" & pAxis & "->" & talkCmc.Controller.DoubleToString(1 / scaleRes) & "X")
                If twin_motor <> 0 Then
                    If wtd.TwinDriveEnabled = True Then 'Twin drive motor
                        talkCmc.Controller.Send("&" & cs & "#" & twin_pAxis & "->" & talkCmc.Controller.DoubleToString(1 / scaleRes) & "X")
                    End If
                End If
            End If
        End If

        ' Sample count and duration for the gather; plot_time is 0 unless the ramp tab computed
        ' it.
        TalkDG.DataItemSetSelected.Samples = ServiceSettings.Default.PlotSamples
        TalkDG.DataItemSetSelected.Time = plot_time 'End of plot time


        ' Axes are killed before the PLC or joystick commands are sent, and again once the gather
        ' has ended.
        Call KillAxes()

        ' Firmware 30 and later uses PLC 23 for D and E and joystick enables for the other axes.
        ' Older firmware disables PLC 11 for the run and re-enables it after the gather.
        If swver >= 30 Then
            Select Case pAxis
                Case CmcAxes.D, CmcAxes.E
                    ' P981 is cleared before PLC 23 starts, and the 3 s sleep holds the run before
                    ' the motor-list, M603 and gather steps.
                    talkCmc.Controller.Send("P981=0enableplc23") 'Start position meas. program
                    System.Threading.Thread.Sleep(3000)

                Case Else
                    ' Joystick is enabled on vAxis as well as pAxis, and an enabled twin drive
                    ' adds its own pair.
                    talkCmc.Controller.Send("#" & vAxis & "J/" & "#" & pAxis & "J/") 'enable Joystick

                    If twin_motor <> 0 Then
                        If wtd.TwinDriveEnabled = True Then
                            talkCmc.Controller.Send("#" & twin_vAxis & "J/" & "#" & twin_pAxis & "J/") 'enable Joystick
                        End If
                    End If


            End Select
        Else
            talkCmc.Controller.Send("displc11") 'disable PLC 11

            talkCmc.Controller.Send("#" & pAxis & "J/") 'Enable Joystick
            If twin_motor <> 0 Then
                If wtd.TwinDriveEnabled = True Then
                    talkCmc.Controller.Send("#" & twin_pAxis & "J/") 'Enable Joystick
                End If
            End If
        End If

        talkCmc.Controller.Send("&" & cs & "%100")
        ' M603 stays at 1 for the whole gather and is returned to 0 as soon as the wait loop ends.
        talkCmc.Controller.SendAssignment("M603", 1)

        ' Both are cleared so the wait loop and the result section see only values produced by
        ' this gather.
        plot_name = Nothing
        dataItems = Nothing

        Select Case TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                If swver >= 30 Then
                    ' The program command string differs by firmware version; P899 and the
                    ' remaining arguments are the same in both calls.
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "ABR900", "P899", "1" _
                                  , "0", "3", AddressOf talkDG_GatherAbort)
                Else
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "B900R GAT", "P899", "1" _
                                  , "0", "3", AddressOf talkDG_GatherAbort)
                End If

        End Select

        ' Polls every 10 ms and pumps the message loop so the form stays responsive and a Kill can
        ' set cancel. The loop ends when plot_name is filled in or cancel is set.
        Do
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
        Loop Until plot_name IsNot Nothing Or cancel = True

        talkCmc.Controller.SendAssignment("M603", 0)

        Call KillAxes()

        'Restore motor list
        If auto AndAlso max > 0 Then

            ' Restored under the same condition as the save, so mtList is read only when it was
            ' filled.
            talkCmc.Controller.Send("&" & cs & "UNDEFINE") 'Free Motor List Variable
            For i1 = 1 To max
                talkCmc.Controller.Send("&" & cs & "#" & i1 & "->" & mtList(i1))
            Next i1

        End If
        ' Only older firmware had PLC 11 disabled, so only that branch re-enables it.
        If swver >= 30 Then
        Else
            talkCmc.Controller.Send("enaplc11")
        End If

        ' Results are processed only when the gather delivered data items; otherwise pData keeps
        ' whatever earlier runs stored.
        If dataItems IsNot Nothing Then
            velocity_list = New List(Of LineChartSeries)
            For Each di In dataItems.Values
                ' Series are cached in LineChartSeries.Series under a key built from item name and
                ' plot name. An existing series is reused; otherwise a new one is built from the
                ' current data item set.
                seriesKey = LineChartSeries.GetKey(di.Name, plot_name)
                If LineChartSeries.Series.ContainsKey(seriesKey) Then
                    seriesPosMesMax = LineChartSeries.Series.Item(seriesKey)
                Else
                    seriesPosMesMax = New LineChartSeries(currentDataItemSet, di.Name, plot_name)
                End If
                velocity_list.Add(seriesPosMesMax)
            Next
            ' Sorted before charting, so the chart and the CSV taken from it follow the series'
            ' own sort order.
            velocity_list.Sort()
            dataChart = New DataChart
            dataChart.SetData(dAxis, ln, Now, velocity_list)

            ' The CSV is taken from the chart of all gathered items, so it holds every series, not
            ' only the four drawn in the images below.
            csvData = New CsvData(dataChart.LineChart.GetStringCsv)

            'PosMes Axis
            seriesKey = LineChartSeries.GetKey(dicp, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                sAxY = LineChartSeries.Series(seriesKey)
            Else
                sAxY = New LineChartSeries(currentDataItemSet, dicp, plot_name)
            End If
            'PosMes Axis
            seriesKey = LineChartSeries.GetKey(diap, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                sAxX = LineChartSeries.Series(seriesKey)
            Else
                sAxX = New LineChartSeries(currentDataItemSet, diap, plot_name)
            End If

            'PosMes Axis
            seriesKey = LineChartSeries.GetKey(dicv, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                sVxY = LineChartSeries.Series(seriesKey)
            Else
                sVxY = New LineChartSeries(currentDataItemSet, dicv, plot_name)
            End If
            'PosMes Axis
            seriesKey = LineChartSeries.GetKey(diav, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                sVxX = LineChartSeries.Series(seriesKey)
            Else
                sVxX = New LineChartSeries(currentDataItemSet, diav, plot_name)
            End If


            seriesKey = LineChartSeries.GetKey(dim84, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                seriesM84 = LineChartSeries.Series(seriesKey)
            Else
                seriesM84 = New LineChartSeries(currentDataItemSet, dim84, plot_name)
            End If


            ' Two legend-less 800 x 600 images are rendered: velocity from sVxY with sVxX, and
            ' position from sAxY with sAxX.
            velocityImg = New List(Of LineChartSeries)
            dataChartJerkX = New DataChart
            velocityImg.Add(sVxY)
            velocityImg.Add(sVxX)
            sVxY.Format.Visible = True
            sVxX.Format.Visible = True
            dataChartJerkX.SetData(dAxis, ln, Now, velocityImg)

            dataChartJerkX.LineChart.Legend.Visible = False
            cImg = dataChartJerkX.LineChart.GetImage(New System.Drawing.Size(800, 600))


            imgList = New List(Of LineChartSeries)
            legColl = New DataChart

            imgList.Add(sAxY)
            imgList.Add(sAxX)
            sAxY.Format.Visible = True
            sAxX.Format.Visible = True
            legColl.SetData(dAxis, ln, Now, imgList)
            legColl.LineChart.Legend.Visible = False

            cImgP = legColl.LineChart.GetImage(New System.Drawing.Size(800, 600))

            ' Each M84 value marks the phase of its sample, and k is the sample index used to read
            ' sVxX and sAxX at the same position. Codes 1, 11, -1 and -11 reset four min/max sets;
            ' 4, 14, -4 and -14 accumulate into them; 5, 15, -5 and -15 record a sample index.
            For Each pk In seriesM84.Data.Values
                dataJitter = pk.Y
                ' dataJitter is a Double compared exactly with whole numbers, so only samples
                ' whose M84 value equals one of the codes take part.
                Select Case dataJitter
                    ' Reset to opposite extremes so the first accumulated sample sets both min and
                    ' max. A phase that has accumulating samples but no reset sample starts from 0
                    ' instead.
                    Case 1
                        y_max_measx = Double.MinValue
                        y_min_measx = Double.MaxValue

                        y_max_meapx = Double.MinValue
                        y_min_meapx = Double.MaxValue

                    Case 4
                        ' A value of 0 stands for "not yet seen", so this keeps the first index at
                        ' which the phase code appears.
                        If pk_measx = 0 Then
                            pk_measx = k
                        End If
                        ' When k runs past the end of the velocity or position series, the value
                        ' from the previous sample is used again.
                        If k < sVxX.Data.Values.Count Then
                            y_vxx = sVxX.Data.Values(k).Y
                        End If
                        If y_vxx > y_max_measx Then y_max_measx = y_vxx
                        If y_vxx < y_min_measx Then y_min_measx = y_vxx

                        If k < sAxX.Data.Values.Count Then
                            y_apx = sAxX.Data.Values(k).Y
                        End If
                        If y_apx > y_max_meapx Then y_max_meapx = y_apx
                        If y_apx < y_min_meapx Then y_min_meapx = y_apx

                    Case 5
                        If pc1_measx = 0 Then
                            pc1_measx = k
                        End If

                    ' Codes 11 to 15 form the second positive set, -1 to -5 the first negative set
                    ' and -11 to -15 the second negative set; they are stored as Pc2, Nc1 and Nc2
                    ' below.
                    Case 11
                        y_max_measx2 = Double.MinValue
                        y_min_measx2 = Double.MaxValue

                        y_max_meapx2 = Double.MinValue
                        y_min_meapx2 = Double.MaxValue

                    Case 14
                        If pk_measx2 = 0 Then
                            pk_measx2 = k
                        End If
                        If k < sVxX.Data.Values.Count Then
                            y_vxx = sVxX.Data.Values(k).Y
                        End If
                        If y_vxx > y_max_measx2 Then y_max_measx2 = y_vxx
                        If y_vxx < y_min_measx2 Then y_min_measx2 = y_vxx

                        If k < sAxX.Data.Values.Count Then
                            y_apx = sAxX.Data.Values(k).Y
                        End If
                        If y_apx > y_max_meapx2 Then y_max_meapx2 = y_apx
                        If y_apx < y_min_meapx2 Then y_min_meapx2 = y_apx

                    Case 15
                        If pc2_measx = 0 Then
                            pc2_measx = k
                        End If

                    Case -1
                        y_max_measx1 = Double.MinValue
                        y_min_measx1 = Double.MaxValue

                        y_max_meapx1 = Double.MinValue
                        y_min_meapx1 = Double.MaxValue

                    Case -4
                        If pk_measx1 = 0 Then
                            pk_measx1 = k
                        End If
                        If k < sVxX.Data.Values.Count Then
                            y_vxx = sVxX.Data.Values(k).Y
                        End If
                        If y_vxx > y_max_measx1 Then y_max_measx1 = y_vxx
                        If y_vxx < y_min_measx1 Then y_min_measx1 = y_vxx

                        If k < sAxX.Data.Values.Count Then
                            y_apx = sAxX.Data.Values(k).Y
                        End If
                        If y_apx > y_max_meapx1 Then y_max_meapx1 = y_apx
                        If y_apx < y_min_meapx1 Then y_min_meapx1 = y_apx

                    Case -5
                        If pc1_measx1 = 0 Then
                            pc1_measx1 = k
                        End If

                    Case -11
                        y_max_measx12 = Double.MinValue
                        y_min_measx12 = Double.MaxValue

                        y_max_meapx12 = Double.MinValue
                        y_min_meapx12 = Double.MaxValue

                    Case -14
                        If pk_measx12 = 0 Then
                            pk_measx12 = k
                        End If
                        If k < sVxX.Data.Values.Count Then
                            y_vxx = sVxX.Data.Values(k).Y
                        End If
                        If y_vxx > y_max_measx12 Then y_max_measx12 = y_vxx
                        If y_vxx < y_min_measx12 Then y_min_measx12 = y_vxx

                        If k < sAxX.Data.Values.Count Then
                            y_apx = sAxX.Data.Values(k).Y
                        End If
                        If y_apx > y_max_meapx12 Then y_max_meapx12 = y_apx
                        If y_apx < y_min_meapx12 Then y_min_meapx12 = y_apx

                    Case -15
                        If pc2_measx12 = 0 Then
                            pc2_measx12 = k
                        End If

                End Select
                ' Advances for every M84 sample, including those matching no code, so k keeps
                ' counting every sample of the series.
                k = k + 1

            Next

            ' The velocities used are stored whatever the axis.
            pData.VelocityPosLinear = vmax_VelMin
            pData.VelocityMesLinear = vmax_VelMax
            ' Only X, Y, Z and A have result slots; for D or E, only the two velocities above are
            ' stored. Mapping example: code 4 fills VelMaxPc1/VelMinPc1 and PosMaxPc1/PosMinPc1,
            ' -4 fills the Nc1 values, 14 the Pc2 values and -14 the Nc2 values.
            Select Case pAxis
                Case CmcAxes.X
                    ' The CSV and both images replace whatever an earlier run on the same axis
                    ' stored.
                    pData.CsvX = csvData
                    pData.VelImageX = cImg
                    pData.VelMaxPc1X = y_max_measx
                    pData.VelMinPc1X = y_min_measx
                    pData.VelMaxNc1X = y_max_measx1
                    pData.VelMinNc1X = y_min_measx1
                    pData.PosImageX = cImgP
                    pData.PosMaxPc1X = y_max_meapx
                    pData.PosMinPc1X = y_min_meapx
                    pData.PosMaxNc1X = y_max_meapx1
                    pData.PosMinNc1X = y_min_meapx1


                    pData.VelImageX = cImg
                    pData.VelMaxPc2X = y_max_measx2
                    pData.VelMinPc2X = y_min_measx2
                    pData.VelMaxNc2X = y_max_measx12
                    pData.VelMinNc2X = y_min_measx12
                    pData.PosImageX = cImgP
                    pData.PosMaxPc2X = y_max_meapx2
                    pData.PosMinPc2X = y_min_meapx2
                    pData.PosMaxNc2X = y_max_meapx12
                    pData.PosMinNc2X = y_min_meapx12


                Case CmcAxes.Y
                    pData.CsvY = csvData
                    pData.VelImageY = cImg
                    pData.VelMaxPc1Y = y_max_measx
                    pData.VelMinPc1Y = y_min_measx
                    pData.VelMaxNc1Y = y_max_measx1
                    pData.VelMinNc1Y = y_min_measx1
                    pData.PosImageY = cImgP
                    pData.PosMaxPc1Y = y_max_meapx
                    pData.PosMinPc1Y = y_min_meapx
                    pData.PosMaxNc1Y = y_max_meapx1
                    pData.PosMinNc1Y = y_min_meapx1


                    pData.VelImageY = cImg
                    pData.VelMaxPc2Y = y_max_measx2
                    pData.VelMinPc2Y = y_min_measx2
                    pData.VelMaxNc2Y = y_max_measx12
                    pData.VelMinNc2Y = y_min_measx12
                    pData.PosImageY = cImgP
                    pData.PosMaxPc2Y = y_max_meapx2
                    pData.PosMinPc2Y = y_min_meapx2
                    pData.PosMaxNc2Y = y_max_meapx12
                    pData.PosMinNc2Y = y_min_meapx12

                Case CmcAxes.Z
                    pData.CsvZ = csvData
                    pData.VelImageZ = cImg
                    pData.VelMaxPc1Z = y_max_measx
                    pData.VelMinPc1Z = y_min_measx
                    pData.VelMaxNc1Z = y_max_measx1
                    pData.VelMinNc1Z = y_min_measx1
                    pData.PosImageZ = cImgP
                    pData.PosMaxPc1Z = y_max_meapx
                    pData.PosMinPc1Z = y_min_meapx
                    pData.PosMaxNc1Z = y_max_meapx1
                    pData.PosMinNc1Z = y_min_meapx1


                    pData.VelImageZ = cImg
                    pData.VelMaxPc2Z = y_max_measx2
                    pData.VelMinPc2Z = y_min_measx2
                    pData.VelMaxNc2Z = y_max_measx12
                    pData.VelMinNc2Z = y_min_measx12
                    pData.PosImageZ = cImgP
                    pData.PosMaxPc2Z = y_max_meapx2
                    pData.PosMinPc2Z = y_min_meapx2
                    pData.PosMaxNc2Z = y_max_meapx12
                    pData.PosMinNc2Z = y_min_meapx12

                Case CmcAxes.A
                    pData.CsvR = csvData
                    pData.VelImageR = cImg
                    pData.VelMaxPc1R = y_max_measx
                    pData.VelMinPc1R = y_min_measx
                    pData.VelMaxNc1R = y_max_measx1
                    pData.VelMinNc1R = y_min_measx1
                    pData.PosImageR = cImgP
                    pData.PosMaxPc1R = y_max_meapx
                    pData.PosMinPc1R = y_min_meapx
                    pData.PosMaxNc1R = y_max_meapx1
                    pData.PosMinNc1R = y_min_meapx1


                    pData.VelImageR = cImg
                    pData.VelMaxPc2R = y_max_measx2
                    pData.VelMinPc2R = y_min_measx2
                    pData.VelMaxNc2R = y_max_measx12
                    pData.VelMinNc2R = y_min_measx12
                    pData.PosImageR = cImgP
                    pData.PosMaxPc2R = y_max_meapx2
                    pData.PosMinPc2R = y_min_meapx2
                    pData.PosMaxNc2R = y_max_meapx12
                    pData.PosMinNc2R = y_min_meapx12
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Re-sends the joystick enables used by the test when the motor is enabled; nothing is sent
    ''' when it is disabled.
    ''' </summary>
    Protected Overrides Sub OnMotorEnabledChanged(ByVal enabled As Boolean)
        If enabled Then
            If talkCmc.SoftwareVersion >= 30 Then
                Select Case pAxis
                    ' Relies on the CmcAxes order: axes up to A enable both vAxis and pAxis, while
                    ' later axes enable only pAxis.
                    Case Is <= CmcAxes.A
                        talkCmc.Controller.Send("#" & vAxis & "J/" & "#" & pAxis & "J/") 'enable Joystick
                        'Check for selected axis
                        If wtd IsNot Nothing Then
                            ' The twin pair is enabled only when twin_pAxis is non-zero and twin
                            ' drive is on; wtd is checked for Nothing first.
                            If twin_pAxis <> 0 And wtd.TwinDriveEnabled Then
                                talkCmc.Controller.Send("#" & twin_vAxis & "J/" & "#" & twin_pAxis & "J/") 'enable Joystick twin master axis
                            End If
                        End If
                    Case Else
                        talkCmc.Controller.Send("#" & pAxis & "J/") 'enable Joystick
                End Select
            Else
                ' Older firmware enables only the p axes, matching the older-firmware branch of
                ' OnStart.
                talkCmc.Controller.Send("#" & pAxis & "J/") 'enable Joystick
                If wtd IsNot Nothing Then
                    If twin_pAxis <> 0 And wtd.TwinDriveEnabled Then
                        talkCmc.Controller.Send("#" & twin_pAxis & "J/") 'enable Joystick twin master axis
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ReadValues()
    End Sub
    Private Sub AddHandlers()
    End Sub

    Private Sub RemoveHandlers()
    End Sub

    Private Sub Report_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Captions the ramp tab with Title, so the tab reads "Positioning / Measuring".
        TabPageRamp.Text = Title
    End Sub

End Class
