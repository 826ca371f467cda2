' Runs a positioning test move on the selected axis and turns the gathered data into a report
' entry. OnStart derives phase times and a move distance from velocity and acceleration limits and
' report settings. It inserts brake commands into an embedded program, downloads it together with
' its P-variable parameters, and maps only the axis into coordinate system cs. It then starts
' gathering and polls until plot_name is set or OnKill sets cancel. Afterwards it restores the
' coordinate system, draws velocity and position charts plus a CSV, scans the status series for
' extremes and stores them in pData under the axis.
Imports Vallerix.Cmm.Driver.[Interface]
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.BrileLin.Driver
Imports Vallerix.BrileLin.Driver.Devices
Imports System.IO
Imports System.Threading

Partial Public Class ReportPos1
    Inherits Vallerix.Cmm.Support.Reports.RepContent
    ''' <summary>
    ''' Shared across all instances and returned unchanged by the Key property.
    ''' </summary>
    Public Shared ClassKey As Integer = 6

    ''' <summary>
    ''' Single result record for this report. OnDataCollectionChanged puts it into the base
    ''' collection, and each OnStart run fills only the fields of the axis it moved, so results for
    ''' X, Y, Z and R build up in the same object over several runs.
    ''' </summary>
    Dim pData As New ReportPos1Data
    ''' <summary>
    ''' Set by MotorSelected; OnStart reads it to choose rev or deg instead of mm for the texts and
    ''' charts.
    ''' </summary>
    Dim rotaryFlag As Boolean
    ''' <summary>
    ''' Values of I-variables 08, 09 and 60 for the position axis (ip..) and the velocity axis
    ''' (iv..), read just before each move; ip08 and iv08 are handed to CreateDataItemSetMoves.
    ''' </summary>
    Dim ip08, iv08, ip09, iv09, ip60, iv60 As Int32
    '-----------------------------------------------------------
    'Constructor
    '-----------------------------------------------------------
    Public Sub New()

        ' This method is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    '-----------------------------------------------------------
    'MotorSelected
    '-----------------------------------------------------------
    Protected Overrides Sub MotorSelected()
        RemoveHandlers()
        ReadValues()
        ' D and E always count as rotary; R counts as rotary only while the rotary option is
        ' enabled. Every other axis is treated as linear.
        If ((Me.pAxis = CmcAxes.R) And (TalkCmc.Options.Rotary.RotEnable)) _
        Or (Me.pAxis = CmcAxes.D) Or (Me.pAxis = CmcAxes.E) Then
            Me.rotaryFlag = True
        Else
            Me.rotaryFlag = False
        End If
        AddHandlers()
    End Sub
    '-----------------------------------------------------------
    'IsMotorSelectionNeeded
    '-----------------------------------------------------------
    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    '-----------------------------------------------------------
    'IsMotorStatusNeeded
    '-----------------------------------------------------------
    Public Overrides ReadOnly Property IsMotorStatusNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    '-----------------------------------------------------------
    'IsBrakeSelectionNeeded
    '-----------------------------------------------------------
    Public Overrides ReadOnly Property IsBrakeSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    '-----------------------------------------------------------
    'IsMotorControlsNeeded
    '-----------------------------------------------------------
    Public Overrides ReadOnly Property IsMotorControlsNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    '-----------------------------------------------------------
    'IsTwinDriveNeeded
    '-----------------------------------------------------------
    Public Overrides ReadOnly Property IsTwinDriveNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    '-----------------------------------------------------------
    'Key
    '-----------------------------------------------------------
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property
    '----------------------------------------------------------------------
    ' Title
    '----------------------------------------------------------------------
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Positioning Move 1"
        End Get
    End Property
    '----------------------------------------------------------------------
    ' Dispatch_Thread_Time
    '----------------------------------------------------------------------
    Public Overrides ReadOnly Property Dispatch_Thread_Time() As Integer
        Get
            Return 500
        End Get
    End Property
    '-----------------------------------------------------------
    'OnDataCollectionChanged
    '-----------------------------------------------------------
    Protected Overrides Sub OnDataCollectionChanged()
        ' Adds pData only when it is missing, so repeated collection changes never create a
        ' duplicate entry.
        If Not Me.pDataCollection.Contains(pData) Then
            Me.pDataCollection.Add(pData)
        End If
    End Sub
    '----------------------------------------------------------------------
    ' Methods overridden
    '----------------------------------------------------------------------
    Public Overrides Sub OnDoJob()
        ' Runs the job by simulating a click on the start button instead of calling OnStart
        ' directly.
        Call Me.Start_PerformClick()
    End Sub
    Protected Overrides Sub OnKill()
        ' M85 is cleared on the controller first. Setting cancel then ends the polling loop in
        ' OnStart, which still runs its cleanup: M603 off, axes killed and coordinate system
        ' restored.
        TalkCmc.Controller.Send("M85=0")
        Me.abort = True
        Me.cancel = True
    End Sub
    '-----------------------------------------------------------
    'OnStart
    '-----------------------------------------------------------
    Protected Overrides Sub OnStart()
        Me.lMotorStatus.Text = "..."
        'check if servo power is selected. if not raise an information. but you can continue.
        If Not TalkCmc.IsServoPowerOn Then
            MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, Report.source & "-Report " & Me.Title)
        End If

        Me.ReadValues()

        Dim v_i, v_sg, sc As String
        Dim idi As IDataItem
        Dim v_default, v_unit As String
        ' Motor scale. OnStart divides user-unit limits by it for Ixx16/Ixx17, and its reciprocal
        ' is the axis scale in the coordinate-system definition further down.
        Dim resConvFactor As Double = TalkCmc.Motors(Me.motor).ScaleRes

        If Me.rotaryFlag Then
            If pAxis = CmcAxes.R Then
                v_unit = "rev"
            Else
                v_unit = "deg"
            End If
        Else
            v_unit = "mm"
        End If

        ' Sends control character B to the controller before any program or parameter is written.
        TalkCmc.Controller.Send(Chr(CtrlChars.B))
        Dim v As Double
        Dim d As Double
        Dim f_no As Single

        v_sg = Me.Title & " " & TalkCmc.Motors(Me.pAxis).Name & " Axis"


        'First send the Program to the Controller!
        Dim brakerelease As String = ""
        Dim brakeclose As String = ""

        ' Brake commands are written into the downloaded program with each '=' doubled to '=='.
        ' Without a release command both strings stay empty, so the placeholder lines end up
        ' blank.
        If wbs.BrakeRelease <> "" Then
            brakeclose = wbs.BrakeClose.Replace("=", "==")
            brakerelease = wbs.BrakeRelease.Replace("=", "==")
        End If

        ' For an enabled twin drive, wbs is switched to the twin motor so its commands can be
        ' appended on a new line (vbCr). It is then switched back to the main motor, whose
        ' BrakeDelay is used for f_no and P889.
        If (Me.twin_motor <> 0) AndAlso (wtd.TwinDriveEnabled = True) Then
            wbs.SetMotor(Me.twin_motor)
            If wbs.BrakeRelease <> "" Then
                brakeclose = brakeclose & vbCr & wbs.BrakeClose.Replace("=", "==")
                brakerelease = brakerelease & vbCr & wbs.BrakeRelease.Replace("=", "==")
            End If
            wbs.SetMotor(motor)
        End If

        Dim velocity_value As Double
        Dim acceleration_value As Double

        Dim velocity_max_value As Double
        Dim acceleration_max_value As Double

        Dim newV As Double
        Dim newA As Double

        Dim velocity_aps As Double
        Dim acceleration_aps As Double

        Dim velocity_global As Double
        Dim acceleration_global As Double
        Dim position_range As Double

        Dim traj_t1 As Double                   'trajectory phase 2
        Dim traj_t2 As Double                   'trajectory phase 3
        Dim traj_dist_move As Double
        Dim traj_dist_acc As Double
        Dim traj_dist_t2 As Double
        Dim traj_dist_t1 As Double

        Dim p As Double
        Dim programLoaded As Boolean

        ' Only the ramp tab loads a program. With any other tab, programLoaded stays False, f_no
        ' stays 0 and no gather is started.
        Select Case Me.TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                'Load PVT file
                If Me.pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                    ' Rotary R takes the rotary CNC limits and rotary distance range; all other
                    ' axes take the CNC positioning limits. Velocity is the configured percentage
                    ' of the maximum, e.g. 50 % of 400 gives 200, while acceleration always uses
                    ' the full maximum.
                    velocity_max_value = TalkCmc.Options.Rotary.CNCPositioningVelocityMaximum
                    acceleration_max_value = TalkCmc.Options.Rotary.CNCPositioningAccelerationMaximum

                    velocity_value = velocity_max_value * ServiceSettings.Default.Pos1VelocityRotaryPercent / 100.0
                    acceleration_value = acceleration_max_value

                    position_range = ServiceSettings.Default.DistanceRangeRotary
                Else
                    velocity_max_value = TalkCmc.Modes.CNC.PositioningVelocityMaximum
                    acceleration_max_value = TalkCmc.Modes.CNC.PositioningAccelerationMaximum

                    velocity_value = velocity_max_value * ServiceSettings.Default.Pos1VelocityLinearPercent / 100.0
                    acceleration_value = acceleration_max_value
                    ' newV and newA are 0 here and by default in the rotary branch. The
                    ' comparisons below therefore pick the maximums from the settings unless those
                    ' are zero or negative.
                    newV = 0
                    newA = 0

                    position_range = ServiceSettings.Default.DistanceRangeLinear
                End If

                'Setting Maximum vel and acc to the value which can be selected in setting
                Dim vel_max As Double
                Dim acc_max As Double
                If velocity_max_value > newV Then
                    vel_max = velocity_max_value
                Else
                    vel_max = newV
                End If

                If acceleration_max_value > newA Then
                    acc_max = acceleration_max_value
                Else
                    acc_max = newA
                End If

                'Set max vel and acc
                velocity_aps = vel_max / (resConvFactor * 1000)         'user unit/ms to user unit/s 
                acceleration_aps = acc_max / (resConvFactor * 1000000)  'user unit/ms/ms to user unit/s/s
                ' Converts to controller units: divide by resConvFactor, then by 1000 per second
                ' or 1e6 per second squared. Example: 200 mm/s with resConvFactor 0.0005 gives
                ' 200/(0.0005*1000) = 400.
                TalkCmc.Axes(Me.motor).Ixx16MaximumProgramVelocity = velocity_aps
                TalkCmc.Axes(Me.motor).Ixx17MaximumProgramAcceleration = acceleration_aps
                ' Reads both values back, so the twin below receives the values read from the main
                ' axis rather than the computed ones.
                velocity_aps = TalkCmc.Axes(Me.motor).Ixx16MaximumProgramVelocity
                acceleration_aps = TalkCmc.Axes(Me.motor).Ixx17MaximumProgramAcceleration
                'Setting twin max vel and acc
                If (Me.twin_motor <> 0) AndAlso (wtd.TwinDriveEnabled = True) Then
                    TalkCmc.Axes(Me.twin_motor).Ixx16MaximumProgramVelocity = velocity_aps
                    TalkCmc.Axes(Me.twin_motor).Ixx17MaximumProgramAcceleration = acceleration_aps
                End If

                velocity_global = velocity_value

                ' With a positive maximum this is true only when the configured velocity
                ' percentage is above 100.
                If velocity_value > velocity_max_value Then
                    Dim res As MsgBoxResult = MsgBox("Desired positioning velocity is greater than the maximum velocity set in the axis settings." & vbCrLf & _
                                                     "Press 'Yes' to override maximum velocity, 'No' to try to move with desired velocity or 'Cancel' to abort move." & vbCrLf & _
                                                     "Desired velocity: " & velocity_value & " " & v_unit & "/s" & vbCrLf & _
                                                     "Maximum velocity: " & velocity_max_value & " " & v_unit & "/s", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, Report.source & "-Report " & Me.Title)
                    ' "Yes" raises Ixx16 (the main axis's and the twin's), and only when the desired
                    ' velocity exceeds vel_max. It then moves at the desired velocity. "No" moves at
                    ' velocity_max_value.
                    If res = MsgBoxResult.Yes Then
                        ' Ixx16 is rewritten only if the desired velocity also exceeds vel_max;
                        ' acceleration limits stay as set above.
                        If velocity_value > vel_max Then
                            'I change here just vel because acc is fine
                            velocity_aps = velocity_value / (resConvFactor * 1000)
                            TalkCmc.Axes(Me.motor).Ixx16MaximumProgramVelocity = velocity_aps
                            If (Me.twin_motor <> 0) AndAlso (wtd.TwinDriveEnabled = True) Then
                                TalkCmc.Axes(Me.twin_motor).Ixx16MaximumProgramVelocity = velocity_aps
                            End If
                            'With new pos trajectory, here tww values changed therefore is why acc_max is needed. With this you can be aware to dont change acc_max value
                            vel_max = velocity_value 'increase vel_max to this value
                        End If
                        ' After Yes, the desired velocity becomes the reference maximum, and
                        ' velocity_global keeps the desired value from above.
                        velocity_max_value = velocity_value
                    ElseIf res = MsgBoxResult.No Then
                        velocity_global = velocity_max_value
                    Else
                        ' Cancel returns before anything is downloaded or moved; only Ixx16 and
                        ' Ixx17 have already been changed.
                        Me.cancel = True
                        Return
                    End If
                End If

                traj_t2 = 0.05 'Sekunden
                traj_t1 = 0.5 'Sekunden
                ' traj_dist_move = 2v/a is a time in seconds despite its name, and traj_dist_acc =
                ' v*traj_dist_move/2 = v²/a. Example: v = 100, a = 1000 gives 0.2 s and 10. The t2
                ' distance is 0.05*100 = 5 and the t1 distance is 0.5*100 = 50, so p = 50 + 2*10 +
                ' 2*5 = 80 user units.
                acceleration_global = acceleration_value
                'define p 
                traj_dist_move = 2 * velocity_global / acceleration_global
                traj_dist_acc = velocity_global * traj_dist_move / 2
                traj_dist_t2 = traj_t2 * velocity_global
                traj_dist_t1 = velocity_global * traj_t1
                p = traj_dist_t1 + 2 * traj_dist_acc + 2 * traj_dist_t2
                'find if p > dis_range 
                If (position_range < p) Then
                    ' When p exceeds the configured range, OK raises the stored rotary or linear
                    ' range to p and continues. Cancel aborts before the download.
                    Dim res As MsgBoxResult = MsgBox("The calculated move distance by the velocity and acceleration set in report settings is greater than the moves distance range. Do you want to move and increase the moves distance range?" & vbCrLf & _
                    "Move distance = " & p & "[" & v_unit & "]" & vbCrLf & vbCrLf & _
                    "'Cancel' to abort move.", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Report.source & "-Report " & Me.Title)
                    If res = MsgBoxResult.Ok Then
                        If Me.pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                            ServiceSettings.Default.DistanceRangeRotary = p
                        Else
                            ServiceSettings.Default.DistanceRangeLinear = p
                        End If
                    Else
                        Me.cancel = True
                        Return
                    End If

                End If

                ' Subtitle for all charts: distance, velocity and acceleration with the axis unit.
                v_default = " d=" & p & "[" & v_unit & "] v=" & velocity_global & "[" & v_unit & "/s] a=" & acceleration_global & "[" & v_unit & "/s²]"

                ' Gather time in ms: the phase times in seconds times 1000, doubled, plus twice
                ' the brake delay. With the example above: (0.4 + 0.1 + 0.5)*1000*2 = 2000, plus
                ' 2*BrakeDelay.
                f_no = ((2 * traj_dist_move) + (2 * traj_t2) + traj_t1) * 1000 * 2 + (2 * wbs.BrakeDelay)
                ' Copies the embedded program line by line and swaps the two placeholder comments
                ' for the brake commands. Flushing after every line keeps the MemoryStream
                ' complete before DownloadFile reads it.
                Dim PVTprog As New StreamReader(New System.IO.MemoryStream(My.Resources.Report_Pos_PVT))
                Dim myData As New System.IO.MemoryStream

                Dim myStrm As New StreamWriter(myData)
                Dim line As String
                While Not PVTprog.EndOfStream
                    line = PVTprog.ReadLine()
                    line = line.Replace(";Release Brake", brakerelease)
                    line = line.Replace(";Close Brake", brakeclose)
                    myStrm.WriteLine(line)
                    myStrm.Flush()
                End While
                ' Downloads from the writer's underlying stream; the readers and streams are
                ' closed only after the download.
                TalkCmc.DownloadFile(myStrm.BaseStream)
                myStrm.Close()
                PVTprog.Close()
                myData.Close()
                programLoaded = True
                ' Parameters go out after the download: velocity, acceleration, the two phase
                ' times in ms, traj_dist_move (also a time, so scaled to ms), the three phase
                ' distances, and the brake delay in P889.
                TalkCmc.Controller.SendAssignment("P2681", velocity_global)
                TalkCmc.Controller.SendAssignment("P2682", acceleration_global)
                TalkCmc.Controller.SendAssignment("P2600", traj_t2 * 1000) 'milliseconds
                TalkCmc.Controller.SendAssignment("P2688", traj_t1 * 1000) 'milliseconds
                TalkCmc.Controller.SendAssignment("P2684", traj_dist_move * 1000) 'milliseconds
                TalkCmc.Controller.SendAssignment("P2685", traj_dist_acc) 'Distance
                TalkCmc.Controller.SendAssignment("P2686", traj_dist_t2)  'Distance
                TalkCmc.Controller.SendAssignment("P2687", traj_dist_t1)  'Distance
                TalkCmc.Controller.SendAssignment("P889", wbs.BrakeDelay)
        End Select

        'Store DSP variables before Jog starts
        Me.ip08 = CInt(TalkCmc.Controller.SendQuery("I" & Val(Me.pAxis) & "08"))
        ' Saves I-variables 08, 09 and 60 of both the position and velocity axes before the move
        ' starts.
        Me.ip09 = CInt(TalkCmc.Controller.SendQuery("I" & Val(Me.pAxis) & "09"))
        Me.ip60 = CInt(TalkCmc.Controller.SendQuery("I" & Val(Me.pAxis) & "60"))
        Me.iv08 = CInt(TalkCmc.Controller.SendQuery("I" & Val(Me.vAxis) & "08"))
        Me.iv09 = CInt(TalkCmc.Controller.SendQuery("I" & Val(Me.vAxis) & "09"))
        Me.iv60 = CInt(TalkCmc.Controller.SendQuery("I" & Val(Me.vAxis) & "60"))

        '-----------------------------------------------------------------------------------------------------------
        ' INITIALIZE DATAGATHERING
        '-----------------------------------------------------------------------------------------------------------
        v_i = "M" & Val(pAxis).ToString("00")
        ' Axis number 3 gives v_i = "M03" and sc = "Report.Moves.M03"; sc also tags every chart
        ' series created below.
        sc = "Report.Moves." & v_i
        ' Prepares the gathered data items for this axis from the unit, the scale and the saved
        ' I-variables 08.
        Me.CreateDataItemSetMoves(sc, v_i, v_unit, resConvFactor, ip08, iv08)

        Dim dipv1n() As String = Nothing

        Dim thrmax As Int32
        ' First every motor's current definition in coordinate system cs is queried into
        ' dipv1n(1..thrmax); index 0 stays empty. Then cs is cleared and only the selected axis,
        ' plus an enabled twin, is mapped to X with scale 1/resConvFactor. The definitions must be
        ' read before UNDEFINE, because they are sent back unchanged after the run.
        If (programLoaded) Then
            thrmax = TalkCmc.Motors.MaxNumber
            If (thrmax > 0) Then
                ReDim dipv1n(thrmax)
                For th As Integer = 1 To thrmax
                    dipv1n(th) = TalkCmc.Controller.Send("&" & cs & "#" & th & "->")
                Next th
                TalkCmc.Controller.Send("&" & cs & "UNDEFINE")
                TalkCmc.Controller.Send("&" & cs & "A")


                TalkCmc.Controller.Send("&" & cs & "#" & Me.pAxis & "->" & TalkCmc.Controller.DoubleToString(1.0 / resConvFactor) & "X")
                If (Me.twin_motor <> 0) AndAlso (wtd.TwinDriveEnabled = True) Then
                    TalkCmc.Controller.Send("&" & cs & "#" & Me.twin_pAxis & "->" & TalkCmc.Controller.DoubleToString(1.0 / resConvFactor) & "X")
                End If
            End If
        End If
        ' Sample count comes from the settings; the time span is f_no.
        TalkDG.DataItemSetSelected.Samples = CInt(ServiceSettings.Default.PlotSamples)
        TalkDG.DataItemSetSelected.Time = f_no
        ' Axes are killed first and then re-engaged in a way that depends on the controller
        ' software version.
        Me.KillAxes()

        ' From version 30 on, D and E clear P981 and enable PLC 23, followed by a 3 s pause. Other
        ' axes get J/ on velocity and position axes, plus the twin. Older versions disable PLC 11
        ' for the run, and it is re-enabled after the wait.
        If (swver >= 30) Then
            Select Case Me.pAxis
                Case CmcAxes.D, CmcAxes.E
                    TalkCmc.Controller.Send("P981=0enableplc23")
                    System.Threading.Thread.Sleep(3000)
                Case Else
                    TalkCmc.Controller.Send("#" & CInt(Me.vAxis) & "J/#" & CInt(Me.pAxis) & "J/")
                    If (Me.twin_motor <> 0) AndAlso (wtd.TwinDriveEnabled = True) Then
                        TalkCmc.Controller.Send("#" & CInt(Me.twin_vAxis) & "J/#" & CInt(Me.twin_pAxis) & "J/")
                    End If
            End Select
        Else
            TalkCmc.Controller.Send("displc11")
            TalkCmc.Controller.Send("#" & CInt(Me.pAxis) & "J/")
            If (Me.twin_motor <> 0) AndAlso (wtd.TwinDriveEnabled = True) Then
                TalkCmc.Controller.Send("#" & CInt(Me.twin_pAxis) & "J/")
            End If
        End If
        ' Sends %100 to cs and sets M603 to 1 for the move; M603 goes back to 0 once the wait
        ' ends.
        TalkCmc.Controller.Send("&" & cs & "%100")
        TalkCmc.Controller.SendAssignment("M603", 1.0)
        ' Cleared so the loop below ends only when plot_name is set again during this run, never
        ' on a value left from an earlier run.
        Me.plot_name = Nothing
        Me.dataItems = Nothing

        Select Case Me.TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                If (swver >= 30) Then
                    ' Starts program 900 in cs and passes P899 with its arguments to Gather; only
                    ' the start command differs between software versions.
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "ABR900", "P899", "1", "0", "3", AddressOf talkDG_GatherAbort)
                Else
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "B900R GAT", "P899", "1", "0", "3", AddressOf talkDG_GatherAbort)
                End If
        End Select

        ' Polls every 10 ms and pumps the UI with DoEvents so the gather callback and OnKill can
        ' run. Without a ramp gather, only cancel ends this loop.
        Do
            Thread.Sleep(10)
            Application.DoEvents()
        Loop Until Me.plot_name IsNot Nothing Or Me.cancel

        ' Runs after both success and cancel: M603 off, axes killed, the saved cs definitions
        ' restored, and PLC 11 re-enabled on older versions.
        TalkCmc.Controller.SendAssignment("M603", 0.0)
        Me.KillAxes()
        If (programLoaded) Then
            If (thrmax > 0) Then
                TalkCmc.Controller.Send("&" & cs & "UNDEFINE")
                For th As Integer = 1 To thrmax
                    TalkCmc.Controller.Send("&" & cs & "#" & th & "->" & dipv1n(th))
                Next th
            End If
        End If

        If (swver >= 30) Then
        Else
            TalkCmc.Controller.Send("enaplc11")
        End If

        '0122 wenn dataitems leer ist aktualisieren die error handler nicht
        If (Me.dataItems IsNot Nothing) Then
            ' Turns every gathered item into a chart series. It reuses a series cached in
            ' LineChartSeries.Series under the key built from item name and plot_name, or creates
            ' a new one.
            Dim sPlot As New List(Of LineChartSeries)
            Dim scName As String
            Dim idv As LineChartSeries
            For Each idi In Me.dataItems.Values
                scName = LineChartSeries.GetKey(idi.Name, Me.plot_name)
                If LineChartSeries.Series.ContainsKey(scName) Then
                    idv = LineChartSeries.Series(scName)
                Else
                    idv = New LineChartSeries(sc, idi.Name, Me.plot_name)
                End If
                sPlot.Add(idv)
            Next
            sPlot.Sort()

            Dim csv As New DataChart
            Dim idp, idi3, idv3, idv7, idv84 As LineChartSeries

            ' This chart holds every series and serves only to produce the CSV text.
            csv.SetData(v_sg, v_default, Now, sPlot)

            'CSV
            Dim myCsv As New CsvData(csv.LineChart.GetStringCsv)

            'Die Daten gehören zu der Grafik und dürfen somit nicht entfernt werden
            scName = LineChartSeries.GetKey(dicp, Me.plot_name)
            ' The five series needed below (dicp, diap, dicv, diav, dim84) are fetched the same
            ' way, creating any that are not cached yet.
            If LineChartSeries.Series.ContainsKey(scName) Then
                idp = LineChartSeries.Series(scName)
            Else
                idp = New LineChartSeries(sc, dicp, Me.plot_name)
            End If
            scName = LineChartSeries.GetKey(diap, Me.plot_name)
            If LineChartSeries.Series.ContainsKey(scName) Then
                idi3 = LineChartSeries.Series(scName)
            Else
                idi3 = New LineChartSeries(sc, diap, Me.plot_name)
            End If
            scName = LineChartSeries.GetKey(dicv, Me.plot_name)
            If LineChartSeries.Series.ContainsKey(scName) Then
                idv7 = LineChartSeries.Series(scName)
            Else
                idv7 = New LineChartSeries(sc, dicv, Me.plot_name)
            End If
            scName = LineChartSeries.GetKey(diav, Me.plot_name)
            If LineChartSeries.Series.ContainsKey(scName) Then
                idv3 = LineChartSeries.Series(scName)
            Else
                idv3 = New LineChartSeries(sc, diav, Me.plot_name)
            End If
            scName = LineChartSeries.GetKey(dim84, Me.plot_name)
            If LineChartSeries.Series.ContainsKey(scName) Then
                idv84 = LineChartSeries.Series(scName)
            Else
                idv84 = New LineChartSeries(sc, dim84, Me.plot_name)
            End If

            'Velocity Graph
            Dim sPlotV As New List(Of LineChartSeries)
            ' Velocity chart from the dicv and diav series, rendered as an 800x600 image without a
            ' legend.
            Dim csv2 As New DataChart
            Dim img_1d As Image

            sPlotV.Add(idv7)
            sPlotV.Add(idv3)
            idv7.Format.Visible = True
            idv3.Format.Visible = True
            csv2.SetData(v_sg, v_default, Now, sPlotV)

            csv2.LineChart.Legend.Visible = False
            img_1d = csv2.LineChart.GetImage(New Size(800, 600))

            'Position Graph
            Dim sPlotP As New List(Of LineChartSeries)
            ' Position chart from the dicp and diap series, rendered the same way.
            Dim csv3 As New DataChart
            Dim img_1c As Image
            sPlotP.Add(idp)
            sPlotP.Add(idi3)
            idp.Format.Visible = True
            idi3.Format.Visible = True
            csv3.SetData(v_sg, v_default, Now, sPlotP)

            csv3.LineChart.Legend.Visible = False
            img_1c = csv3.LineChart.GetImage(New Size(800, 600))

            '<Main Plot Value> Statements
            Dim vCmmStatus As Double
            ' Walks the dim84 status series by index. The same i84 picks the sample in the diav
            ' velocity series (idv3) and the diap position series (idi3), so the code relies on
            ' all three having the same order.
            Dim i84 As Integer = 0
            Dim percent3, percent4, percent3n, percent4n As Integer
            Dim pc1i, pc1v, nc1i, nc1v, pcni, pcnv, ncni, ncnv As Double

            For Each This_data_point As PointF In idv84.Data.Values

                vCmmStatus = This_data_point.Y
                ' Status 1 resets the positive-side extremes to sentinels, so the first status-4
                ' sample replaces them. Without a preceding 1 they start at 0, so the max can't go
                ' below 0 and the min can't go above 0.
                If (vCmmStatus = 1) Then
                    pc1v = Double.MinValue
                    nc1v = Double.MaxValue
                    pc1i = Double.MinValue
                    nc1i = Double.MaxValue
                End If
                ' During status 4 the velocity and position extremes are tracked. If i84 runs past
                ' a series, v or d keeps its previous value. percent4 holds the first status-4
                ' index, but 0 also means unset, so a first hit at index 0 is replaced by the next
                ' status-4 index.
                If (vCmmStatus = 4) Then
                    If (percent4 = 0) Then
                        percent4 = i84
                    End If
                    If (i84 < idv3.Data.Values.Count) Then
                        v = idv3.Data.Values.Item(i84).Y
                    End If
                    If (v > pc1v) Then
                        pc1v = v
                    End If
                    If (v < nc1v) Then
                        nc1v = v
                    End If

                    If (i84 < idi3.Data.Values.Count) Then
                        d = idi3.Data.Values.Item(i84).Y
                    End If
                    If (d > pc1i) Then
                        pc1i = d
                    End If
                    If (d < nc1i) Then
                        nc1i = d
                    End If

                End If
                ' percent3 takes the first index with status 5, with the same rule that 0 means
                ' unset.
                If (vCmmStatus = 5 AndAlso percent3 = 0) Then
                    percent3 = i84
                End If
                ' Statuses -1, -4 and -5 mirror 1, 4 and 5 for the negative side and fill the
                ' variables ending in n.
                If (vCmmStatus = (-1)) Then
                    pcnv = Double.MinValue
                    ncnv = Double.MaxValue
                    pcni = Double.MinValue
                    ncni = Double.MaxValue
                End If
                If (vCmmStatus = (-4)) Then
                    If (percent4n = 0) Then
                        percent4n = i84
                    End If
                    If (i84 < idv3.Data.Values.Count) Then
                        v = idv3.Data.Values.Item(i84).Y
                    End If
                    If (v > pcnv) Then
                        pcnv = v
                    End If
                    If (v < ncnv) Then
                        ncnv = v
                    End If

                    If (i84 < idi3.Data.Values.Count) Then
                        d = idi3.Data.Values.Item(i84).Y
                    End If
                    If (d > pcni) Then
                        pcni = d
                    End If
                    If (d < ncni) Then
                        ncni = d
                    End If

                End If
                If (vCmmStatus = (-5) AndAlso percent3n = 0) Then
                    percent3n = i84
                End If
                i84 += 1
            Next

            'Vel and Pos Data based on CmmStatus(84)
            If (Me.pAxis = CmcAxes.R) And (TalkCmc.Options.Rotary.RotEnable) Then
                ' Only R with the rotary option uses the rotary fields; D and E go into the linear
                ' fields.
                pData.DistanceRotary = p
                pData.VelocityRotary = velocity_global
                pData.AccelerationRotary = acceleration_global
            Else
                pData.DistanceLinear = p
                pData.VelocityLinear = velocity_global
                pData.AccelerationLinear = acceleration_global
            End If

            ' Per-axis results: CSV, both images and the extremes. The Pc1 fields come from status
            ' 4 and the Nc1 fields from status -4, with Max taken from the p.. variable and Min
            ' from the n.. variable. D and E match no case, so nothing per axis is stored for
            ' them.
            Select Case Me.pAxis
                Case CmcAxes.X
                    pData.CsvX = myCsv
                    pData.VelImageX = img_1d
                    pData.VelMaxPc1X = pc1v
                    pData.VelMinPc1X = nc1v
                    pData.VelMaxNc1X = pcnv
                    pData.VelMinNc1X = ncnv
                    pData.PosImageX = img_1c
                    pData.PosMaxPc1X = pc1i
                    pData.PosMinPc1X = nc1i
                    pData.PosMaxNc1X = pcni
                    pData.PosMinNc1X = ncni

                Case CmcAxes.Y
                    pData.CsvY = myCsv
                    pData.VelImageY = img_1d
                    pData.VelMaxPc1Y = pc1v
                    pData.VelMinPc1Y = nc1v
                    pData.VelMaxNc1Y = pcnv
                    pData.VelMinNc1Y = ncnv
                    pData.PosImageY = img_1c
                    pData.PosMaxPc1Y = pc1i
                    pData.PosMinPc1Y = nc1i
                    pData.PosMaxNc1Y = pcni
                    pData.PosMinNc1Y = ncni

                Case CmcAxes.Z
                    pData.CsvZ = myCsv
                    pData.VelImageZ = img_1d
                    pData.VelMaxPc1Z = pc1v
                    pData.VelMinPc1Z = nc1v
                    pData.VelMaxNc1Z = pcnv
                    pData.VelMinNc1Z = ncnv
                    pData.PosImageZ = img_1c
                    pData.PosMaxPc1Z = pc1i
                    pData.PosMinPc1Z = nc1i
                    pData.PosMaxNc1Z = pcni
                    pData.PosMinNc1Z = ncni

                Case CmcAxes.R
                    pData.CsvR = myCsv
                    pData.VelImageR = img_1d
                    pData.VelMaxPc1R = pc1v
                    pData.VelMinPc1R = nc1v
                    pData.VelMaxNc1R = pcnv
                    pData.VelMinNc1R = ncnv
                    pData.PosImageR = img_1c
                    pData.PosMaxPc1R = pc1i
                    pData.PosMinPc1R = nc1i
                    pData.PosMaxNc1R = pcni
                    pData.PosMinNc1R = ncni

            End Select

        End If

    End Sub
    Protected Overrides Sub OnMotorEnabledChanged(ByVal enabled As Boolean)
        ' When the motor is enabled again, J/ is re-sent. From version 30, axes up to R in the
        ' enum order get both velocity and position axes, plus the twin when wtd exists, a twin
        ' axis is set and twin drive is on. Other axes get only the position axis. Older versions
        ' always use the position axis alone, plus the twin under the same rule.
        If enabled Then
            If TalkCmc.SoftwareVersion >= 30 Then
                Select Case pAxis
                    Case Is <= CmcAxes.R
                        TalkCmc.Controller.Send("#" & CInt(Me.vAxis) & "J/#" & CInt(Me.pAxis) & "J/")
                        If (Me.wtd Is Nothing = False) Then
                            If (Me.twin_pAxis <> CmcAxes.None) And (Me.wtd.TwinDriveEnabled) Then
                                TalkCmc.Controller.Send("#" & CInt(Me.twin_vAxis) & "J/#" & CInt(Me.twin_pAxis) & "J/")
                            End If
                        End If
                    Case Else
                        TalkCmc.Controller.Send("#" & CInt(Me.pAxis) & "J/")
                End Select
            Else
                TalkCmc.Controller.Send("#" & CInt(Me.pAxis) & "J/")
                If (Me.wtd Is Nothing = False) Then
                    If (Me.twin_pAxis <> CmcAxes.None) And (Me.wtd.TwinDriveEnabled) Then
                        TalkCmc.Controller.Send("#" & CInt(Me.twin_pAxis) & "J/")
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

    '----------------------------------------------------------------------
    ' Procedures of this class
    '----------------------------------------------------------------------

    Private Sub Report_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Names the ramp tab after the report title.
        Me.TabPageRamp.Text = Me.Title
    End Sub

End Class
