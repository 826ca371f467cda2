' Runs a measuring-move report for the selected motor. OnStart sizes a back-and-forth move from
' the CNC measuring limits and the service settings, patches brake commands into an embedded
' motion script and downloads it. It then redefines a coordinate profile for the duration of the
' move, starts data gathering and pumps the UI until gathering or a kill ends the wait. Afterwards
' it restores the profile and turns the gathered series into a CSV, a velocity chart, a position
' chart and per-direction extremes stored in pData. MotorSelected sets rotaryFlag, which picks the
' plot unit, and OnKill sets cancel, which releases OnStart's wait loop. pData persists across
' runs, so results for X, Y, Z and R accumulate in one object.
Imports System.IO
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Diagnostics
Imports Vallerix.Collections
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Wizzard
Imports Vallerix.Cmm.Support.Toolbox.Viewer



Public Class ReportMes1
#Region "Constructors"

    Public Sub New() 'Contructors with parameters must be visible ONLY if child classes are permitted
        MyBase.New()
        Me.InitializeComponent()
    End Sub

#End Region


#Region "Fields"

    ''' <summary>
    ''' Shared value returned by the Key property, so every instance of this report reports the same
    ''' key.
    ''' </summary>
    Public Shared ClassKey As Integer = 8

    ''' <summary>
    ''' Created once per instance and reused by every run. Each run overwrites only the slots for
    ''' the current axis and the linear or rotary distance, velocity and acceleration, so earlier
    ''' axes' results survive.
    ''' </summary>
    Private pData As New ReportMes1Data
    ''' <summary>
    ''' Set only in MotorSelected and read in OnStart to choose the plot unit string.
    ''' </summary>
    Private rotaryFlag As Boolean
    ''' <summary>
    ''' Controller I-variable values queried at the start of each run for the physical and virtual
    ''' axis. Only ip08 and iv08 are passed on, to CreateDataItemSetMoves.
    ''' </summary>
    Private ip08 As Integer
    Private iv08 As Integer
    Private ip09 As Integer
    Private iv09 As Integer
    Private ip60 As Integer
    Private iv60 As Integer
#End Region

#Region "MotorSelected"
    ''' <summary>
    ''' Handlers are detached before the motor-dependent state is refreshed and reattached
    ''' afterwards, so no handler sees a half-updated state.
    ''' </summary>
    Protected Overrides Sub MotorSelected()
        RemoveHandlers()

        ReadValues()

        ' And binds tighter than Or here, so the flag is True for R only with the rotary option
        ' enabled, and for W or D unconditionally.
        If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Or pAxis = CmcAxes.W Or pAxis = CmcAxes.D Then
            Me.rotaryFlag = True
        Else
            Me.rotaryFlag = False
        End If

        AddHandlers()
    End Sub

#End Region

#Region "Needed flags and properties"

    Public Overrides ReadOnly Property IsMotorSelectionNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorStatusNeeded As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsBrakeSelectionNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorControlsNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsTwinDriveNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Measuring Move 1"
        End Get
    End Property

    Public Overrides ReadOnly Property Dispatch_Thread_Time() As Integer
        Get
            Return 500
        End Get
    End Property

#End Region

#Region "Report Settings"

    ''' <summary>
    ''' Adds pData only if it is not already present, so repeated collection changes never insert
    ''' the same result object twice.
    ''' </summary>
    Protected Overrides Sub OnDataCollectionChanged()
        If Not Me.pDataCollection.Contains(Me.pData) Then
            Me.pDataCollection.Add(Me.pData)
        End If
    End Sub

#End Region

#Region "Single Tasks"

    Public Overrides Sub OnDoJob() 'Da die zwei Start_PerformClick() in OnStart auch als Single Tasks am Start anzusehen sind, könnte man sowohl Do als auch Start ausführen machen, obwohl es als Taskgroup verwendet wird. Derzeitige Lösung ist es jedoch, auf Fehlermeldung in der GUI hinzuweisen.
        Start_PerformClick()
    End Sub

#End Region

#Region "OnStart"

    ''' <summary>
    ''' The servo-power check only informs the user; the run continues after the message box closes.
    ''' </summary>
    Protected Overrides Sub OnStart()

        Me.lMotorStatus.Text = "..."

        If Not TalkCmc.IsServoPowerOn Then
            MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, Report.source + "-Report " + Title)
        End If

        Me.ReadValues()



        'Declare variables and constants
        Dim pe As Double
        Dim pd As Double
        Dim motion_time As Single
        Dim acc10_11 As Double
        Dim velScaled10_11 As Double
        Dim Tps As Double
        Dim TotDistDone08 As Double
        Dim TotDistDone09 As Double
        Dim TotDistDone60 As Double
        Dim TotTimeUsed08 As Double
        Dim Dp As Double
        Dim GOK As Boolean
        Dim profil_Array_Size As Integer
        ' prof_Nr takes cs and is the profile number used in every "&" command below, both for
        ' redefining and for restoring the profile.
        Dim prof_Nr As Integer = cs

        ' extreme values of velocity and position in the marked move phases
        Dim vA As Double
        Dim vB As Double
        Dim vC As Double
        Dim vD As Double
        Dim xA As Double
        Dim xB As Double
        Dim xC As Double
        Dim xD As Double
        Dim vPV As Double
        Dim xPV As Double
        Dim markIndex As Integer
        Dim markT4 As Integer
        Dim markT5 As Integer
        Dim markT6 As Integer
        Dim markT7 As Integer


        Dim plotUnit As String

        ' ValiScale converts between axis units and motor counts. It divides the velocity and
        ' acceleration limits below and is inverted for the profile scale factor.
        Dim ValiScale As Double = TalkCmc.Motors(motor).ScaleRes


        'Select the plot unit for rotary or linear axis
        If Me.rotaryFlag Then

            ' With rotaryFlag set, R is plotted in revolutions and W or D in degrees; every other
            ' axis is plotted in millimetres.
            If pAxis = CmcAxes.R Then
                plotUnit = "rev"
            Else
                plotUnit = "deg"
            End If

        Else


            plotUnit = "mm"
        End If

        TalkCmc.Controller.Send(Chr(CtrlChars.A))

        Dim plot_annot As String = Nothing


        Dim movement_title As String = Me.Title + " " + TalkCmc.Motors(Me.pAxis).Name + " Axis"

        Dim getOutBrake As String = ""
        Dim getInBrake As String = ""
        ' Brake commands are taken from the currently selected motor. Each "=" is doubled before
        ' the commands are inserted into the motion script. When no release command is configured,
        ' both placeholders are replaced with empty strings.
        If wbs.BrakeRelease <> "" Then
            getOutBrake = wbs.BrakeClose.Replace("=", "==")
            getInBrake = wbs.BrakeRelease.Replace("=", "==")
        End If

        If twin_motor <> CmcMotors.None AndAlso wtd.TwinDriveEnabled Then
            ' wbs is switched to the twin motor to read its brake commands, which are appended on
            ' a new line. It must be switched back before wbs.BrakeDelay is read further down.
            wbs.SetMotor(twin_motor)
            If wbs.BrakeRelease <> "" Then
                getOutBrake = getOutBrake + vbCr + wbs.BrakeClose.Replace("=", "==")
                getInBrake = getInBrake + vbCr + wbs.BrakeRelease.Replace("=", "==")
            End If

            'set current motor again
            wbs.SetMotor(motor)
        End If


        ' for ReportMes1 only x-y-z-r, s, experimental values to define velocity and move distance
        Dim mes1Vel As Double
        Dim mes1Acc As Double
        Dim mes1Vel_Linear_10Percent As Double
        Dim mes1Delta As Double
        Dim moveVel As Double
        Dim moveAcc As Double
        Dim moveVelMaxReturn As Double
        Dim moveAccMaxReturn As Double
        Dim tempAcc As Double
        Dim tempVel As Double

        Dim vr As MsgBoxResult

        'Check if the tab page of the report is selected
        Dim curTab = TabControlTrajectory.SelectedTab.Name
        ' Only the ramp tab sets up a move. On any other tab nothing is downloaded and GOK stays
        ' False, so the profile is neither redefined nor restored.
        Select Case curTab
            Case Me.TabPageRamp.Name
                ' A rotary R axis leaves OnStart immediately on this tab, before any parameter,
                ' script or profile is touched.
                If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                    Exit Sub
                Else
                    'Calculate max and min move acceleration and velocity

                    mes1Vel = TalkCmc.Modes.CNC.MeasuringVelocityMaximum     'maximum measuring velocity in linear axis settings
                    mes1Acc = TalkCmc.Modes.CNC.MeasuringAccelerationMaximum 'maximum measuring acceleration in linear axis settings
                    ' Example: a maximum measuring velocity of 100 with a setting of 10 gives a
                    ' desired velocity of 100 * 10 / 100 = 10.
                    mes1Vel_Linear_10Percent = (mes1Vel * ServiceSettings.Default.Mes1VelocityLinearPercent) / 100 'measure velocity = 10% of linear measuring velocity
                    moveAcc = mes1Acc
                    moveVelMaxReturn = 0
                    moveAccMaxReturn = 0
                    mes1Delta = ServiceSettings.Default.DistanceRangeLinear



                    ' calculate move velocity
                    If mes1Vel > moveVelMaxReturn Then
                        tempVel = mes1Vel
                    Else
                        tempVel = moveVelMaxReturn
                    End If


                    If mes1Acc > moveAccMaxReturn Then
                        tempAcc = mes1Acc
                    Else
                        tempAcc = moveAccMaxReturn
                    End If

                    'setting axis values scaled value to motor impulses
                    velScaled10_11 = tempVel / (ValiScale * 1000) ' [velScaled10_11] = mm/s
                    acc10_11 = tempAcc / (ValiScale * 1000000)    ' [acc10_11]    = mm/s²

                    TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity = velScaled10_11
                    TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration = acc10_11

                    ' The limits are read back after writing, so the twin axis receives whatever
                    ' value the property returns, not the locally computed one.
                    velScaled10_11 = TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity
                    acc10_11 = TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration


                    If twin_motor <> CmcMotors.None AndAlso wtd.TwinDriveEnabled Then
                        TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = velScaled10_11
                        TalkCmc.Axes(twin_motor).Ixx17MaximumProgramAcceleration = acc10_11
                    End If


                    ' set move velocity
                    moveVel = mes1Vel_Linear_10Percent

                    ' if move velocity is faster than maximum velocity, ask to use maximum velocity for this move only
                    If mes1Vel_Linear_10Percent > mes1Vel Then
                        vr = MsgBox("Desired positioning velocity is greater than the maximum velocity set in the axis settings." + vbCrLf + "Press 'Yes' to override maximum velocity, 'No' to try to move with desired velocity or 'Cancel' to abort move." + vbCrLf + "Desired velocity: " + "" & mes1Vel_Linear_10Percent & " " & plotUnit & "/s" & vbCrLf & "Maximum velocity: " & "" & mes1Vel & " " & plotUnit & "/s", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, Report.source + "-Report " + Title)
                        If vr = MsgBoxResult.Yes Then
                            ' increase maximum velocity and programm acceleration for this move only
                            If mes1Vel_Linear_10Percent > tempVel Then
                                velScaled10_11 = mes1Vel_Linear_10Percent / (ValiScale * 1000)
                                TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity = velScaled10_11
                                If twin_motor <> CmcMotors.None AndAlso wtd.TwinDriveEnabled Then
                                    TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = velScaled10_11
                                End If
                                tempVel = mes1Vel_Linear_10Percent
                            End If
                            ' After 'Yes', moveVel stays at the desired velocity, and Ixx16 (the
                            ' twin's too) is raised to it when it exceeds tempVel.
                            mes1Vel = mes1Vel_Linear_10Percent
                        ElseIf vr = MsgBoxResult.No Then
                            moveVel = mes1Vel
                        Else
                            cancel = True
                            Exit Sub
                        End If
                    End If

                    ' set move delta, one extra forth and back move
                    pd = 0.05
                    ' maximum measuring relative move speed in 1/8 sec.
                    Tps = 0.5

                    ' Worked example with moveVel = 10 and pe = 100: TotTimeUsed08 = 20 / 100 =
                    ' 0.2, TotDistDone08 = 10 * 0.2 / 2 = 1, TotDistDone09 = 0.05 * 10 = 0.5,
                    ' TotDistDone60 = 10 * 0.5 = 5, so Dp = 5 + 2 + 1 = 8.
                    pe = moveAcc
                    TotTimeUsed08 = (2 * moveVel) / pe
                    TotDistDone08 = (moveVel * TotTimeUsed08) / 2
                    TotDistDone09 = pd * moveVel
                    TotDistDone60 = (moveVel * Tps)
                    Dp = TotDistDone60 + (2 * TotDistDone08) + (2 * TotDistDone09)

                    ' distance check
                    If (mes1Delta < Dp) Then
                        vr = MsgBox("The calculated move distance by the velocity and acceleration set in report settings is greater than the moves distance range. Do you want to move and increase the moves distance range?" + vbCrLf + "Move distance = " & Dp & "[" & plotUnit & "]" + vbCrLf + vbCrLf + "'Cancel' to abort move.", _
                                                    MsgBoxStyle.Question + MsgBoxStyle.OkCancel, Report.source + "-Report " + Title)
                        If vr = MsgBoxResult.Ok Then
                            If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                                ServiceSettings.Default.DistanceRangeRotary = Dp
                            Else
                                ServiceSettings.Default.DistanceRangeLinear = Dp
                            End If
                        Else
                            cancel = True
                            Exit Sub
                        End If
                    End If

                    ' The annotation shows distance, velocity and acceleration in the plot unit.
                    ' It is drawn on both charts built after gathering.
                    plot_annot = " d=" & Dp & "[" & plotUnit & "]" & " v=" & moveVel & "[" & plotUnit & "/s]" & " a=" & pe & "[" & plotUnit & "/s²]"

                    ' This is the gather time in milliseconds for the forth-and-back move. For the
                    ' example above, (0.4 + 0.1 + 0.5) * 1000 * 2 = 2000, plus two brake delays.
                    motion_time = (2 * TotTimeUsed08 + 2 * pd + Tps) * 1000 * 2 + 2 * wbs.BrakeDelay


                    'Load trajectory
                    Dim sr As New StreamReader(New MemoryStream(My.Resources.Report_Pos_PVT))

                    Dim zrc As New MemoryStream
                    Dim sw As New StreamWriter(zrc)

                    Dim line As String
                    Do While Not sr.EndOfStream
                        line = sr.ReadLine

                        line = line.Replace(";Release Brake", getInBrake)
                        line = line.Replace(";Close Brake", getOutBrake)

                        sw.WriteLine(line)
                        sw.Flush()
                    Loop
                    TalkCmc.DownloadFile(sw.BaseStream)
                    sw.Close()

                    sr.Close()
                    zrc.Close()

                    ' GOK marks that the script was downloaded; only then is the coordinate
                    ' profile redefined and later restored.
                    GOK = True

                    '******************************************************************************************
                    '   Summary
                    '
                    '   (y)^^           | Move 60            | Move 60            |         > Move 10   |
                    '      |            | p60=p10+vas*t60/2  | p60=p10+vas*t60/2  |         | pa=v*ta/2 |
                    '      |    Move 08 |<- p08           ->|    Move 09 |<- p09 ->|    Move 08 |<-p08->|
                    '      |   <-pt->   |                L                     4  |   <-pt->   |           v
                    '      |         3 2|                   4                   L|         8 7|          4
                    ' -----F-------------S------------------------------------------------------------------------------(x)
                    ' ta=v/a
                    ' vas<v  a08[pt]
                    ' p60=vas*t60  p60/2=p10
                    ' 5 5...        2 Start der Phase "4 Veraenderung der Geschwindigkeit"
                    ' ts = v/a       2 Zeit fuer fuer Geschwindigkeitsaenderung nach vas
                    ' t60 = 10; Ts                       2 Zeit für fuer Bewegung mit Minimalgeschwindigkeit
                    ' pt = (v / a) / 2 * v      2 Weg fuer Geschwindigkeitsaenderung nach vas
                    ' p10 = t09 * v               2 Weg fuer Bewgung auf v
                    ' p60 = v * Ts                  2 Weg fuer Minimalgeschwindigkeit
                    '*******************************************************************************************

                    'Start Parameter setup
                    TalkCmc.Controller.SendAssignment("P2681", moveVel)     ' move speed
                    TalkCmc.Controller.SendAssignment("P2682", pe)    ' acceleration
                    TalkCmc.Controller.SendAssignment("P2600", pd * 1000)  ' p09-distance on speed v * ( 1000 vor Anzeige)
                    TalkCmc.Controller.SendAssignment("P2688", Tps * 1000)  ' minimale Bewegungszeit in 1/8 Sec. ( 1000 vor Anzeige)
                    TalkCmc.Controller.SendAssignment("P2684", TotTimeUsed08 * 1000) ' ts
                    TalkCmc.Controller.SendAssignment("P2685", TotDistDone08)
                    TalkCmc.Controller.SendAssignment("P2686", TotDistDone09) ' p09
                    TalkCmc.Controller.SendAssignment("P2687", TotDistDone60) ' p60
                    TalkCmc.Controller.SendAssignment("P889", wbs.BrakeDelay)
                End If
        End Select

        ' The axis number is formatted into the I-variable name. The replies are stored in the
        ' fields, and ip08 and iv08 feed the data item set created below.
        ip08 = TalkCmc.Controller.SendQuery("I" & Val(Me.pAxis) & "08")
        ip09 = TalkCmc.Controller.SendQuery("I" & Val(Me.pAxis) & "09")
        ip60 = TalkCmc.Controller.SendQuery("I" & Val(Me.pAxis) & "60")
        iv08 = TalkCmc.Controller.SendQuery("I" & Val(Me.vAxis) & "08")
        iv09 = TalkCmc.Controller.SendQuery("I" & Val(Me.vAxis) & "09")
        iv60 = TalkCmc.Controller.SendQuery("I" & Val(Me.vAxis) & "60")

        ' Example: an axis value of 3 gives the item set "M03" and the collection name
        ' "Report.Moves.M03"; the same name is used when series are looked up or created after
        ' gathering.
        Dim itemsetNr As String = "M" & Val(pAxis).ToString("00")
        Dim cname As String = "Report.Moves." + itemsetNr

        CreateDataItemSetMoves(cname, itemsetNr, plotUnit, ValiScale, ip08, iv08)

        Dim version As String() = Nothing

        If GOK Then
            'Dimension and store original parameters
            profil_Array_Size = TalkCmc.Motors.MaxNumber
            If profil_Array_Size > 0 Then
                ReDim version(profil_Array_Size)
                For k = 1 To profil_Array_Size
                    version(k) = TalkCmc.Controller.Send("&" & prof_Nr & "#" & k & "->")
                Next
                'Define new memory profile for report
                TalkCmc.Controller.Send("&" & prof_Nr & "UNDEFINE")
                TalkCmc.Controller.Send("&" & prof_Nr & "A")
                ' The axis is mapped into the profile with a scale of 1 / ValiScale; for example,
                ' ValiScale 0.0005 gives 2000. The twin axis gets the same scale so both drives
                ' follow one command.
                TalkCmc.Controller.Send("&" & prof_Nr & "#" & pAxis & "->" & TalkCmc.Controller.DoubleToString(1 / ValiScale) & "X")
                If twin_motor <> CmcMotors.None AndAlso wtd.TwinDriveEnabled Then
                    TalkCmc.Controller.Send("&" & prof_Nr & "#" & twin_pAxis & "->" & TalkCmc.Controller.DoubleToString(1 / ValiScale) & "X")
                End If
            End If
        End If


        ' Sample count and gather time must be set on the selected item set before Gather is
        ' started.
        TalkDG.DataItemSetSelected.Samples = ServiceSettings.Default.PlotSamples
        TalkDG.DataItemSetSelected.Time = motion_time

        KillAxes()

        If swver >= 30 Then
            Select Case pAxis
                Case 9, 10
                    ' The sleep blocks the UI thread for the full three seconds.
                    TalkCmc.Controller.Send("P981=0enableplc23")
                    System.Threading.Thread.Sleep(3000)  'wait max 3 second for plc 23 to be activated
                Case Else 'Definition of virtual axis if used for linear motor groups (X, Y or Z with main and sub-motor)
                    'ONLY if is a virtual axis connected
                    TalkCmc.Controller.Send("#" & vAxis & "J/#" & pAxis & "J/")
                    If twin_motor <> CmcMotors.None AndAlso wtd.TwinDriveEnabled Then
                        TalkCmc.Controller.Send("#" & twin_vAxis & "J/#" & twin_pAxis & "J/")
                    End If
            End Select
        Else
            'only for versions < 3.xxx
            TalkCmc.Controller.Send("displc11")
            TalkCmc.Controller.Send("#" & pAxis & "J/")
            If twin_motor <> CmcMotors.None AndAlso wtd.TwinDriveEnabled Then
                TalkCmc.Controller.Send("#" & twin_pAxis & "J/")
            End If
        End If

        ' M603 is set to 1 just before gathering and reset to 0 right after the wait loop, so it
        ' brackets the whole measured move.
        TalkCmc.Controller.Send("&" & prof_Nr & "%100") ' percentage for position
        TalkCmc.Controller.SendAssignment("M603", 1)

        ' Both fields are cleared so the wait loop below cannot end on a previous run's plot name,
        ' and so no stale data items are evaluated.
        Me.plot_name = Nothing
        Me.dataItems = Nothing

        'Gather data and start automatic job
        Select Case Me.TabControlTrajectory.SelectedTab.Name 'DA die Items fix sind, auch Start parametrisieren
            Case Me.TabPageRamp.Name  'folgt eine Bewegung und ist damit dynamisch
                If swver >= 30 Then
                    ' The gather command differs by software version. On other tabs no gather is
                    ' started, and the wait loop then ends only when cancel is set.
                    TalkDG.Gather(New DataGathering.GatheredDataDelegate(AddressOf talkDG_GatherDataCallBack), "&" & prof_Nr & "ABR900", "P899", "1", "0", "3", New DataGathering.GatherAbort(AddressOf talkDG_GatherAbort))
                Else
                    TalkDG.Gather(New DataGathering.GatheredDataDelegate(AddressOf talkDG_GatherDataCallBack), "&" & prof_Nr & "B900R GAT", "P899", "1", "0", "3", New DataGathering.GatherAbort(AddressOf talkDG_GatherAbort))
                End If

        End Select

        'Wait for data gathering end
        Do
            System.Threading.Thread.Sleep(10)
            ' DoEvents keeps the form responsive while waiting, so a kill can run OnKill and set
            ' cancel.
            Application.DoEvents()
        Loop Until Me.plot_name IsNot Nothing Or Me.cancel


        TalkCmc.Controller.SendAssignment("M603", 0)

        ' kill brakes again
        KillAxes()

        ' loeschen zrc-profile
        If GOK Then
            If profil_Array_Size > 0 Then
                TalkCmc.Controller.Send("&" & prof_Nr & "UNDEFINE")
                For k = 1 To profil_Array_Size
                    TalkCmc.Controller.Send("&" & prof_Nr & "#" & k & "->" & version(k))
                Next
            End If
        End If

        If swver >= 30 Then

        Else
            'only for versions < 3.xxx
            TalkCmc.Controller.Send("enaplc11")
        End If


        ' dataItems stays Nothing when gathering was cancelled or returned no items; in that case
        ' pData keeps its previous values.
        If Not Me.dataItems Is Nothing Then

            Dim selectedItems As List(Of LineChartSeries) = New List(Of LineChartSeries)
            ' Each series is looked up in the shared cache by item name and plot name, and a new
            ' one is created only when no cached series exists.
            For Each item As IDataItem In CType(Me.dataItems, ObservableDictionary(Of String, IDataItem)).Values
                Dim key = LineChartSeries.GetKey(item.Name, Me.plot_name)
                Dim series As LineChartSeries
                If LineChartSeries.Series.ContainsKey(key) Then
                    series = LineChartSeries.Series(key)
                Else
                    series = New LineChartSeries(cname, item.Name, Me.plot_name)
                End If
                selectedItems.Add(series)
            Next
            selectedItems.Sort()


            Dim dataPos As New Toolbox.Chart.DataChart
            dataPos.SetData(movement_title, plot_annot, Now, selectedItems)


            ' The CSV holds every gathered series of the full chart and is stored per axis in
            ' pData.
            Dim chartPosData As New CsvData(dataPos.LineChart.GetStringCsv)

            'Calculate data for results table

            'X scaled values for calculating max or min velocities
            Dim dicpKey = LineChartSeries.GetKey(dicp, Me.plot_name)
            Dim ichart_dicp As LineChartSeries
            If LineChartSeries.Series.ContainsKey(dicpKey) Then
                ichart_dicp = LineChartSeries.Series(dicpKey)
            Else
                ichart_dicp = New LineChartSeries(cname, dicp, Me.plot_name)
            End If

            'actual values for measurement point
            Dim diapKey = LineChartSeries.GetKey(diap, Me.plot_name)
            Dim ichart_diap As LineChartSeries
            If LineChartSeries.Series.ContainsKey(diapKey) Then
                ichart_diap = LineChartSeries.Series(diapKey)
            Else
                ichart_diap = New LineChartSeries(cname, diap, Me.plot_name)
            End If


            'V scaled values for calculating max or min velocities
            Dim dicvKey = LineChartSeries.GetKey(dicv, Me.plot_name)
            Dim ichart_dicv As LineChartSeries
            If LineChartSeries.Series.ContainsKey(dicvKey) Then
                ichart_dicv = LineChartSeries.Series(dicvKey)
            Else
                ichart_dicv = New LineChartSeries(cname, dicv, Me.plot_name)
            End If

            'actual values for measurement point
            Dim diavKey = LineChartSeries.GetKey(diav, Me.plot_name)
            Dim ichart_diav As LineChartSeries
            If LineChartSeries.Series.ContainsKey(diavKey) Then
                ichart_diav = LineChartSeries.Series(diavKey)
            Else
                ichart_diav = New LineChartSeries(cname, diav, Me.plot_name)
            End If



            Dim dim84Key = LineChartSeries.GetKey(dim84, Me.plot_name)
            Dim ichart_dim84 As LineChartSeries
            If LineChartSeries.Series.ContainsKey(dim84Key) Then
                ichart_dim84 = LineChartSeries.Series(dim84Key)
            Else
                ichart_dim84 = New LineChartSeries(cname, dim84, Me.plot_name)
            End If

            'Filter V dataitems: Plot is dv and dv2 actual velocity
            Dim filteredItems As List(Of LineChartSeries) = New List(Of LineChartSeries)
            Dim vData As New Toolbox.Chart.DataChart
            filteredItems.Add(ichart_dicv)
            filteredItems.Add(ichart_diav)
            ichart_dicv.Format.Visible = True
            ichart_diav.Format.Visible = True
            vData.SetData(movement_title, plot_annot, Now, filteredItems)
            vData.LineChart.Legend.Visible = False
            Dim vImage = vData.LineChart.GetImage(New Size(800, 600))


            'for X, Y, Z axis
            'Filter X dataitems: Plot is dx and dx2 actual velocity


            Dim pfItems As List(Of LineChartSeries) = New List(Of LineChartSeries)
            ' The position chart is built the same way as the velocity chart, from the two
            ' position series.
            Dim pfData As New Toolbox.Chart.DataChart
            pfItems.Add(ichart_dicp)
            pfItems.Add(ichart_diap)
            ichart_dicp.Format.Visible = True
            ichart_diap.Format.Visible = True
            pfData.SetData(movement_title, plot_annot, Now, pfItems)
            pfData.LineChart.Legend.Visible = False
            Dim pfImage = pfData.LineChart.GetImage(New Size(800, 600))

            Dim markTime As Double

            ' dim84 carries phase markers sampled alongside the other series, so markIndex
            ' addresses the same sample in the velocity and position series. Marker 1 resets the
            ' positive-direction extremes and 4 accumulates them; -1 and -4 do the same for the
            ' negative direction.
            For Each pointer As PointF In ichart_dim84.Data.Values
                markTime = pointer.Y

                ' If marker 1 never occurs, vA, vB, xA and xB stay at their initial value 0 and
                ' the comparisons start from 0.
                If markTime = 1 Then
                    vA = Double.MinValue
                    vB = Double.MaxValue
                    xA = Double.MinValue
                    xB = Double.MaxValue
                End If


                If markTime = 4 Then
                    If markT4 = 0 Then
                        markT4 = markIndex
                    End If


                    ' If markIndex is past the end of a series, vPV or xPV keeps the previous
                    ' sample, which is compared again.
                    If markIndex < ichart_diav.Data.Values.Count Then
                        vPV = ichart_diav.Data.Values(markIndex).Y
                    End If

                    ' Example: velocities 9, 11 and 10 under marker 4 give vA = 11 and vB = 9.
                    If vPV > vA Then
                        vA = vPV
                    End If
                    If vPV < vB Then
                        vB = vPV
                    End If


                    If markIndex < ichart_diap.Data.Values.Count Then
                        xPV = ichart_diap.Data.Values(markIndex).Y
                    End If

                    If xPV > xA Then
                        xA = xPV
                    End If
                    If xPV < xB Then
                        xB = xPV
                    End If
                End If

                If markTime = 5 Then
                    If markT5 = 0 Then
                        markT5 = markIndex
                    End If
                End If


                If markTime = -1 Then
                    vC = Double.MinValue
                    vD = Double.MaxValue
                    xC = Double.MinValue
                    xD = Double.MaxValue
                End If

                If markTime = -4 Then
                    If markT6 = 0 Then
                        markT6 = markIndex
                    End If

                    If markIndex < ichart_diav.Data.Values.Count Then
                        vPV = ichart_diav.Data.Values(markIndex).Y
                    End If

                    If vPV > vC Then
                        vC = vPV
                    End If
                    If vPV < vD Then
                        vD = vPV
                    End If

                    If markIndex < ichart_diap.Data.Values.Count Then
                        xPV = ichart_diap.Data.Values(markIndex).Y
                    End If

                    If xPV > xC Then
                        xC = xPV
                    End If
                    If xPV < xD Then
                        xD = xPV
                    End If
                End If

                If markTime = -5 Then
                    If markT7 = 0 Then
                        markT7 = markIndex
                    End If
                End If

                markIndex += 1
            Next pointer




            ' Distance, velocity and acceleration are stored in the rotary slots only for R with
            ' the rotary option, and in the linear slots otherwise.
            If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                pData.DistanceRotary = Dp
                pData.VelocityRotary = moveVel
                pData.AccelerationRotary = pe
            Else
                pData.DistanceLinear = Dp
                pData.VelocityLinear = moveVel
                pData.AccelerationLinear = pe
            End If


            ' Only X, Y, Z and R have result slots; for any other axis the charts and extremes are
            ' computed but not stored.
            Select Case pAxis
                Case CmcAxes.X
                    pData.CsvX = chartPosData
                    pData.VelImageX = vImage
                    pData.VelMaxPc1X = vA
                    pData.VelMinPc1X = vB
                    pData.VelMaxNc1X = vC
                    pData.VelMinNc1X = vD
                    pData.PosImageX = pfImage
                    pData.PosMaxPc1X = xA
                    pData.PosMinPc1X = xB
                    pData.PosMaxNc1X = xC
                    pData.PosMinNc1X = xD
                Case CmcAxes.Y
                    pData.CsvY = chartPosData
                    pData.VelImageY = vImage
                    pData.VelMaxPc1Y = vA
                    pData.VelMinPc1Y = vB
                    pData.VelMaxNc1Y = vC
                    pData.VelMinNc1Y = vD
                    pData.PosImageY = pfImage
                    pData.PosMaxPc1Y = xA
                    pData.PosMinPc1Y = xB
                    pData.PosMaxNc1Y = xC
                    pData.PosMinNc1Y = xD
                Case CmcAxes.Z
                    pData.CsvZ = chartPosData
                    pData.VelImageZ = vImage
                    pData.VelMaxPc1Z = vA
                    pData.VelMinPc1Z = vB
                    pData.VelMaxNc1Z = vC
                    pData.VelMinNc1Z = vD
                    pData.PosImageZ = pfImage
                    pData.PosMaxPc1Z = xA
                    pData.PosMinPc1Z = xB
                    pData.PosMaxNc1Z = xC
                    pData.PosMinNc1Z = xD
                Case CmcAxes.R
                    pData.CsvR = chartPosData
                    pData.VelImageR = vImage
                    pData.VelMaxPc1R = vA
                    pData.VelMinPc1R = vB
                    pData.VelMaxNc1R = vC
                    pData.VelMinNc1R = vD
                    pData.PosImageR = pfImage
                    pData.PosMaxPc1R = xA
                    pData.PosMinPc1R = xB
                    pData.PosMaxNc1R = xC
                    pData.PosMinNc1R = xD
            End Select

        End If
    End Sub

#End Region

#Region "OnKill"
    ''' <summary>
    ''' Setting cancel ends OnStart's wait loop, after which OnStart still resets M603, kills the
    ''' axes and restores the profile.
    ''' </summary>
    Protected Overrides Sub OnKill()
        TalkCmc.Controller.Send("M85=0")
        abort = True
        cancel = True
    End Sub
#End Region

#Region "OnMotorEnabledChanged"
    Protected Overrides Sub OnMotorEnabledChanged(ByVal enabled As Boolean)
        If enabled Then
            If TalkCmc.SoftwareVersion >= 30 Then
                ' From version 30 on, axes up to 4 are defined together with their virtual axis
                ' (and the twin's pair when the twin drive is on); other axes are defined alone.
                Select Case pAxis
                    Case Is <= 4 'Maps x,y,z und c over v0 bis v3 use, all other is axis
                        'we have a linear axis, V is NOT YET defined
                        'Definition of virtual axis if used for linear motor groups (X, Y or Z with main and sub-motor)
                        'ONLY if is a virtual axis connected

                        Me.TalkCmc.Controller.Send("#" & Me.vAxis & "J/#" & Me.pAxis & "J/")
                        If Not wtd Is Nothing Then
                            ' Not binds tighter than And, so the twin axis is defined only when it
                            ' is set and the twin drive is enabled. The Nothing check on wtd
                            ' precedes this.
                            If Not twin_pAxis = CmcAxes.None And wtd.TwinDriveEnabled Then
                                Me.TalkCmc.Controller.Send("#" & Me.twin_vAxis & "J/#" & Me.twin_pAxis & "J/")
                            End If
                        End If

                    Case Else
                        Me.TalkCmc.Controller.Send("#" & Me.pAxis & "J/") 'Definition of axis for groups
                End Select
            Else
                'only for versions < 3.xxx
                Me.TalkCmc.Controller.Send("#" & Me.pAxis & "J/")
                If Not wtd Is Nothing Then
                    If Not twin_pAxis = CmcAxes.None And wtd.TwinDriveEnabled Then
                        Me.TalkCmc.Controller.Send("#" & Me.twin_pAxis & "J/")
                    End If
                End If
            End If

        End If
    End Sub
#End Region

#Region "Private Stuff"

    Private Sub ReadValues()

    End Sub

    Private Sub AddHandlers()

    End Sub

    Private Sub RemoveHandlers()

    End Sub

#End Region

    ''' <summary>
    ''' The tab caption is taken from Title when the form loads.
    ''' </summary>
    Private Sub Report_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.TabPageRamp.Text = Me.Title
    End Sub
End Class
