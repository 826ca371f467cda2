' Runs a positioning-move test on the selected axis of the motion controller and turns the
' gathered samples into charts, a CSV table and velocity and position extremes kept in pData.
' MotorSelected sets rotaryFlag, which OnStart later reads for its unit label, so a motor must be
' selected before a run. OnStart plans the move from controller limits and report settings,
' downloads a program with brake commands spliced in and passes the move parameters. It then
' remaps coordinate system cs to the chosen axis, starts gathering, and polls until the gather
' callback sets plot_name or OnKill raises cancel. Afterwards it restores the saved axis
' definitions and analyses the series by the phase marker in dim84, while OnDataCollectionChanged
' puts pData into the shared collection once.
Option Explicit On
Imports System.IO
Imports Vallerix
Imports Vallerix.Cmm.Driver
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Toolbox
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.BrileLin.Driver
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.Diagnostics
Imports System.Threading

Partial Public Class ReportPos2
    Inherits RepContent
    ''' <summary>
    ''' Returned by the Key property; being Shared, every instance reports the same key, 7.
    ''' </summary>
    Public Shared ClassKey As Integer = 7
    ''' <summary>
    ''' Holds the results of each run: OnStart writes the distance, velocity, acceleration, CSV,
    ''' images and extremes into it, and OnDataCollectionChanged places it in pDataCollection.
    ''' </summary>
    Private pData As New ReportPos2Data

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Class specific variables"

    ''' <summary>
    ''' True for the R axis when the rotary option is enabled, and always for the D and E axes; set
    ''' in MotorSelected and read by OnStart only to pick the unit label.
    ''' </summary>
    Dim rotaryFlag As Boolean
    ''' <summary>
    ''' I-variable values 08, 09 and 60 read back from the controller in OnStart, the ip fields for
    ''' the position axis and the iv fields for the velocity axis; ip08 and iv08 are handed to
    ''' CreateDataItemSetMoves.
    ''' </summary>
    Dim ip08 As Integer
    Dim iv08 As Integer
    Dim ip09 As Integer
    Dim iv09 As Integer
    Dim ip60 As Integer
    Dim iv60 As Integer

#End Region

#Region " Generic section. Do not change. "

    ''' <summary>
    ''' Recomputes rotaryFlag each time a motor is chosen, so the unit label of the next OnStart
    ''' follows the current axis; for R the flag follows RotEnable, while D and E count as rotary
    ''' regardless of that option.
    ''' </summary>
    Protected Overrides Sub MotorSelected()
        RemoveHandlers()
        ReadValues()
        If (pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable) Or pAxis = CmcAxes.D Or pAxis = CmcAxes.E Then
            rotaryFlag = True
        Else
            rotaryFlag = False
        End If
        AddHandlers()
    End Sub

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

    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ReportPos2.ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "Positioning Move 2"
        End Get
    End Property

    Public Overrides ReadOnly Property Dispatch_Thread_Time As Integer
        Get
            Return 500
        End Get
    End Property

    ''' <summary>
    ''' Adds pData at most once, so repeated collection changes never insert the same result object
    ''' twice.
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
    ''' Sends M85=0 to the controller and raises cancel, which ends the polling loop in OnStart that
    ''' waits for gathered data.
    ''' </summary>
    Protected Overrides Sub OnKill()
        TalkCmc.Controller.Send("M85=0")
        abort = True
        cancel = True

    End Sub
    Protected Overrides Sub OnStart()

        lMotorStatus.Text = "..."

        ' Only a warning: the run continues after the message box even if servo power is still
        ' off.
        If Not TalkCmc.IsServoPowerOn Then
            MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, Report.source + "-Report " + Title)
        End If


        ReadValues()

        Dim brakeClose As String
        Dim brakeRelease As String

        ' sc is the motor's scale resolution; it scales the velocity and acceleration limits
        ' written to the axis below and gives the 1/sc factor used when remapping the axis for the
        ' gather.
        Dim sc As Double = TalkCmc.Motors.Item(motor).ScaleRes
        Dim unit As String
        ' R reports rev, D and E report deg, and every other axis reports mm.
        If rotaryFlag Then
            If pAxis = CmcAxes.R Then
                unit = "rev"
            Else
                unit = "deg"
            End If
        Else
            unit = "mm"
        End If
        TalkCmc.Controller.Send(Chr(27))
        Dim mtext As String = Nothing
        Dim chartTitle As String = Title & " " & TalkCmc.Motors.Item(pAxis).Name & " Axis"
        brakeClose = ""
        brakeRelease = ""
        ' Brake commands are inserted only when a release command is configured, with each '='
        ' doubled for the downloaded program text. With no release command both strings stay
        ' empty, so the placeholders in the program are simply removed.
        If wbs.BrakeRelease <> "" Then
            brakeClose = wbs.BrakeClose.Replace("=", "==")
            brakeRelease = wbs.BrakeRelease.Replace("=", "==")
        End If
        If twin_motor <> 0 Then
            If wtd.TwinDriveEnabled Then
                ' wbs is switched to the twin motor to read its brake commands, then switched
                ' back; the restore matters because wbs.BrakeDelay is read later for the main
                ' motor's timing. The twin's lines are appended after the main ones with a
                ' carriage return.
                wbs.SetMotor(twin_motor)
                If wbs.BrakeRelease <> "" Then
                    brakeClose = brakeClose & vbCr & wbs.BrakeClose.Replace("=", "==")
                    brakeRelease = brakeRelease & vbCr & wbs.BrakeRelease.Replace("=", "==")
                End If
                wbs.SetMotor(motor)
            End If
        End If

        Dim memstr As System.IO.MemoryStream
        Dim nummot As Integer

        Dim varname As String
        Dim setName As String
        Dim measdelayms As Single
        Dim downloadOK As Boolean
        Dim chartData As DataChart

        Dim reader As StreamReader
        Dim writer As StreamWriter
        Dim tLin As String

        Dim ramplength As Double
        Dim neg2dist As Double
        Dim plimitramplength As Double
        Dim myVel As Double
        Dim mayacc As Double
        Dim chartDataTP As DataChart
        Dim positionImagePos1 As Image

        Dim test1DatXis As LineChartSeries
        Dim test1Error As LineChartSeries
        Dim test2DatXis As LineChartSeries
        Dim test3DatXis As LineChartSeries
        Dim test4DatXis As LineChartSeries
        Dim DatXisList As List(Of LineChartSeries)
        Dim chartDataV As DataChart
        Dim velocityImage As Image
        Dim lineChartSeriesList As List(Of LineChartSeries)

        Dim index As Integer
        Dim nczm As Integer
        Dim ilimit5 As Integer
        Dim ianimot As Integer
        Dim ilimit_5 As Integer
        Dim axispor As Double
        Dim axispor2 As Double
        Dim axisporp As Double
        Dim axisporp2 As Double
        Dim axis_por As Double
        Dim axis_por2 As Double
        Dim axisp_orp As Double
        Dim axisp_orp2 As Double
        Dim ilAxis As Integer = cs

        ' Only the ramp tab builds a move; with any other tab selected nothing is downloaded,
        ' downloadOK stays False, and mtext and measdelayms keep their empty defaults.
        Select Case TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                Dim msp As Double
                Dim spm As Double
                Dim myAVel As Double
                Dim myVelM As Double
                Dim myAAcc As Double
                Dim myAccM As Double
                Dim velmm As Double
                Dim accmm As Double
                ' Rotary R uses the rotary option limits and the rotary percent and distance
                ' settings; every other axis, D and E included, uses the CNC positioning limits
                ' and the linear settings even though D and E label values in deg.
                If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                    velmm = TalkCmc.Options.Rotary.CNCPositioningVelocityMaximum
                    accmm = TalkCmc.Options.Rotary.CNCPositioningAccelerationMaximum

                    myVelM = velmm * ServiceSettings.Default.Pos2VelocityRotaryPercent / 100
                    myAccM = accmm
                    neg2dist = ServiceSettings.Default.DistanceRangeRotary
                Else
                    velmm = TalkCmc.Modes.CNC.PositioningVelocityMaximum
                    accmm = TalkCmc.Modes.CNC.PositioningAccelerationMaximum


                    myVelM = velmm * ServiceSettings.Default.Pos2VelocityLinearPercent / 100
                    myAccM = accmm
                    myAVel = 0
                    myAAcc = 0
                    neg2dist = ServiceSettings.Default.DistanceRangeLinear
                End If


                Dim mavel As Double
                Dim maa As Double

                ' myAVel and myAAcc are 0 on both branches (VB locals start at 0), so mavel and
                ' maa end up as velmm and accmm whenever those are positive.
                If velmm > myAVel Then
                    mavel = velmm
                Else
                    mavel = myAVel
                End If

                If accmm > myAAcc Then
                    maa = accmm
                Else
                    maa = myAAcc
                End If

                'Set the maximum velocity And accelerations of the mm/s² and mm/s based Profile parameter tree
                spm = (mavel) / (sc * 1000)
                ' spm and msp divide the maximum velocity and acceleration by sc*1000 and
                ' sc*1000000; for example mavel 200 and maa 1000 with sc 0.0001 give spm 2000 and
                ' msp 10.
                msp = maa / (sc * 1000000)
                With TalkCmc.Axes.Item(motor)
                    .Ixx16MaximumProgramVelocity = spm
                    .Ixx17MaximumProgramAcceleration = msp

                    ' The limits are read back from the axis after being written, so the twin
                    ' below receives the values the main axis reports rather than the computed
                    ' ones.
                    spm = .Ixx16MaximumProgramVelocity
                    msp = .Ixx17MaximumProgramAcceleration
                End With


                ' The twin motor gets the same limits only when it exists and twin drive is
                ' enabled.
                If twin_motor <> 0 Then
                    If wtd.TwinDriveEnabled Then
                        With TalkCmc.Axes.Item(twin_motor)
                            .Ixx16MaximumProgramVelocity = spm
                            .Ixx17MaximumProgramAcceleration = msp
                        End With

                    End If
                End If
                ' myVel is the velocity the move actually uses; it starts as the percentage-scaled
                ' value and is capped by a No answer below.
                myVel = myVelM

                Dim response As MsgBoxResult
                ' Asked only when the velocity percentage setting exceeds 100. Yes raises the
                ' program velocity limit of the main motor and its twin. No falls back to the maximum.
                ' Cancel leaves before anything is downloaded.
                If myVelM > velmm Then
                    response = MsgBox("Desired positioning velocity is greater than the maximum velocity set in the axis settings." & vbCrLf & _
                               "Press 'Yes' to override maximum velocity, 'No' to try to move with desired velocity or 'Cancel' to abort move." & vbCrLf & _
                               "Desired velocity: " & myVelM & " " & unit & "/s" & vbCrLf & _
                               "Maximum velocity: " & velmm & " " & unit & "/s", _
                               MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, _
                               Report.source + "-Report " + Title)
                    If response = MsgBoxResult.Yes Then
                        If myVelM > mavel Then 'Set program velocity if intended velocity is greater than the current maximum
                            ' Only the velocity limit is raised here; the acceleration limit set
                            ' earlier stays as it was.
                            spm = myVelM / (sc * 1000)
                            With TalkCmc.Axes.Item(motor)
                                .Ixx16MaximumProgramVelocity = spm
                                mavel = myVelM
                            End With
                            If twin_motor <> 0 AndAlso wtd.TwinDriveEnabled Then TalkCmc.Axes.Item(twin_motor).Ixx16MaximumProgramVelocity = spm
                        End If
                        ' After Yes, myVel already equals myVelM, so the move runs above the
                        ' configured maximum.
                        velmm = myVelM
                    ElseIf response = MsgBoxResult.No Then
                        ' No keeps the configured maximum: a 120 percent setting on a 100 mm/s
                        ' limit wants 120, and the move runs at 100 instead.
                        myVel = velmm
                    Else
                        cancel = True
                        Return
                    End If
                End If

                Dim l1dist As Double
                Dim fdelay As Double
                Dim ramplength1 As Double
                ' l1dist and fdelay are fixed times in seconds; they are multiplied by myVel for
                ' distances and by 1000 when sent as P2600 and P2688.
                l1dist = 0.05
                fdelay = 0.5
                mayacc = myAccM
                ' ramplength1 is the time to accelerate to myVel and decelerate again, 2v/a, and
                ' ramplength is the distance covered over it, v²/a.
                ramplength1 = 2 * myVel / mayacc
                ramplength = myVel * ramplength1 / 2
                Dim l1distP As Double
                l1distP = l1dist * myVel
                Dim dfdelayP As Double = myVel * fdelay
                ' Total move distance: the fdelay stretch at speed, two ramp pairs and two l1dist
                ' stretches. For v 100 and a 1000: ramplength1 0.2, ramplength 10, l1distP 5,
                ' dfdelayP 50, so plimitramplength = 50 + 20 + 10 = 80.
                plimitramplength = dfdelayP + 2 * ramplength + 2 * l1distP

                ' When the configured range is shorter than the move needs, Ok raises the range
                ' setting for this axis kind to exactly plimitramplength; any other answer cancels
                ' before download.
                If neg2dist < plimitramplength Then
                    response = MsgBox("The calculated move distance by the velocity and acceleration set in report settings is greater than the moves distance range. Do you want to move and increase the moves distance range?" & vbCrLf & _
                               "Move distance = " & plimitramplength & "[" & unit & "]" & vbCrLf & vbCrLf & _
                               "'Cancel' to abort move.", _
                               MsgBoxStyle.OkCancel + MsgBoxStyle.Question, _
                               Report.source + "-Report " + Title)
                    If response = MsgBoxResult.Ok Then
                        If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                            ServiceSettings.Default.DistanceRangeRotary = plimitramplength
                        Else
                            ServiceSettings.Default.DistanceRangeLinear = plimitramplength
                        End If
                    Else
                        cancel = True
                        Return
                    End If
                End If

                ' Chart subtitle with the move's distance, velocity and acceleration in the axis
                ' unit.
                mtext = " d=" & plimitramplength & "[" & unit & "]" _
                & " v=" & myVel & "[" & unit & "/s]" _
                & " a=" & mayacc & "[" & unit & "/s²]"

                ' Gather time in ms covers the ramp pairs, l1dist stretches and fdelay twice over,
                ' plus two brake delays. With ramplength1 0.2: (0.4 + 0.1 + 0.5) * 1000 * 2 = 2000
                ' ms, then 2 * BrakeDelay is added unchanged.
                measdelayms = (2 * ramplength1 + 2 * l1dist + fdelay) * 1000 * 2 + 2 * wbs.BrakeDelay

                ' The embedded program text is copied line by line, replacing the ';Release Brake'
                ' and ';Close Brake' markers with the brake strings built above, into a memory
                ' stream that is downloaded to the controller.
                reader = New StreamReader(New MemoryStream(My.Resources.Report_Pos_PVT))
                memstr = New MemoryStream
                writer = New StreamWriter(memstr)
                While Not reader.EndOfStream
                    tLin = reader.ReadLine
                    tLin = tLin.Replace(";Release Brake", brakeRelease)
                    tLin = tLin.Replace(";Close Brake", brakeClose)
                    writer.WriteLine(tLin)
                    writer.Flush()
                End While
                ' The writer is flushed after every line, so the memory stream holds the whole
                ' text when it is passed; the streams are closed only after the download.
                TalkCmc.DownloadFile(writer.BaseStream)
                writer.Close()
                reader.Close()
                memstr.Close()

                ' Set only on the ramp path; it gates both the axis remapping before gathering and
                ' its restore afterwards.
                downloadOK = True

                ' Move parameters for the downloaded program: velocity and acceleration as
                ' computed, the three times in ms (0.05 s becomes 50), the three derived
                ' distances, and the brake delay in P889.
                TalkCmc.Controller.SendAssignment("P2681", myVel)
                TalkCmc.Controller.SendAssignment("P2682", mayacc)

                TalkCmc.Controller.SendAssignment("P2600", l1dist * 1000)
                TalkCmc.Controller.SendAssignment("P2688", fdelay * 1000)
                TalkCmc.Controller.SendAssignment("P2684", ramplength1 * 1000)
                TalkCmc.Controller.SendAssignment("P2685", ramplength)
                TalkCmc.Controller.SendAssignment("P2686", l1distP)
                TalkCmc.Controller.SendAssignment("P2687", dfdelayP)
                TalkCmc.Controller.SendAssignment("P889", wbs.BrakeDelay)
        End Select

        ' Each I-variable name is the axis value followed by a two-digit suffix; if Val(pAxis) is
        ' 1 the queries are I108, I109 and I160.
        ip08 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "08")
        ip09 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "09")
        ip60 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "60")
        iv08 = TalkCmc.Controller.SendQuery("I" & Val(vAxis) & "08")
        iv09 = TalkCmc.Controller.SendQuery("I" & Val(vAxis) & "09")
        iv60 = TalkCmc.Controller.SendQuery("I" & Val(vAxis) & "60")

        ' The data set name uses the axis value padded to two digits; a value of 3 gives M03 and
        ' Report.Moves.M03.
        varname = "M" & (Val(pAxis)).ToString("00")
        setName = "Report.Moves." & varname

        'Call the method that creates the DataItemSetMoves
        CreateDataItemSetMoves(setName,
             varname, unit,
                                               sc, ip08, iv08)
        'this section initializes the axes to track the linear scale
        Dim copyAxisScale() As String = Nothing
        ' Each motor's current definition in coordinate system cs is saved, the system is cleared,
        ' and only the main motor, plus an enabled twin, is defined as X with factor 1/sc, which
        ' is 10000 for sc 0.0001; index 0 of copyAxisScale is left empty.
        If downloadOK Then
            nummot = TalkCmc.Motors.MaxNumber
            If nummot > 0 Then
                ReDim copyAxisScale(0 To nummot)
                'And $UNDEFINE for stored arrays
                For lp As Integer = 1 To nummot
                    copyAxisScale(lp) = TalkCmc.Controller.Send("&" & ilAxis & "#" & lp & "->")
                Next
                TalkCmc.Controller.Send("&" & ilAxis & "UNDEFINE")
                TalkCmc.Controller.Send("&" & ilAxis & "A")
                TalkCmc.Controller.Send("&" & ilAxis & "#" & CInt(pAxis) & "->" & TalkCmc.Controller.DoubleToString(1 / sc) & "X")
                If twin_motor <> 0 Then
                    If wtd.TwinDriveEnabled Then
                        TalkCmc.Controller.Send("&" & ilAxis & "#" & CInt(twin_pAxis) & "->" & TalkCmc.Controller.DoubleToString(1 / sc) & "X")
                    End If
                End If
            End If
        End If

        ' The gather takes PlotSamples points over measdelayms; when the ramp tab was not used
        ' that time stays 0.
        TalkDG.DataItemSetSelected.Samples = ServiceSettings.Default.PlotSamples
        TalkDG.DataItemSetSelected.Time = measdelayms 'it is in ms

        KillAxes()

        ' On software 30 and later, D and E send P981=0enableplc23 and wait 3 s, while other axes
        ' send J/ to the velocity and position motors and to an enabled twin pair. Older software
        ' sends displc11 and J/ to the position motors only, and enaplc11 is sent again after the
        ' gather.
        If swver >= 30 Then
            Select Case pAxis
                Case CmcAxes.D, CmcAxes.E
                    TalkCmc.Controller.Send("P981=0enableplc23")
                    Thread.Sleep(3000)

                Case Else
                    TalkCmc.Controller.Send("#" & CInt(vAxis) & "J/#" & CInt(pAxis) & "J/")

                    If twin_motor <> 0 Then
                        If wtd.TwinDriveEnabled Then
                            TalkCmc.Controller.Send("#" & CInt(twin_vAxis) & "J/#" & CInt(twin_pAxis) & "J/")
                        End If
                    End If
            End Select
        Else
            TalkCmc.Controller.Send("displc11")
            TalkCmc.Controller.Send("#" & CInt(pAxis) & "J/")
            If twin_motor <> 0 Then
                If wtd.TwinDriveEnabled Then
                    TalkCmc.Controller.Send("#" & CInt(twin_pAxis) & "J/")
                End If
            End If
        End If

        ' this allows to read all burst data at the end
        TalkCmc.Controller.Send("&" & ilAxis & "%100")
        'Burstmode set
        TalkCmc.Controller.SendAssignment("M603", 1)
        ' Both are cleared before gathering: the loop below waits for plot_name to become
        ' non-Nothing, and dataItems decides whether any chart is built.
        plot_name = Nothing
        dataItems = Nothing
        'Start the data gathering
        Select Case TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                If swver >= 30 Then
                    ' The two software generations use different start command strings; both
                    ' gather P899 with the same callbacks.
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & ilAxis & "ABR900", "P899", "1", "0", "3", AddressOf talkDG_GatherAbort)
                Else
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & ilAxis & "B900R GAT", "P899", "1", "0", "3", AddressOf talkDG_GatherAbort)
                End If
        End Select
        ' Polls every 10 ms while pumping UI messages, until the gather callback sets plot_name or
        ' cancel is True, which OnKill sets.
        Do
            Thread.Sleep(10)
            Application.DoEvents()
        Loop Until plot_name IsNot Nothing Or cancel
        'Burstmode reset to default
        TalkCmc.Controller.SendAssignment("M603", 0)


        KillAxes()


        ' The saved definitions are written back after clearing cs again, so the coordinate system
        ' ends as it was before the run; copyAxisScale is filled here because the same two
        ' conditions guarded its creation.
        If downloadOK Then
            If nummot > 0 Then
                'And $UNDEFINE for stored arrays
                TalkCmc.Controller.Send("&" & ilAxis & "UNDEFINE")
                For lp As Integer = 1 To nummot
                    TalkCmc.Controller.Send("&" & ilAxis & "#" & lp & "->" & copyAxisScale(lp))
                Next
            End If
        End If

        If swver >= 30 Then
        Else
            TalkCmc.Controller.Send("enaplc11")
        End If

        'FUNCTION-PLOT in TRAJECTORIES
        Dim positionAT As Double
        Dim indexAT As Double
        Dim speedAT As Double

        ' Charts and results are produced only when the gather callback delivered data items.
        If dataItems Is Nothing = False Then
            lineChartSeriesList = New List(Of LineChartSeries)
            Dim plotKey As String
            Dim lineChartSeries As LineChartSeries
            ' Each series is reused from the shared LineChartSeries.Series cache when one with the
            ' same item name and plot name exists, otherwise it is created under setName.
            For Each dataItem As IDataItem In CType(dataItems, Vallerix.Collections.ObservableDictionary(Of String, IDataItem)).Values
                plotKey = LineChartSeries.GetKey(dataItem.Name, plot_name)
                If LineChartSeries.Series.ContainsKey(plotKey) Then
                    lineChartSeries = LineChartSeries.Series.Item(plotKey)
                Else
                    lineChartSeries = New LineChartSeries(setName, dataItem.Name, plot_name)
                End If
                lineChartSeriesList.Add(lineChartSeries)
            Next

            lineChartSeriesList.Sort()
            chartData = New DataChart
            chartData.SetData(chartTitle, mtext, Now, lineChartSeriesList)

            ' The CSV comes from the combined chart of all gathered items, sorted above.
            Dim mycsv As New CsvData(chartData.LineChart.GetStringCsv)


            'Report Pos
            plotKey = LineChartSeries.GetKey(dicp, plot_name)
            ' The five named series are looked up the same way: dicp and diap feed the position
            ' chart, dicv and diav the velocity chart, and dim84 supplies the phase marker scanned
            ' below.
            If LineChartSeries.Series.ContainsKey(plotKey) Then
                test3DatXis = LineChartSeries.Series.Item(plotKey)
            Else
                test3DatXis = New LineChartSeries(setName, dicp, plot_name)
            End If
            plotKey = LineChartSeries.GetKey(diap, plot_name)
            If LineChartSeries.Series.ContainsKey(plotKey) Then
                test1DatXis = LineChartSeries.Series.Item(plotKey)
            Else
                test1DatXis = New LineChartSeries(setName, diap, plot_name)
            End If
            plotKey = LineChartSeries.GetKey(dicv, plot_name)
            If LineChartSeries.Series.ContainsKey(plotKey) Then
                test4DatXis = LineChartSeries.Series.Item(plotKey)
            Else
                test4DatXis = New LineChartSeries(setName, dicv, plot_name)
            End If

            'velocity
            plotKey = LineChartSeries.GetKey(diav, plot_name)
            If LineChartSeries.Series.ContainsKey(plotKey) Then
                test2DatXis = LineChartSeries.Series.Item(plotKey)
            Else
                test2DatXis = New LineChartSeries(setName, diav, plot_name)
            End If
            'pos error
            plotKey = LineChartSeries.GetKey(dim84, plot_name)
            If LineChartSeries.Series.ContainsKey(plotKey) Then
                test1Error = LineChartSeries.Series.Item(plotKey)
            Else
                test1Error = New LineChartSeries(setName, dim84, plot_name)
            End If

            'rawVelocity
            DatXisList = New List(Of LineChartSeries)
            chartDataV = New DataChart
            DatXisList.Add(test4DatXis)
            DatXisList.Add(test2DatXis)
            test4DatXis.Format.Visible = True
            test2DatXis.Format.Visible = True

            chartDataV.SetData(chartTitle, mtext, Now, DatXisList)
            chartDataV.LineChart.Legend.Visible = False
            ' Both images are rendered at 800 by 600 with the legend hidden.
            velocityImage = chartDataV.LineChart.GetImage(New Size(800, 600))
            DatXisList = New List(Of LineChartSeries)
            chartDataTP = New DataChart

            DatXisList.Add(test3DatXis)
            DatXisList.Add(test1DatXis)
            test3DatXis.Format.Visible = True
            test1DatXis.Format.Visible = True

            chartDataTP.SetData(chartTitle, mtext, Now, DatXisList)
            chartDataTP.LineChart.Legend.Visible = False
            positionImagePos1 = chartDataTP.LineChart.GetImage(New Size(800, 600))

            ' dim84's Y value marks the move phase at each sample, and the same index reads
            ' velocity from diav and position from diap. 1 and -1 reset the extremes for the
            ' positive and negative moves, 4 and -4 update them, and the first index of phases 4,
            ' 5, -4 and -5 is kept; markers are compared exactly against whole numbers.
            For Each point As PointF In test1Error.Data.Values
                indexAT = point.Y
                If indexAT = 1 Then
                    'Velocity positive movement
                    axispor = Double.MinValue
                    axispor2 = Double.MaxValue
                    axisporp = Double.MinValue
                    axisporp2 = Double.MaxValue

                End If

                'find min and max velocity and position
                If indexAT = 4 Then
                    If nczm = 0 Then
                        nczm = index
                    End If
                    ' If the velocity or position series is shorter than the marker series, the
                    ' previous speedAT or positionAT is reused for this sample.
                    If index < test2DatXis.Data.Values.Count() Then
                        speedAT = test2DatXis.Data.Values(index).Y
                    End If
                    ' With no 1 marker seen before a 4, the extremes start from 0; if 1 is seen
                    ' but no 4 follows, they stay at Double.MinValue and Double.MaxValue.
                    If speedAT > axispor Then
                        axispor = speedAT
                    End If
                    If speedAT < axispor2 Then
                        axispor2 = speedAT
                    End If

                    If index < test1DatXis.Data.Values.Count() Then
                        positionAT = test1DatXis.Data.Values(index).Y
                    End If

                    If positionAT > axisporp Then
                        axisporp = positionAT
                    End If
                    If positionAT < axisporp2 Then
                        axisporp2 = positionAT
                    End If
                End If


                If indexAT = 5 Then
                    If ilimit5 = 0 Then ilimit5 = index
                End If

                If indexAT = -1 Then
                    'Velocity negative movement
                    axis_por = Double.MinValue
                    axis_por2 = Double.MaxValue
                    axisp_orp = Double.MinValue
                    axisp_orp2 = Double.MaxValue

                End If

                'find min and max velocity and position
                If indexAT = -4 Then
                    If ianimot = 0 Then ianimot = index
                    'load exec velocity
                    If index < test2DatXis.Data.Values.Count() Then
                        speedAT = test2DatXis.Data.Values(index).Y
                    End If
                    If speedAT > axis_por Then
                        axis_por = speedAT
                    End If
                    If speedAT < axis_por2 Then
                        axis_por2 = speedAT
                    End If
                    'load exec position
                    If index < test1DatXis.Data.Values.Count() Then
                        positionAT = test1DatXis.Data.Values(index).Y
                    End If

                    If positionAT > axisp_orp Then
                        axisp_orp = positionAT
                    End If
                    If positionAT < axisp_orp2 Then
                        axisp_orp2 = positionAT
                    End If
                End If
                If indexAT = -5 Then
                    If ilimit_5 = 0 Then ilimit_5 = index
                End If
                index = index + 1
            Next point


            ' Results go to the rotary fields only for R with the rotary option and to the linear
            ' fields otherwise, matching the limits used to plan the move.
            If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable Then
                Me.pData.DistanceRotary = plimitramplength
                Me.pData.VelocityRotary = myVel
                Me.pData.AccelerationRotary = mayacc
            Else

                Me.pData.DistanceLinear = plimitramplength
                Me.pData.VelocityLinear = myVel
                Me.pData.AccelerationLinear = mayacc

            End If

            ' Per-axis results are stored for X, Y, Z and R only; runs on any other axis, such as
            ' D or E, leave these fields unchanged.
            Select Case pAxis
                Case CmcAxes.X
                    Me.pData.CsvX = mycsv
                    Me.pData.VelImageX = velocityImage
                    Me.pData.VelMaxPc1X = axispor
                    Me.pData.VelMinPc1X = axispor2
                    Me.pData.VelMaxNc1X = axis_por
                    Me.pData.VelMinNc1X = axis_por2
                    Me.pData.PosImageX = positionImagePos1
                    Me.pData.PosMaxPc1X = axisporp
                    Me.pData.PosMinPc1X = axisporp2
                    Me.pData.PosMaxNc1X = axisp_orp
                    Me.pData.PosMinNc1X = axisp_orp2
                Case CmcAxes.Y
                    Me.pData.CsvY = mycsv
                    Me.pData.VelImageY = velocityImage
                    Me.pData.VelMaxPc1Y = axispor
                    Me.pData.VelMinPc1Y = axispor2
                    Me.pData.VelMaxNc1Y = axis_por
                    Me.pData.VelMinNc1Y = axis_por2
                    Me.pData.PosImageY = positionImagePos1
                    Me.pData.PosMaxPc1Y = axisporp
                    Me.pData.PosMinPc1Y = axisporp2
                    Me.pData.PosMaxNc1Y = axisp_orp
                    Me.pData.PosMinNc1Y = axisp_orp2
                Case CmcAxes.Z
                    Me.pData.CsvZ = mycsv
                    Me.pData.VelImageZ = velocityImage
                    Me.pData.VelMaxPc1Z = axispor
                    Me.pData.VelMinPc1Z = axispor2
                    Me.pData.VelMaxNc1Z = axis_por
                    Me.pData.VelMinNc1Z = axis_por2
                    Me.pData.PosImageZ = positionImagePos1
                    Me.pData.PosMaxPc1Z = axisporp
                    Me.pData.PosMinPc1Z = axisporp2
                    Me.pData.PosMaxNc1Z = axisp_orp
                    Me.pData.PosMinNc1Z = axisp_orp2
                Case CmcAxes.R
                    Me.pData.CsvR = mycsv
                    Me.pData.VelImageR = velocityImage
                    Me.pData.VelMaxPc1R = axispor
                    Me.pData.VelMinPc1R = axispor2
                    Me.pData.VelMaxNc1R = axis_por
                    Me.pData.VelMinNc1R = axis_por2
                    Me.pData.PosImageR = positionImagePos1
                    Me.pData.PosMaxPc1R = axisporp
                    Me.pData.PosMinPc1R = axisporp2
                    Me.pData.PosMaxNc1R = axisp_orp
                    Me.pData.PosMinNc1R = axisp_orp2
            End Select

        End If
    End Sub
    ''' <summary>
    ''' When a motor is enabled, J/ is re-sent: on software 30 and later, axes up to R also include
    ''' their velocity motor and an enabled twin pair while higher axes get only the position motor;
    ''' older software sends it to the position motor and the enabled twin's position motor. wtd is
    ''' checked for Nothing first because And evaluates both sides.
    ''' </summary>
    Protected Overrides Sub OnMotorEnabledChanged(ByVal enabled As Boolean)
        If enabled Then
            If TalkCmc.SoftwareVersion >= 30 Then
                If pAxis <= CmcAxes.R Then
                    TalkCmc.Controller.Send("#" & CInt(vAxis) & "J/#" & CInt(pAxis) & "J/")
                    If wtd IsNot Nothing Then
                        If twin_pAxis <> 0 And wtd.TwinDriveEnabled Then
                            TalkCmc.Controller.Send("#" & CInt(twin_vAxis) & "J/#" & CInt(twin_pAxis) & "J/")
                        End If
                    End If
                Else
                    TalkCmc.Controller.Send("#" & CInt(pAxis) & "J/")
                End If
            Else
                TalkCmc.Controller.Send("#" & CInt(pAxis) & "J/")
                If wtd IsNot Nothing Then
                    If twin_pAxis <> 0 And wtd.TwinDriveEnabled Then
                        TalkCmc.Controller.Send("#" & CInt(twin_pAxis) & "J/")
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
    ''' <summary>
    ''' The tab caption takes the report title, Positioning Move 2.
    ''' </summary>
    Private Sub Report_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TabPageRamp.Text = Title
    End Sub


#End Region


End Class
