' Runs a position-step test on the selected motor and reports its rise time, overshoot and
' settling time, along with the loop gains in force at the time. MotorSelected and OnStart both
' call ReadValues, which copies the gains into the shared pData object. OnStart then prepares the
' controller: it builds the brake commands, sets scaled velocity and acceleration limits,
' downloads the ramp program and maps only the tested motor (and its twin) into coordinate system
' cs. It then starts a gather and waits until plot_name is set or OnKill sets cancel. Afterwards
' it restores the saved motor mappings, analyses the gathered series and stores the figures, a
' chart image and CSV text in pData under the axis letter.
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Toolbox.PropertyGrid

Imports Vallerix.BrileLin.Driver

Imports System.IO
Imports System.Math
Imports System.Drawing
Imports Vallerix.Cmm.Support.Forms

Imports Vallerix.Collections

Public Class ReportPosStep
    Inherits RepContent

#Region "Fields"

    ''' <summary>
    ''' Identifier returned by Key. It is a public shared field, so it can be reassigned from
    ''' outside and every instance reads the same value.
    ''' </summary>
    Public Shared ClassKey As Integer = 4

    ''' <summary>
    ''' Holds the per-axis results of this report. OnDataCollectionChanged adds this one instance to
    ''' pDataCollection, so results for X, Y, Z and R build up in the same object across runs.
    ''' </summary>
    Private pData As New ReportPosStepData

    ''' <summary>
    ''' Set by MotorSelected. It selects degrees or revolutions instead of mm and which options
    ''' supply the positioning limits in OnStart.
    ''' </summary>
    Private rotaryFlag As Boolean

    ''' <summary>
    ''' Filled by OnStart from controller queries of the selected axis (suffixes 08, 09 and 60).
    ''' ip08 is passed to CreateDataItemSetTunning.
    ''' </summary>
    Private ip08 As Integer
    Private ip09 As Integer
    Private ip60 As Integer

#End Region

#Region "ctor"

    Public Sub New()

        InitializeComponent()

    End Sub

#End Region

#Region "Methods and Functions"

    ''' <summary>
    ''' CB routine for the selection of a motor. Allows to check the type of the selected motor 
    ''' </summary>
    ''' <remarks>Called from base class ReportBase as soon as the selected motor changes</remarks>
    Protected Overrides Sub MotorSelected()

        ' [14 May 09] update the GUI handlers
        RemoveHandlers()

        ' Flags, Werte ctrl
        ReadValues()

        ' if NC with rotary table then Axis(4) (and 9 and 10 motors)  
        If (pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable) _
            Or pAxis = CmcAxes.D _
            Or pAxis = CmcAxes.E Then

            ' Applies to the R axis only when the rotary option is enabled; the D and E axes
            ' always count as rotary.
            rotaryFlag = True

        Else

            rotaryFlag = False

        End If

        ' Runs after rotaryFlag is updated, so any handler added here sees the new motor type.
        AddHandlers()

    End Sub

    ''' <summary>
    ''' All the Is…Needed properties return True, so the base report shows motor selection, status,
    ''' brake, motor controls and twin-drive controls for this test.
    ''' </summary>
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

    Public Overrides ReadOnly Property IsTwinDriveNeeded As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "Position Step"
        End Get
    End Property

    ''' <summary>
    ''' Fixed value of 500 handed to the base class; its unit is decided where the base class uses
    ''' it.
    ''' </summary>
    Public Overrides ReadOnly Property Dispatch_Thread_Time As Integer
        Get
            Return 500
        End Get
    End Property

    Protected Overrides Sub OnDataCollectionChanged()

        ' The guard keeps the shared pData from being added twice when the collection changes more
        ' than once.
        If Not pDataCollection.Contains(pData) Then

            pDataCollection.Add(pData)

        End If

    End Sub

    ''' <summary>
    ''' Automated runs take the same path as pressing Start, which ends in OnStart.
    ''' </summary>
    Public Overrides Sub OnDoJob()

        'call start operation
        Start_PerformClick()

    End Sub

    Protected Overrides Sub OnKill()

        ' Clears M85 on the controller before the flags are set.
        TalkCmc.Controller.Send("M85=0")

        ' cancel ends the wait loop in OnStart; the gather-abort callback is the other route out.
        abort = True
        cancel = True

    End Sub

    Protected Overrides Sub OnStart()
        Dim iAxes As Integer
        Dim iVel As Single
        Dim bEx As Boolean
        Dim p7 As Double
        Dim dWegNew As Double

        ' Gives visible feedback while the long, UI-blocking setup runs.
        lMotorStatus.Text = "..."

        ' Only warns; the test still goes on without servo power.
        If TalkCmc.IsServoPowerOn = False Then

            MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, Report.source & "-Report " & Title)

        End If

        ' Flags, Werte ctrl
        ReadValues()

        ' Converts between controller counts and display units. It feeds the limits, the
        ' coordinate-system scale 1/scale_res and the tuning data set.
        Dim scale_res As Double
        scale_res = TalkCmc.Motors(motor).ScaleRes

        Dim disUnit As String
        ' R is measured in revolutions, other rotary axes (D, E) in degrees, and linear axes in
        ' mm. The unit appears in the chart subtitle and in the axis labels.
        If rotaryFlag Then
            If pAxis = CmcAxes.R Then
                disUnit = "rev"
            Else
                disUnit = "deg"
            End If

        Else
            disUnit = "mm"

        End If

        ' prepare tune ...

        TalkCmc.Controller.Send(Chr(CtrlChars.A))
        Dim x As String = Nothing
        Dim sv As String
        sv = String.Concat(Title, " ", TalkCmc.Motors(pAxis).Name, " Axis")

        'Write 77 Macro Close Brake and CW --> "I6112==1"
        ' Write 78 Macro Release Brake and CW --> "I6111==1"
        Dim CloseBrakeCWTxt As String = ""
        Dim ReleaseBrakeCWTxt As String = ""
        ' Brake commands are turned into comparison form by doubling "=", so "Mxx=1" becomes
        ' "Mxx==1". Later these strings replace the placeholder lines of the ramp program. If
        ' there is no release command, both strings stay empty and the placeholder lines are
        ' written out blank.
        If Not wbs.BrakeRelease = "" Then
            CloseBrakeCWTxt = wbs.BrakeClose.Replace("=", "==")
            ReleaseBrakeCWTxt = wbs.BrakeRelease.Replace("=", "==")
        End If
        ' For an enabled twin drive, the twin's brake commands are appended after a carriage
        ' return so that both motors switch together. wbs is switched to the twin and must then be
        ' switched back to motor, because wbs.BrakeDelay is read later for the main motor.
        If Not twin_motor = CmcMotors.None Then
            If wtd.TwinDriveEnabled Then
                wbs.SetMotor(twin_motor)
                If Not wbs.BrakeRelease = "" Then
                    CloseBrakeCWTxt &= vbCr & wbs.BrakeClose.Replace("=", "==")
                    ReleaseBrakeCWTxt &= vbCr & wbs.BrakeRelease.Replace("=", "==")
                End If
                wbs.SetMotor(motor)
            End If
        End If

        Dim ipCNCPositioningVelocityMaximum As Double
        Dim ipCNCPositioningAccelerationMaximum As Double

        ' D and E motors take their limits from the PHS options, other rotary motors from the
        ' rotary options, and linear motors from the CNC mode.
        If rotaryFlag Then
            If motor = CmcMotors.D Or motor = CmcMotors.E Then
                ipCNCPositioningVelocityMaximum = TalkCmc.Options.PHS.CNCPositioningVelocityMaximum
                ipCNCPositioningAccelerationMaximum = TalkCmc.Options.PHS.CNCPositioningAccelerationMaximum
            Else
                ipCNCPositioningVelocityMaximum = TalkCmc.Options.Rotary.CNCPositioningAccelerationMaximum
                ipCNCPositioningAccelerationMaximum = TalkCmc.Options.Rotary.CNCPositioningAccelerationMaximum
            End If

        Else
            ipCNCPositioningVelocityMaximum = TalkCmc.Modes.CNC.PositioningVelocityMaximum
            ipCNCPositioningAccelerationMaximum = TalkCmc.Modes.CNC.PositioningAccelerationMaximum
        End If


        ' Only the Ramp tab prepares and starts a motion. A rotary R axis returns here before
        ' anything is changed on the controller, so no coordinate system is remapped.
        If Me.TabControlTrajectory.SelectedTab.Name = Me.TabPageRamp.Name Then

            If (pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable) Then
                Return
            End If

            ' The step velocity is a percentage of the CNC maximum positioning velocity, e.g. 100
            ' mm/s at 50 % gives dVel = 50.
            Dim dVel As Double = TalkCmc.Modes.CNC.PositioningVelocityMaximum * ServiceSettings.Default.PosStepVelocityLinearPercent / 100
            dWegNew = ServiceSettings.Default.PosStepDistanceLinear

            p7 = ServiceSettings.Default.PosStepDwellTimeLinear

            'neue Scale setzen
            Dim dMaxVel As Double = dVel / (scale_res * 1000)

            Dim factor As Double = 1000 * 1000
            ' Reduces to 1 / scale_res, e.g. 1 / 0.0005 = 2000, which is written as the maximum
            ' program acceleration.
            Dim iInc As Double = factor / (scale_res * 1000000)

            TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity = dMaxVel
            TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration = iInc
            ' The values are read back from the axis object, so the twin axis below gets exactly
            ' what the main axis now reports.
            dMaxVel = TalkCmc.Axes(motor).Ixx16MaximumProgramVelocity 'Maximum Program Velocity X15
            iInc = TalkCmc.Axes(motor).Ixx17MaximumProgramAcceleration

            If Not twin_motor = CmcMotors.None Then
                If wtd.TwinDriveEnabled Then
                    TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = dMaxVel
                    TalkCmc.Axes(twin_motor).Ixx17MaximumProgramAcceleration = iInc
                End If
            End If

            ' Subtitle for both charts, e.g. " d=10[mm] v=50[mm/s]".
            x = " d=" & dWegNew & "[" & disUnit & "] v=" & dVel & "[" & disUnit & "/s]"

            ' Gather duration in ms: the time to travel the step there and back, plus two brake
            ' delays and two dwells. With d = 10, v = 50, brake delay 100 and dwell 250: 400 + 200
            ' + 500 = 1100.
            iVel = (Abs(2 * dWegNew / dVel * 1000) + 2 * wbs.BrakeDelay + 2 * p7)

            ' The ramp program is taken from a resource and copied line by line. The placeholder
            ' lines ";Release Brake" and ";Close Brake" are replaced with the brake commands built
            ' above.
            Dim SR As New StreamReader(New MemoryStream(My.Resources.Report_Ramp))
            Dim MS As New MemoryStream
            Dim SW As New StreamWriter(MS)
            Dim line As String
            Do Until (SR.EndOfStream = True)
                line = SR.ReadLine

                line = line.Replace(";Release Brake", ReleaseBrakeCWTxt)
                line = line.Replace(";Close Brake", CloseBrakeCWTxt)

                SW.WriteLine(line)
                ' Flushing after each line keeps the memory stream complete before SW.BaseStream
                ' is handed to DownloadFile.
                SW.Flush()

            Loop

            TalkCmc.DownloadFile(SW.BaseStream)
            SW.Close()
            SR.Close()
            MS.Close()

            ' Marks that the coordinate system must be remapped before the gather and restored
            ' after it.
            bEx = True

            ' The downloaded program's parameters: step distance, velocity, dwell, P895 = 1 and
            ' brake delay. They are sent only after the download.
            TalkCmc.Controller.SendAssignment("P890", dWegNew)
            TalkCmc.Controller.SendAssignment("P891", dVel)
            TalkCmc.Controller.SendAssignment("P894", p7)
            TalkCmc.Controller.Send("P895=1")

            TalkCmc.Controller.SendAssignment("P889", wbs.BrakeDelay)
            ' Adds two more dwell periods, so the example above grows from 1100 to 1600 ms.
            iVel = (iVel + 2 * p7)


        End If

        ' Each query name is built from the axis number plus a suffix; the replies are converted
        ' with CInt.
        ip08 = CInt(TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "08"))
        ip09 = CInt(TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "09"))
        ip60 = CInt(TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "60"))

        ' Two-digit motor tag, e.g. axis 3 gives "M03" and the label prefix "Report.Tuning.M03",
        ' which is used for every data item and series created below.
        Dim ScaleInfo As String = "M" & Val(pAxis).ToString("00")
        Dim LablePrefiix As String = "Report.Tuning." & ScaleInfo

        'Call get/set tuning point
        CreateDataItemSetTunning(LablePrefiix, ScaleInfo, disUnit, scale_res, ip08)

        ' prepare axes ...

        Dim axar_mlc() As String = Nothing

        If bEx Then

            ' Saves the current definition of every motor in coordinate system cs before it is
            ' cleared. axar_mlc is sized iAxes + 1, and index 0 is never used.
            iAxes = TalkCmc.Motors.MaxNumber

            ' [17 Jan 11] prevent exception if MaxNumber = 0
            If iAxes > 0 Then

                ReDim axar_mlc(iAxes)
                For i As Integer = 1 To iAxes

                    ' Send returns the controller's reply to the "#i->" query, and that reply is
                    ' replayed during the restore below.
                    axar_mlc(i) = TalkCmc.Controller.Send(("&" & cs & "#" & i.ToString & "->"))

                Next

                ' After UNDEFINE, only the tested motor (and an enabled twin) is mapped to X with
                ' scale 1/scale_res, so the program moves just that axis in display units.
                TalkCmc.Controller.Send("&" & cs & "UNDEFINE")
                TalkCmc.Controller.Send("&" & cs & "A")

                TalkCmc.Controller.Send("&" & cs & "#" & CInt(pAxis).ToString() & "->" & TalkCmc.Controller.DoubleToString(1 / scale_res) & "X")

                If Not twin_motor = CmcMotors.None Then

                    If wtd.TwinDriveEnabled Then

                        TalkCmc.Controller.Send("&" & cs & "#" & CInt(twin_pAxis).ToString() & "->" & TalkCmc.Controller.DoubleToString(1 / scale_res) & "X")

                    End If
                End If

            End If

        End If

        ' Gather size and length come from the settings and from the duration computed above; iVel
        ' stays 0 when the Ramp branch did not run.
        TalkDG.DataItemSetSelected.Samples = ServiceSettings.Default.PlotSamples
        TalkDG.DataItemSetSelected.Time = iVel

        ' Axes are killed both before the parameters are copied and after the gather.
        KillAxes()

        ' set tuning parameters

        ' [04 Mar 10] separate the setting of values based on the sw version
        If swver >= 30 Then

            ' request 223 Dec 2009 (Thu): enable g_active1 
            ' => set stages P981=0

            Select Case pAxis

                ' D and E get P981=0 plus a PLC enable, then a 3 s sleep on the calling thread,
                ' which freezes the UI during that time.
                Case CmcAxes.D, CmcAxes.E

                    TalkCmc.Controller.Send("P981=0enableplc23")

                    System.Threading.Thread.Sleep(3000)

                ' Other axes copy the position-loop motor's parameters into its velocity-loop
                ' axis, and into the twin pair when the twin drive is enabled.
                Case Else

                    ' read current value from internal parameter of motor x and write it into virtual axes
                    ' 0912 <motorx>J/<motor>J/  (copy from motor axes to virtual axes)
                    TalkCmc.Controller.Send("#" & CInt(vAxis).ToString & "J/#" & CInt(pAxis).ToString & "J/")

                    If twin_motor <> CmcMotors.None Then
                        If wtd.TwinDriveEnabled Then

                            TalkCmc.Controller.Send("#" & CInt(twin_vAxis).ToString & "J/#" & CInt(twin_pAxis).ToString & "J/")

                        End If
                    End If
            End Select
        Else

            ' copy current ip parameters into iv paramters (#1J/#7J/)
            TalkCmc.Controller.Send("displc11")
            ' For older software, PLC 11 is disabled first and re-enabled with enaplc11 after the
            ' test.
            TalkCmc.Controller.Send("#" & CInt(pAxis).ToString & "J/")
            If Not twin_motor = CmcMotors.None Then
                If wtd.TwinDriveEnabled Then
                    TalkCmc.Controller.Send("#" & CInt(twin_pAxis).ToString & "J/")
                End If
            End If
        End If

        ' Sent to coordinate system cs before the gather starts.
        TalkCmc.Controller.Send("&" & cs & "%100")

        ' [04 Mar 10] in Calibrate it is also possible to avoid the usage
        ' of a slave CPU by setting M603 (=> C080036AH) accordingly to 00000001H
        TalkCmc.Controller.SendAssignment("M603", 1)

        ' Both are cleared so that the wait loop and the "If Not dataItems Is Nothing" test react
        ' only to results from this run.
        plot_name = Nothing

        dataItems = Nothing

        Select Case Me.TabControlTrajectory.SelectedTab.Name

            ' The gather command string differs by software version; both forms use P885 and the
            ' abort callback talkDG_GatherAbort.
            Case Me.TabPageRamp.Name

                If swver >= 30 Then

                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "ABR900", "P885", "1", "0", "3", AddressOf talkDG_GatherAbort)

                Else
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "B900R GAT", "P885", "1", "0", "3", AddressOf talkDG_GatherAbort)
                End If

        End Select

        ' Polls every 10 ms and pumps UI messages so that gather results and OnKill can arrive. If
        ' no gather was started (another tab is selected), only cancel ends the loop.
        Do

            Threading.Thread.Sleep(10)

            Application.DoEvents()

        Loop Until (plot_name Is Nothing = False) Or cancel

        ' 2. Restore Scale
        TalkCmc.Controller.SendAssignment("M603", 0)

        ' The restore runs under the same bEx and iAxes conditions as the save, so axar_mlc is
        ' always filled when it is read here.
        KillAxes()

        If bEx Then

            If iAxes > 0 Then

                TalkCmc.Controller.Send("&" & cs & "UNDEFINE")

                For i As Integer = 1 To iAxes

                    TalkCmc.Controller.Send("&" & cs & "#" & i.ToString & "->" & axar_mlc(i))

                Next

            End If

        End If

        If swver >= 30 Then

            ' [13 Oct 11] not send any enable plc command, instead use the Reset Button

        Else
            ' if a motor parameters is changed the following initializations are required
            ' to avoid blocking measurements. You must send the reset button or power on cnc, if
            ' any notifications occur !!!
            TalkCmc.Controller.Send("enaplc11")
        End If

        ' make report
        ' add a new set of data items to the data item store

        If Not dataItems Is Nothing Then

            ' Collects one series per gathered item, reusing existing series by key. The list,
            ' sorted, feeds the CSV table.
            Dim lcss As New List(Of LineChartSeries)

            For Each diac As IDataItem In dataItems.Values

                Dim tempLineName As String = LineChartSeries.GetKey(diac.Name, plot_name)
                Dim tempLine As LineChartSeries
                If LineChartSeries.Series.ContainsKey(tempLineName) Then

                    tempLine = LineChartSeries.Series(tempLineName)

                Else

                    tempLine = New LineChartSeries(LablePrefiix, diac.Name, plot_name)

                End If

                lcss.Add(tempLine)

            Next

            lcss.Sort()

            Dim tempdicP As LineChartSeries
            Dim tempdicaaPosition As LineChartSeries
            Dim tempdicaaVelocity As LineChartSeries
            Dim tempdicPos As LineChartSeries
            Dim tempdicXTrap As LineChartSeries

            ' The five fixed series are looked up by field keys. dicp gives the start position and
            ' the time base for the derived lines, diap the measured position, and dim84 the
            ' sample times with the motor state in Y.
            Dim tempName As String = LineChartSeries.GetKey(dicp, plot_name)

            If LineChartSeries.Series.ContainsKey(tempName) Then

                tempdicP = LineChartSeries.Series(tempName)

            Else

                tempdicP = New LineChartSeries(LablePrefiix, dicp, plot_name)

            End If

            tempName = LineChartSeries.GetKey(diap, plot_name)
            If LineChartSeries.Series.ContainsKey(tempName) Then

                tempdicaaPosition = LineChartSeries.Series(tempName)

            Else

                tempdicaaPosition = New LineChartSeries(LablePrefiix, diap, plot_name)

            End If

            tempName = LineChartSeries.GetKey(dicv, plot_name)
            If LineChartSeries.Series.ContainsKey(tempName) Then

                tempdicPos = LineChartSeries.Series(tempName)

            Else

                tempdicPos = New LineChartSeries(LablePrefiix, dicv, plot_name)

            End If

            tempName = LineChartSeries.GetKey(diav, plot_name)
            If LineChartSeries.Series.ContainsKey(tempName) Then

                tempdicaaVelocity = LineChartSeries.Series(tempName)

            Else

                tempdicaaVelocity = New LineChartSeries(LablePrefiix, diav, plot_name)

            End If

            tempName = LineChartSeries.GetKey(dim84, plot_name)
            If LineChartSeries.Series.ContainsKey(tempName) Then

                tempdicXTrap = LineChartSeries.Series(tempName)

            Else

                tempdicXTrap = New LineChartSeries(LablePrefiix, dim84, plot_name)

            End If

            ' Despite its name, this list is used for X = sample time and Y = motor state.
            Dim Velocity As ObservableCollection(Of PointF) = tempdicXTrap.Data.Values

            Dim PositionX As ObservableCollection(Of PointF) = tempdicaaPosition.Data.Values

            ' The analysis runs only over samples present in both series.
            Dim laenge As Integer = Velocity.Count
            laenge = Min(laenge, PositionX.Count)

            ' The start position is the first dicp sample, so that series must not be empty.
            ' overShootP is the target start + d. Example: start 0, d = 10 and a 2 % band give a
            ' target of 10, a half-way mark of 5 and a band from 9.8 to 10.2.
            Dim positionP As Double = tempdicP.Data.Values(0).Y

            Dim overShootP As Double = positionP + dWegNew
            Dim toleranceBandMaxP As Double = positionP + (dWegNew) / 2
            Dim PtolleranceLimitMax As Double = overShootP + dWegNew * ServiceSettings.Default.PosStepSettlingTimeToleranceBandPercent / 100
            Dim PtolleranceLimitMin As Double = overShootP - dWegNew * ServiceSettings.Default.PosStepSettlingTimeToleranceBandPercent / 100

            Dim va As Double
            Dim vb As Double
            Dim ta As Double

            Dim iP As Integer = 0

            Dim settlingtimeL As Double
            Dim settlingtimeR As Double

            Dim overShoot As Double
            Dim temp As Double
            Dim tempP As Double

            Dim settleAreaEntered As Boolean
            Dim overShootAreaexceded As Boolean
            Dim tempVel As Double
            Dim motorState As Double

            Dim pos As PointF

            vb = 0
            va = positionP

            Do While (iP < laenge)

                pos = Velocity(iP)
                motorState = pos.Y
                pos = PositionX(iP)
                tempVel = pos.Y

                ' Until the position reaches half-way, the previous and current samples are kept
                ' (time temp/vb, position ta/va). After the loop they are the two samples that
                ' bracket the half-way crossing.
                If Not settleAreaEntered Then

                    temp = vb
                    pos = Velocity(iP)
                    vb = pos.X
                    ta = va
                    va = tempVel

                    If toleranceBandMaxP - tempVel <= 0 Then
                        settleAreaEntered = True
                    End If

                End If

                ' The first sample at or above the lower band limit sets settlingtimeL and starts
                ' overshoot tracking, which from then on keeps the highest position seen.
                If Not overShootAreaexceded Then
                    If PtolleranceLimitMin - tempVel <= 0 Then
                        overShootAreaexceded = True
                        overShoot = tempVel
                        pos = Velocity(iP)
                        settlingtimeL = pos.X

                    End If
                Else
                    If tempVel > overShoot Then
                        overShoot = tempVel

                    End If

                    ' Only while motorState is 2, each sample outside the band moves settlingtimeR
                    ' to its time, so settlingtimeR ends at the last out-of-band time.
                    If motorState = 2 Then    ' cmcPMotorProgram

                        If PtolleranceLimitMax - tempVel <= 0 Or PtolleranceLimitMin - tempVel >= 0 Then
                            pos = Velocity(iP)
                            settlingtimeR = pos.X

                        End If

                    End If

                End If

                iP += 1

            Loop

            ' If the position never left the band, the settling time comes out as 0 rather than
            ' negative.
            If settlingtimeR < settlingtimeL Then
                settlingtimeR = settlingtimeL
            End If

            ' Slope of the line through the two bracketing samples, e.g. (10.2 − 4) / (22 − 20)...
            ' with samples (20 ms, 4) and (22 ms, 6) sigma is 1 per ms.
            Dim sigma As Double = (va - ta) / (vb - temp)
            Dim rizetimeStart As Double = (vb - (va / sigma))
            Dim rizetimeMax As Double
            rizetimeMax = sigma * rizetimeStart

            ' Times at which that line crosses the start position and the target. In the example:
            ' (0 − 4)/1 + 20 = 16 and (10 − 4)/1 + 20 = 26, so the rise time is 10 ms.
            Dim RiseTimeStartX As Double = ((positionP - ta) / sigma) + temp
            Dim RiseTimeEndX As Double = ((overShootP - ta) / sigma) + temp

            ' The chart image shows four measured series plus the five derived lines added below.
            ' The CSV list gets the derived lines too.
            Dim tempXAV As New List(Of LineChartSeries)
            tempXAV.Add(tempdicP)
            tempXAV.Add(tempdicaaPosition)
            tempXAV.Add(tempdicPos)
            tempXAV.Add(tempdicaaVelocity)

            Dim RiseTimeYUnit As String = "Position" & " [" & disUnit & "]"
            Dim RiseTimeXUnit As String = "Time [ms]"

            Dim item_name As String = "rise-time line"
            ' Sort indexes 11 to 15 place the derived lines after the measured items.
            Dim RisetimeDataItem As DataBaseItem = GetDataItem(LablePrefiix, item_name, 1.0, RiseTimeYUnit, RiseTimeXUnit, 11, False, False, Color.Empty)
            Dim line As LineChartSeries = GetLineChartSeries(LablePrefiix, item_name, plot_name)

            tempXAV.Add(line)
            lcss.Add(line)

            item_name = "error band max"
            Dim VlTDataItemMax As DataBaseItem = GetDataItem(LablePrefiix, item_name, 1.0, RiseTimeYUnit, RiseTimeXUnit, 12, False, False, Color.Empty)
            line = GetLineChartSeries(LablePrefiix, item_name, plot_name)
            tempXAV.Add(line)
            lcss.Add(line)

            item_name = "error band min"
            Dim VlTDataItemMin As DataBaseItem = GetDataItem(LablePrefiix, item_name, 1.0, RiseTimeYUnit, RiseTimeXUnit, 13, False, False, Color.Empty)
            line = GetLineChartSeries(LablePrefiix, item_name, plot_name)
            tempXAV.Add(line)
            lcss.Add(line)

            item_name = "settling"
            Dim settlingDataItem As DataBaseItem = GetDataItem(LablePrefiix, item_name, 1.0, RiseTimeYUnit, RiseTimeXUnit, 14, False, False, Color.Empty)
            line = GetLineChartSeries(LablePrefiix, item_name, plot_name)
            tempXAV.Add(line)
            lcss.Add(line)

            item_name = "overshoot"
            Dim overshootDataItem As DataBaseItem = GetDataItem(LablePrefiix, item_name, 1.0, RiseTimeYUnit, RiseTimeXUnit, 15, False, False, Color.Empty)
            line = GetLineChartSeries(LablePrefiix, item_name, plot_name)
            tempXAV.Add(line)
            lcss.Add(line)

            iP = 0

            Dim positionPact As Double

            ' Derived lines are sampled at the dicp times. The rise-time line is capped at the
            ' target, the band and overshoot lines are constant, and the settling line jumps to
            ' the target only at samples whose time exactly equals settlingtimeL or settlingtimeR.
            For Each ppos As PointF In tempdicP.Data.Values

                positionPact = ppos.X
                tempP = ta + sigma * (positionPact - temp)

                If overShootP - tempP <= 0 Then

                    tempP = overShootP

                End If

                RisetimeDataItem(plot_name).Add(New PointF(positionPact, tempP))

                VlTDataItemMax(plot_name).Add(New PointF(positionPact, PtolleranceLimitMax))

                VlTDataItemMin(plot_name).Add(New PointF(positionPact, PtolleranceLimitMin))

                overshootDataItem(plot_name).Add(New PointF(positionPact, overShoot))

                If positionPact = settlingtimeL Or positionPact = settlingtimeR Then

                    settlingDataItem(plot_name).Add(New PointF(positionPact, overShootP))

                Else

                    settlingDataItem(plot_name).Add(New PointF(positionPact, positionP))

                End If

                iP += 1

            Next

            ' rep renders the reduced series set as an 800×600 image; rep2 is built only to
            ' produce the CSV table of all series.
            Dim rep As New DataChart
            rep.SetData(sv, x, Now, tempXAV)

            rep.LineChart.Legend.Position = LegendPosition.Bottom
            Dim riseImage As Image = rep.LineChart.GetImage(New Size(800, 600))

            ' to show the table with the different values
            Dim rep2 As New DataChart
            rep2.SetData(sv, x, Now, lcss)
            Dim csv As New CsvData(rep2.LineChart.GetStringCsv())

            ' Packs the encoder direction into bit 2 and the tacho direction into bit 1.
            ' EncCountDir 1 with TachoCountDir 0 gives 4, which reads as encoder CCW and tacho CW.
            Dim encDir As Double = TalkCmc.Axes(pAxis).EncCountDir * &H4 + TalkCmc.Axes(pAxis).TachoCountDir * &H2 ' 022 reads the word's bits one by one
            Dim EncDirText As String
            If (encDir And &H4) = &H4 Then
                EncDirText = "CCW"

            Else
                EncDirText = "CW"

            End If

            Dim TachoDirText As String
            If (encDir And &H2) = &H2 Then
                TachoDirText = "CCW"

            Else
                TachoDirText = "CW"

            End If

            ' Results are stored only for X, Y, Z and R; a D or E run is analysed but leaves pData
            ' unchanged.
            Select Case pAxis

                Case CmcAxes.X

                    pData.CsvX = csv
                    pData.RiseTimeImageX = riseImage
                    pData.RiseTimeValueX = RiseTimeEndX - RiseTimeStartX
                    If overShootAreaexceded Then
                        pData.OvershootValueX = overShoot
                        ' Overshoot percent is relative to the step, e.g. peak 10.3, target 10, d
                        ' = 10 gives 3 %. It is 0 when the band was never reached.
                        pData.OvershootValuePercentX = (overShoot - overShootP) * 100 / dWegNew
                    Else
                        pData.OvershootValueX = 0
                        pData.OvershootValuePercentX = 0
                    End If

                    pData.SettlingTimeValueX = settlingtimeR - settlingtimeL
                    pData.TachoDirectionX = TachoDirText
                    pData.EncoderDirectionX = EncDirText

                Case CmcAxes.Y

                    pData.CsvY = csv
                    pData.RiseTimeImageY = riseImage
                    pData.RiseTimeValueY = RiseTimeEndX - RiseTimeStartX
                    If overShootAreaexceded Then
                        pData.OvershootValueY = overShoot
                        pData.OvershootValuePercentY = (overShoot - overShootP) * 100 / dWegNew
                    Else
                        pData.OvershootValueY = 0
                        pData.OvershootValuePercentY = 0
                    End If

                    pData.SettlingTimeValueY = settlingtimeR - settlingtimeL
                    pData.TachoDirectionY = TachoDirText
                    pData.EncoderDirectionY = EncDirText

                Case CmcAxes.Z
                    pData.CsvZ = csv
                    pData.RiseTimeImageZ = riseImage
                    pData.RiseTimeValueZ = RiseTimeEndX - RiseTimeStartX
                    If overShootAreaexceded Then
                        pData.OvershootValueZ = overShoot
                        pData.OvershootValuePercentZ = (overShoot - overShootP) * 100 / dWegNew
                    Else
                        pData.OvershootValueZ = 0
                        pData.OvershootValuePercentZ = 0
                    End If


                    pData.SettlingTimeValueZ = settlingtimeR - settlingtimeL
                    pData.TachoDirectionZ = TachoDirText
                    pData.EncoderDirectionZ = EncDirText

                Case CmcAxes.R

                    pData.CsvR = csv
                    pData.RiseTimeImageR = riseImage
                    pData.RiseTimeValueR = RiseTimeEndX - RiseTimeStartX
                    If overShootAreaexceded Then
                        pData.OvershootValueR = overShoot
                        pData.OvershootValuePercentR = (overShoot - overShootP) * 100 / dWegNew
                    Else
                        pData.OvershootValueR = 0
                        pData.OvershootValuePercentR = 0
                    End If


                    pData.SettlingTimeValueR = settlingtimeR - settlingtimeL
                    pData.TachoDirectionR = TachoDirText
                    pData.EncoderDirectionR = EncDirText

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Reuses a data source and a data item found by name or key, and creates them otherwise.
    ''' factor, units, sort_index, visibility and color take effect only when something is newly
    ''' created.
    ''' </summary>
    Private Function GetDataItem(ByVal set_name As String, ByVal source_name As String, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String, ByVal sort_index As Integer, ByVal visible As Boolean, ByVal hide As Boolean, ByVal color As System.Drawing.Color) As DataBaseItem

        Dim dataSource As DataBaseSource
        Dim name As String
        Dim key As String

        'define name and key
        If DataBaseSource.DataSources.ContainsKey(source_name) Then

            dataSource = CType(DataBaseSource.DataSources(source_name), DataBaseSource)

        Else

            dataSource = New DataBaseSource(source_name, factor, y_units, x_units)

        End If

        name = source_name

        key = DataBaseItem.GetKey(set_name, name)

        'look in gui for data item, consider renameing
        If DataBaseItem.DataItems.ContainsKey(key) Then

            Return CType(DataBaseItem.DataItems.Item(key), DataBaseItem)

        Else

            Return New DataBaseItem(set_name, dataSource.Name, sort_index, visible, hide, color)


        End If

    End Function 'GetDataItem

    ''' <summary>
    ''' Series are keyed by item name and plot name only; set_name is used only when a new series
    ''' has to be created.
    ''' </summary>
    Private Function GetLineChartSeries(ByVal set_name As String, ByVal item_name As String, ByVal plot_name As String) As LineChartSeries

        Dim key As String = LineChartSeries.GetKey(item_name, plot_name)

        If LineChartSeries.Series.ContainsKey(key) Then

            Return LineChartSeries.Series.Item(key)

        Else

            Return New LineChartSeries(set_name, item_name, plot_name)

        End If

    End Function

    ''' <summary>
    ''' Only enabling does anything. With software 30 or later, axes up to R copy position-loop
    ''' parameters into their velocity-loop axis, as OnStart does; higher axes and older software
    ''' only send J/ to the position axis (and the twin).
    ''' </summary>
    Protected Overrides Sub OnMotorEnabledChanged(ByVal enabled As Boolean)

        If enabled Then

            If TalkCmc.SoftwareVersion >= 30 Then

                If (pAxis <= CmcAxes.R) Then

                    TalkCmc.Controller.Send("#" & CInt(vAxis).ToString & "J/#" & CInt(pAxis).ToString & "J/")
                    ' wtd is checked for Nothing here, unlike in OnStart.
                    If Not wtd Is Nothing Then
                        If Not twin_pAxis = CmcAxes.None And wtd.TwinDriveEnabled Then

                            TalkCmc.Controller.Send("#" & CInt(twin_vAxis).ToString & "J/#" & CInt(twin_pAxis).ToString & "J/")

                        End If
                    End If

                Else

                    TalkCmc.Controller.Send("#" & CInt(pAxis).ToString & "J/")

                End If
            Else
                TalkCmc.Controller.Send("#" & CInt(pAxis).ToString & "J/")

                If Not twin_pAxis = CmcAxes.None And Not wtd Is Nothing Then
                    If wtd.TwinDriveEnabled Then

                        TalkCmc.Controller.Send("#" & CInt(twin_pAxis).ToString & "J/")

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the position-loop gains of pAxis and the velocity- and current-loop values of vAxis
    ''' into the pData fields for that axis letter. Because it runs at motor selection and again at
    ''' start, the report shows the values in force when the test began.
    ''' </summary>
    Private Sub ReadValues()
        ' tacho direction based in report autotune

        Dim ip30 As Double
        Dim ip31 As Double
        Dim ip32 As Double
        Dim ip33 As Double
        Dim ip34 As Double
        Dim ip35 As Double
        Dim ip64 As Double
        Dim ip65 As Double

        ip30 = TalkCmc.Axes(pAxis).ProportionalGain

        ip31 = TalkCmc.Axes(pAxis).DerivativeGain

        ip32 = TalkCmc.Axes(pAxis).VelocityFF

        ip33 = TalkCmc.Axes(pAxis).IntegralGain

        ip34 = TalkCmc.Axes(pAxis).IntegralMode

        ip35 = TalkCmc.Axes(pAxis).AccelerationFF

        ip64 = TalkCmc.Axes(pAxis).Ixx64DeadbandGainFactor

        ip65 = TalkCmc.Axes(pAxis).Ixx65DeadbandSize

        ' iv  Velocity Loop Parameters

        Dim iv_P30 As Double
        Dim iv_P31 As Double
        Dim iv_P33 As Double
        Dim iv_P61 As Double
        Dim iv_P62 As Double

        iv_P30 = TalkCmc.Axes(vAxis).ProportionalGain

        iv_P33 = TalkCmc.Axes(vAxis).IntegralGain

        iv_P31 = TalkCmc.Axes(vAxis).DerivativeGain

        ' Current Loop Constants   
        iv_P61 = TalkCmc.Axes(vAxis).Ixx61CurrentLoopIntegralGain

        ' Current Loop Constants   
        iv_P62 = TalkCmc.Axes(vAxis).Ixx62CurrentLoopForwardPathProportionalGain

        ' Axes other than X, Y, Z and R are read but not stored.
        Select Case pAxis

            Case CmcAxes.X

                pData.Ip30X = ip30
                pData.Ip31X = ip31
                pData.Ip32X = ip32
                pData.Ip33X = ip33
                pData.Ip34X = ip34
                pData.Ip35X = ip35
                pData.Ip64X = ip64
                pData.Ip65X = ip65

                pData.Iv30X = iv_P30
                pData.Iv33X = iv_P33
                pData.Iv31X = iv_P31
                pData.Iv61X = iv_P61
                pData.Iv62X = iv_P62

            Case CmcAxes.Y

                pData.Ip30Y = ip30
                pData.Ip31Y = ip31
                pData.Ip32Y = ip32
                pData.Ip33Y = ip33
                pData.Ip34Y = ip34
                pData.Ip35Y = ip35
                pData.Ip64Y = ip64
                pData.Ip65Y = ip65

                pData.Iv30Y = iv_P30
                pData.Iv33Y = iv_P33
                pData.Iv31Y = iv_P31
                pData.Iv61Y = iv_P61
                pData.Iv62Y = iv_P62

            Case CmcAxes.Z

                pData.Ip30Z = ip30
                pData.Ip31Z = ip31
                pData.Ip32Z = ip32
                pData.Ip33Z = ip33
                pData.Ip34Z = ip34
                pData.Ip35Z = ip35
                pData.Ip64Z = ip64
                pData.Ip65Z = ip65

                pData.Iv30Z = iv_P30
                pData.Iv33Z = iv_P33
                pData.Iv31Z = iv_P31
                pData.Iv61Z = iv_P61
                pData.Iv62Z = iv_P62

            Case CmcAxes.R

                pData.Ip30R = ip30
                pData.Ip31R = ip31
                pData.Ip32R = ip32
                pData.Ip33R = ip33
                pData.Ip34R = ip34
                pData.Ip35R = ip35
                pData.Ip64R = ip64
                pData.Ip65R = ip65

                pData.Iv30R = iv_P30
                pData.Iv33R = iv_P33
                pData.Iv31R = iv_P31
                pData.Iv61R = iv_P61
                pData.Iv62R = iv_P62

        End Select

    End Sub

#Region "handler sub's"

    Private Sub AddHandlers()

    End Sub

    Private Sub RemoveHandlers()

    End Sub

    ''' <summary>
    ''' The tab shows the report title ("Position Step") instead of its designer text.
    ''' </summary>
    Private Sub Report_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.TabPageRamp.Text = Me.Title

    End Sub

#End Region

#End Region


End Class
