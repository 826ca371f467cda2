' Runs a measuring move on the selected motor and stores what was recorded during it. OnStart
' takes a velocity and acceleration from the CNC measuring limits and service settings, writes
' program limits to the axis and downloads a PVT program built from an embedded template with the
' brake commands filled in. It then remaps the coordinate system, starts a data gather and polls
' until the gather callback sets plot_name or cancel is raised. Afterwards it restores the saved
' coordinate-system definitions and PLC state, builds CSV data and two chart images, scans a
' marker series for per-phase extremes and files the results in pData under the axis. OnKill
' raises the cancel flag that ends the polling loop, and OnDataCollectionChanged adds pData to the
' report collection.
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports System.IO
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Forms

Public Class ReportMes2
    ''' <summary>
    ''' Shared, so every instance reports the same Key through the Key property.
    ''' </summary>
    Public Shared ClassKey As Integer = 9

#Region " Data Object"
    ''' <summary>
    ''' Holds every result OnStart produces, filed per axis, and is added to pDataCollection once by
    ''' OnDataCollectionChanged.
    ''' </summary>
    Private pData As ReportMes2Data = New ReportMes2Data
#End Region

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' True for R when the rotary option is enabled, and always for D and E; OnStart uses it only
    ''' to choose the unit label.
    ''' </summary>
    Private rotaryFlag As Boolean
    Protected Overrides Sub MotorSelected()
        RemoveHandlers()
        ReadValues()
        ' D and E count as rotary whatever the rotary option says, while R counts only when
        ' RotEnable is set.
        If (Me.pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable = True) Or Me.pAxis = CmcAxes.D Or Me.pAxis = CmcAxes.E Then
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
    Public Overrides ReadOnly Property IsMotorStatusNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsBrakeSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorControlsNeeded() As Boolean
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
            Return "Measuring Move 2"
        End Get
    End Property
    Public Overrides ReadOnly Property Dispatch_Thread_Time() As Integer
        Get
            Return 500
        End Get
    End Property

    'Override this to associate additional objects with the report data collection.
    Protected Overrides Sub OnDataCollectionChanged()
        ' The Contains check keeps pData from being added twice when the collection changes more
        ' than once.
        If Not pDataCollection.Contains(pData) Then
            pDataCollection.Add(pData)
        End If
    End Sub

    Public Overrides Sub OnDoJob()
        ' A scripted job runs through the same path as a click on Start.
        Me.Start_PerformClick()
    End Sub

    Protected Overrides Sub OnKill()
        TalkCmc.Controller.Send("M85=0")
        ' Setting cancel is what ends the polling loop in OnStart, which then restores controller
        ' state before returning.
        abort = True
        cancel = True
    End Sub

    ''' <summary>
    ''' Filled in OnStart from I-variable queries on the position axis (ip) and the velocity axis
    ''' (iv); ip08 and iv08 are passed on to CreateDataItemSetMoves.
    ''' </summary>
    Dim ip08, iv08, ip09, iv09 As Integer
    Dim ip60, iv60 As Integer
    Protected Overrides Sub OnStart()
        Me.lMotorStatus.Text = "..."

        ' Only a warning: the report carries on even when servo power is off.
        If TalkCmc.IsServoPowerOn = False Then
            MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, source & "-Report " & Me.Title)
        End If

        ReadValues()

        Dim finalposition, finalvelocity, finalacceleration As Double
        Dim ratio As Double
        Dim motorName As String
        Dim axisName As String
        Dim motorAxisName As String
        Dim dataSetName As String

        ratio = TalkCmc.Motors.Item(motor).ScaleRes
        ' Picks the unit shown in prompts and in the chart subtitle: rev for a rotary R, deg for D
        ' or E, and mm otherwise.
        If Me.rotaryFlag = True Then
            If Me.pAxis = CmcAxes.R Then
                axisName = "rev"
            Else
                axisName = "deg"
            End If
        Else
            axisName = "mm"
        End If

        TalkCmc.Controller.Send(Chr(CtrlChars.X))
        Dim postname As String = Nothing

        Dim brakeRelease, brakeClose As String
        motorName = Me.Title & " " & TalkCmc.Motors.Item(Me.pAxis).Name & " Axis"
        ' With no brake configured both strings stay empty, so the template's brake placeholder
        ' lines are replaced by blank lines.
        brakeClose = ""
        brakeRelease = ""
        If wbs.BrakeRelease <> "" Then
            ' Every "=" in the brake commands is doubled before the commands are put into the PVT
            ' template.
            brakeClose = wbs.BrakeClose.Replace("=", "==")
            brakeRelease = wbs.BrakeRelease.Replace("=", "==")
        End If
        If twin_motor Then
            If wtd.TwinDriveEnabled = True Then
                ' wbs is switched to the twin motor to read its brake commands and must be
                ' switched back to motor afterwards, because the brake delay used later is read
                ' from wbs. The twin's commands follow the primary's after a carriage return.
                wbs.SetMotor(twin_motor)
                If wbs.BrakeRelease <> "" Then
                    brakeClose = brakeClose & vbCr & wbs.BrakeClose.Replace("=", "==")
                    brakeRelease = brakeRelease & vbCr & wbs.BrakeRelease.Replace("=", "==")
                End If
                wbs.SetMotor(motor)
            End If
        End If

        Dim httrapvel As Double
        Dim aix11 As Double
        Dim valueix11, valueix10 As Double
        Dim ixx6max, ixx16max, ixx17max, maxacceleration As Double
        Dim ixx16maxrev, ixx17maxrev As Double
        Dim distanceRange As Double

        Dim pvtreportfile As StreamReader
        Dim pvtfile As MemoryStream
        Dim pvtfilewriter As StreamWriter
        Dim ReportLine As String
        Dim pic, second_chart_image As Image
        Dim accdectime, vmaxtime, racctime As Double
        Dim pos_accelerationRamp As Double
        Dim pos_decelerationRamp As Double
        Dim pos_vmaxRamp As Double
        Dim pos_pvt As Double
        Dim time_pvt As Single
        Dim abr_multiple As Boolean

        Dim tab_name As String = Me.TabControlTrajectory.SelectedTab.Name

        ' Only the Ramp tab prepares a move. For any other tab nothing is downloaded, abr_multiple
        ' stays False and time_pvt stays 0.
        Select Case tab_name

            Case TabPageRamp.Name

                ' A rotary R leaves the report here without sending anything. D and E take the
                ' linear path, using the linear settings.
                If (Me.pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable = True) Then 'rotary
                    Exit Sub
                Else 'linear
                    ixx6max = TalkCmc.Modes.CNC.MeasuringVelocityMaximum
                    ixx17max = TalkCmc.Modes.CNC.MeasuringAccelerationMaximum
                    ' The desired velocity is a percentage of the measuring maximum. For example,
                    ' a maximum of 100 at 120 percent gives 120, which exceeds the maximum and
                    ' triggers the override prompt below.
                    httrapvel = ixx6max * ServiceSettings.Default.Mes2VelocityLinearPercent / 100
                    aix11 = ixx17max
                    valueix11 = 0
                    valueix10 = 0
                    distanceRange = ServiceSettings.Default.DistanceRangeLinear

                    ' Both comparison values are zero, so these two tests only clamp a negative
                    ' maximum up to zero.
                    If ixx6max > valueix11 Then
                        ixx16max = ixx6max
                    Else
                        ixx16max = valueix11
                    End If

                    If ixx17max > valueix10 Then
                        maxacceleration = ixx17max
                    Else
                        maxacceleration = valueix10
                    End If

                    ' Converts from user units to the axis's per-millisecond units through the
                    ' motor's scale resolution. For example, a velocity of 100 with ratio 10 gives
                    ' 100 / 10000 = 0.01, and an acceleration of 500 gives 500 / 10,000,000 =
                    ' 0.00005.
                    ixx16maxrev = ixx16max / (ratio * 1000)
                    ixx17maxrev = maxacceleration / (ratio * 1000000)

                    TalkCmc.Axes(Me.motor).Ixx16MaximumProgramVelocity = ixx16maxrev
                    TalkCmc.Axes(Me.motor).Ixx17MaximumProgramAcceleration = ixx17maxrev
                    ' The values are read back from the axis so that the twin motor receives
                    ' exactly what the primary axis now reports.
                    ixx16maxrev = TalkCmc.Axes(Me.motor).Ixx16MaximumProgramVelocity
                    ixx17maxrev = TalkCmc.Axes(Me.motor).Ixx17MaximumProgramAcceleration

                    If twin_motor Then
                        If wtd.TwinDriveEnabled = True Then
                            TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = ixx16maxrev
                            TalkCmc.Axes(twin_motor).Ixx17MaximumProgramAcceleration = ixx17maxrev
                        End If
                    End If

                    finalvelocity = httrapvel


                    If httrapvel > ixx6max Then
                        Dim resp As MsgBoxResult
                        resp = MsgBox("Desired positioning velocity is greater than the maximum velocity set in the axis settings." _
                                 & vbCrLf & "Press 'Yes' to override maximum velocity, 'No' to try to move with desired velocity or 'Cancel' to abort move." _
                                 & vbCrLf & "Desired velocity: " & httrapvel & " " & axisName & "/s" _
                                 & vbCrLf & "Maximum velocity: " & ixx6max & " " & axisName & "/s",
                                  MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, source & "-Report " & Me.Title)
                        ' Yes raises the program-velocity limit (primary and twin) only if the
                        ' desired velocity exceeds it, and then treats the desired velocity as the
                        ' new maximum. No moves at the configured maximum instead. Any other
                        ' answer cancels.
                        If resp = MsgBoxResult.Yes Then
                            If httrapvel > ixx16max Then
                                ixx16maxrev = httrapvel / (ratio * 1000)
                                TalkCmc.Axes(Me.motor).Ixx16MaximumProgramVelocity = ixx16maxrev
                                If twin_motor AndAlso wtd.TwinDriveEnabled = True Then
                                    TalkCmc.Axes(twin_motor).Ixx16MaximumProgramVelocity = ixx16maxrev
                                End If
                                ixx16max = httrapvel
                            End If
                            ixx6max = httrapvel

                        ElseIf resp = MsgBoxResult.No Then
                            finalvelocity = ixx6max
                        Else
                            Me.cancel = True
                            Exit Sub
                        End If
                    End If

                    ' Fixed phase times in seconds: 0.05 for the short ramp (racctime) and 0.5 at
                    ' constant velocity.
                    racctime = 0.05
                    vmaxtime = 0.5

                    finalacceleration = aix11

                    ' Example with v = 50 and a = 500: accdectime = 0.2 s, acceleration ramp = 5,
                    ' short ramp = 2.5 and constant-velocity stretch = 25. The total distance is
                    ' 25 + 2 × 5 + 2 × 2.5 = 40.
                    accdectime = 2 * finalvelocity / finalacceleration
                    pos_accelerationRamp = finalvelocity * accdectime / 2
                    pos_decelerationRamp = racctime * finalvelocity
                    pos_vmaxRamp = finalvelocity * vmaxtime

                    finalposition = pos_vmaxRamp + pos_accelerationRamp * 2 + pos_decelerationRamp * 2

                    ' If the move would exceed the configured distance range, OK stores the
                    ' computed distance as the new range, and any other answer cancels before
                    ' anything is downloaded.
                    If distanceRange < finalposition Then
                        Dim resp As MsgBoxResult
                        resp = MsgBox("The calculated move distance by the velocity and acceleration set in report settings is greater than the moves distance range. Do you want to move and increase the moves distance range?" _
                                 & vbCrLf & "Move distance = " & finalposition & "[" & axisName & "]" _
                                 & vbCrLf & vbCrLf & "'Cancel' to abort move.",
                                  MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, source & "-Report " & Me.Title)

                        If resp = MsgBoxResult.Ok Then
                            If Me.pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable = True Then 'rotary
                                ServiceSettings.Default.DistanceRangeRotary = finalposition
                            Else
                                ServiceSettings.Default.DistanceRangeLinear = finalposition
                            End If
                        Else
                            Me.cancel = True
                            Exit Sub
                        End If
                    End If


                    postname = " d=" & finalposition & "[" & axisName & "] v=" & finalvelocity & "[" & axisName & "/s] a=" & finalacceleration & "[" & axisName & "/s²]"

                    ' The gather time in milliseconds covers twice the phase sum plus two brake
                    ' delays. With the example times, (0.4 + 0.1 + 0.5) × 1000 × 2 = 2000 ms plus
                    ' 2 × BrakeDelay.
                    time_pvt = (2 * accdectime + 2 * racctime + vmaxtime) * 1000 * 2 + 2 * wbs.BrakeDelay

                    ' The embedded template is copied line by line into memory with the brake
                    ' placeholders substituted. Each line is flushed so the whole program is in
                    ' the memory stream before the base stream is downloaded.
                    pvtreportfile = New StreamReader(New System.IO.MemoryStream(My.Resources.Report_Pos_PVT))
                    pvtfile = New MemoryStream
                    pvtfilewriter = New StreamWriter(pvtfile)
                    While pvtreportfile.EndOfStream = False
                        ReportLine = pvtreportfile.ReadLine
                        ReportLine = ReportLine.Replace(";Release Brake", brakeRelease)
                        ReportLine = ReportLine.Replace(";Close Brake", brakeClose)
                        pvtfilewriter.WriteLine(ReportLine)
                        pvtfilewriter.Flush()
                    End While
                    TalkCmc.DownloadFile(pvtfilewriter.BaseStream)
                    ' The streams are closed only after the download has consumed the memory
                    ' stream.
                    pvtfilewriter.Close()
                    pvtreportfile.Close()
                    pvtfile.Close()
                End If

                ' Marks that the coordinate system has to be redefined and later restored.
                abr_multiple = True

                TalkCmc.Controller.SendAssignment("P2681", finalvelocity)
                TalkCmc.Controller.SendAssignment("P2682", finalacceleration)
                ' Phase times are sent in milliseconds, while distances, velocity and acceleration
                ' are sent in user units.
                TalkCmc.Controller.SendAssignment("P2600", racctime * 1000)
                TalkCmc.Controller.SendAssignment("P2688", vmaxtime * 1000)
                TalkCmc.Controller.SendAssignment("P2684", accdectime * 1000)
                TalkCmc.Controller.SendAssignment("P2685", pos_accelerationRamp)
                TalkCmc.Controller.SendAssignment("P2686", pos_decelerationRamp)
                TalkCmc.Controller.SendAssignment("P2687", pos_vmaxRamp)
                TalkCmc.Controller.SendAssignment("P889", wbs.BrakeDelay)

        End Select

        ' The I-variable name is "I", the axis number and a two-digit suffix, queried for both the
        ' position axis and the velocity axis.
        ip08 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "08")
        ip09 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "09")
        ip60 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "60")

        iv08 = TalkCmc.Controller.SendQuery("I" & Val(vAxis) & "08")
        iv09 = TalkCmc.Controller.SendQuery("I" & Val(vAxis) & "09")
        iv60 = TalkCmc.Controller.SendQuery("I" & Val(vAxis) & "60")

        ' Val gives a Double, and the "00" format pads it to two digits, so a value of 3 becomes
        ' M03 and the data set name becomes Report.Moves.M03.
        motorAxisName = "M" & Val(pAxis).ToString("00")

        dataSetName = "Report.Moves." & motorAxisName

        CreateDataItemSetMoves(dataSetName, motorAxisName, axisName, ratio, ip08, iv08)

        'system parameters for pvt & abr multiple
        Dim twin_param() As String = Nothing
        Dim max As Integer
        If abr_multiple Then
            max = TalkCmc.Motors.MaxNumber
            If max > 0 Then
                ' Index 0 is left unused; slots 1 to max hold each motor's current definition in
                ' coordinate system cs, so it can be put back after the gather.
                ReDim twin_param(max)
                For i As Integer = 1 To max
                    twin_param(i) = TalkCmc.Controller.Send("&" & cs & "#" & (i) & "->")
                Next
                TalkCmc.Controller.Send("&" & cs & "UNDEFINE")
                TalkCmc.Controller.Send("&" & cs & "A")
                ' After UNDEFINE and A, only the position axis (and an enabled twin) is mapped to
                ' X with a scale of 1 / ratio; for example, ratio 10 gives 0.1X.
                TalkCmc.Controller.Send("&" & cs & "#" _
                                        & CStr(pAxis) & "->" & TalkCmc.Controller.DoubleToString(1 / ratio) & "X")
                If twin_motor Then
                    If wtd.TwinDriveEnabled = True Then
                        TalkCmc.Controller.Send("&" & cs & "#" _
                                    & CStr(twin_pAxis) & "->" & TalkCmc.Controller.DoubleToString(1 / ratio) & "X")
                    End If
                End If
            End If
        End If

        TalkDG.DataItemSetSelected.Samples = ServiceSettings.Default.PlotSamples
        ' Gather duration comes from time_pvt, so the recording spans the whole PVT program
        ' including brake delays.
        TalkDG.DataItemSetSelected.Time = time_pvt

        KillAxes()

        ' Version 3.0 or later: D and E are started through a PLC command followed by a
        ' three-second wait, and the other axes get a J/ on both the velocity axis and the
        ' position axis. Older versions disable PLC 11 here and re-enable it after the gather.
        If swver >= 30 Then 'controller software version 3.0 or higher
            Select Case pAxis
                Case CmcAxes.D, CmcAxes.E
                    TalkCmc.Controller.Send("P981=0enableplc23")
                    System.Threading.Thread.Sleep(3000) 'wait 3 seconds
                Case Else
                    TalkCmc.Controller.Send("#" & CStr(vAxis) & "J/#" & CStr(pAxis) & "J/")
                    If twin_motor Then
                        If wtd.TwinDriveEnabled = True Then
                            TalkCmc.Controller.Send("#" & CStr(twin_vAxis) & "J/#" & CStr(twin_pAxis) & "J/")
                        End If
                    End If
            End Select
        Else 'controller software version less than 3.0
            'Motors are disabled after controller is restarted and jogging
            TalkCmc.Controller.Send("displc11")
            TalkCmc.Controller.Send("#" & CStr(pAxis) & "J/")
            If twin_motor Then
                If wtd.TwinDriveEnabled = True Then
                    TalkCmc.Controller.Send("#" & CStr(twin_pAxis) & "J/")
                End If
            End If
        End If

        TalkCmc.Controller.Send("&" & cs & "%100")

        ' M603 is set to 1 for the duration of the gather and cleared to 0 once the wait loop
        ' ends.
        TalkCmc.Controller.SendAssignment("M603", 1)

        ' Both are cleared so that the loop below can tell when the gather callback has delivered
        ' a new recording.
        plot_name = Nothing
        dataItems = Nothing

        Select Case Me.TabControlTrajectory.SelectedTab.Name

            Case TabPageRamp.Name

                If swver >= 30 Then 'controller software version 3.0 or higher
                    ' The gather command and the program start string differ by controller
                    ' version. Both use P899 with the same remaining arguments and abort callback.
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "ABR900", "P899", "1", "0", "3", AddressOf talkDG_GatherAbort)
                Else
                    TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "&" & cs & "B900R GAT", "P899", "1", "0", "3", AddressOf talkDG_GatherAbort)
                End If

        End Select

        'Wait until recording is finished
        Do

            ' DoEvents keeps the form responsive while polling, which is how a kill can set cancel
            ' and end the loop.
            System.Threading.Thread.Sleep(10)
            System.Windows.Forms.Application.DoEvents()

        Loop Until Not plot_name Is Nothing Or cancel

        TalkCmc.Controller.SendAssignment("M603", 0)

        KillAxes()

        ' Puts back the per-motor definitions saved before the move, in the same coordinate system
        ' cs.
        If abr_multiple Then
            If max > 0 Then
                TalkCmc.Controller.Send("&" & cs & "UNDEFINE")
                For i As Integer = 1 To max
                    TalkCmc.Controller.Send("&" & cs & "#" _
                                    & CStr(i) & "->" & twin_param(i))
                Next
            End If
        End If

        'do not require checks for controller versions less 3.0 since controller is reset after every absolute axis home report 
        'controllers greater or equal to 3.0 do not require restart
        If swver >= 30 Then 'controller software version 3.0 or higher
        Else
            'Motors are disabled after controller is restarted and jogging
            TalkCmc.Controller.Send("enaplc11")
        End If

        ' dataItems stays Nothing when the loop ended through cancel, so no results are stored in
        ' that case.
        If Not dataItems Is Nothing Then ' recording was done

            'create series
            Dim _listLine As New List(Of LineChartSeries)
            Dim seriesKey As String
            Dim lineSeries As LineChartSeries
            Dim dicpSeries, diapSeries As LineChartSeries
            Dim dicvSeries, diavSeries As LineChartSeries
            Dim dim84Series As LineChartSeries
            For Each di As IDataItem In CType(dataItems, Vallerix.Collections.ObservableDictionary(Of String, IDataItem)).Values
                seriesKey = LineChartSeries.GetKey(di.Name, plot_name)
                ' Series are cached by item name and plot name, and an existing series is reused
                ' rather than created again.
                If LineChartSeries.Series.ContainsKey(seriesKey) Then
                    lineSeries = LineChartSeries.Series(seriesKey)
                Else
                    lineSeries = New LineChartSeries(dataSetName, di.Name, plot_name)
                End If
                _listLine.Add(lineSeries)
            Next
            _listLine.Sort()

            'series for CSV chart
            Dim dchartCsvUpDown As DataChart
            Dim csvdata As CsvData
            dchartCsvUpDown = New DataChart
            dchartCsvUpDown.SetData(motorName, postname, Now, _listLine)
            ' The CSV holds every gathered item as a sorted series, while the two images below
            ' show only the selected pairs.
            csvdata = New CsvData(dchartCsvUpDown.LineChart.GetStringCsv)

            'get data item series for position
            seriesKey = LineChartSeries.GetKey(dicp, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                dicpSeries = LineChartSeries.Series(seriesKey)
            Else
                dicpSeries = New LineChartSeries(dataSetName, dicp, plot_name)
            End If
            seriesKey = LineChartSeries.GetKey(diap, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                diapSeries = LineChartSeries.Series(seriesKey)
            Else
                diapSeries = New LineChartSeries(dataSetName, diap, plot_name)
            End If

            'get data item series for velocity
            seriesKey = LineChartSeries.GetKey(dicv, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                dicvSeries = LineChartSeries.Series(seriesKey)
            Else
                dicvSeries = New LineChartSeries(dataSetName, dicv, plot_name)
            End If
            seriesKey = LineChartSeries.GetKey(diav, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                diavSeries = LineChartSeries.Series(seriesKey)
            Else
                diavSeries = New LineChartSeries(dataSetName, diav, plot_name)
            End If
            seriesKey = LineChartSeries.GetKey(dim84, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                dim84Series = LineChartSeries.Series(seriesKey)
            Else
                dim84Series = New LineChartSeries(dataSetName, dim84, plot_name)
            End If

            'series for chart
            Dim listdicv, listdiaT_dicp As List(Of LineChartSeries)
            Dim dchartdicv, dchartdiaT_dicp As DataChart
            listdicv = New List(Of LineChartSeries)
            dchartdicv = New DataChart
            listdicv.Add(dicvSeries)
            listdicv.Add(diavSeries)
            dicvSeries.Format.Visible = True
            diavSeries.Format.Visible = True
            dchartdicv.SetData(motorName, postname, Now, listdicv)
            dchartdicv.LineChart.Legend.Visible = False
            ' The velocity pair (dicv, diav) becomes second_chart_image and the position pair
            ' (dicp, diap) becomes pic, both 800 × 600 with the legend hidden.
            second_chart_image = dchartdicv.LineChart.GetImage(New Size(800, 600))
            listdiaT_dicp = New List(Of LineChartSeries)
            dchartdiaT_dicp = New DataChart
            listdiaT_dicp.Add(dicpSeries)
            listdiaT_dicp.Add(diapSeries)
            dicpSeries.Format.Visible = True
            diapSeries.Format.Visible = True

            dchartdiaT_dicp.SetData(motorName, postname, Now, listdiaT_dicp)
            dchartdiaT_dicp.LineChart.Legend.Visible = False
            pic = dchartdiaT_dicp.LineChart.GetImage(New Size(800, 600))

            Dim csmax, csmin As Double
            Dim pc1max, pc1min As Double
            Dim intactual1 As Integer
            intactual1 = 0
            Dim ss1, ss2 As Double

            Dim tvmax, tvmin As Double
            Dim tpmax, tpmin As Double
            Dim intactual5, intactualminus5 As Integer
            intactual5 = 0
            intactualminus5 = 0

            Dim indexTime As Integer = 0
            Dim startTime As Integer = 0
            ' Each Y value of the dim84 series is a phase marker for the sample at the same index.
            ' A 1 resets the positive-direction extremes, 4 folds diav and diap into them, and 5
            ' records the first index of that phase. The markers -1, -4 and -5 do the same for the
            ' negative direction.
            For Each xy As System.Drawing.PointF In dim84Series.Data.Values

                pos_pvt = xy.Y
                ' If no reset marker comes before a 4 or -4, the extremes start from 0, their
                ' default value.
                If pos_pvt = 1 Then 'new start
                    tvmax = Double.MinValue
                    tvmin = Double.MaxValue
                    tpmax = Double.MinValue
                    tpmin = Double.MaxValue
                End If

                If pos_pvt = 4 Then 'acceleration starts
                    ' Only the first index of each phase is kept, because later samples find the
                    ' value already non-zero.
                    If startTime = 0 Then
                        startTime = indexTime
                    End If

                    'velocity acceleration
                    If indexTime < diavSeries.Data.Values.Count Then
                        ss1 = diavSeries.Data.Values.Item(indexTime).Y
                    End If
                    If ss1 > tvmax Then
                        tvmax = ss1
                    End If

                    If ss1 < tvmin Then
                        tvmin = ss1
                    End If

                    'position actual
                    If indexTime < diapSeries.Data.Values.Count Then
                        ss2 = diapSeries.Data.Values.Item(indexTime).Y
                    End If
                    If ss2 > tpmax Then
                        tpmax = ss2
                    End If

                    If ss2 < tpmin Then
                        tpmin = ss2
                    End If
                End If

                If pos_pvt = 5 Then 'acceleration ends
                    If intactual5 = 0 Then
                        intactual5 = indexTime
                    End If
                End If

                If pos_pvt = -1 Then
                    csmax = Double.MinValue
                    csmin = Double.MaxValue
                    pc1max = Double.MinValue
                    pc1min = Double.MaxValue
                End If

                If pos_pvt = -4 Then
                    If intactual1 = 0 Then
                        intactual1 = indexTime
                    End If

                    'velocity negative
                    If indexTime < diavSeries.Data.Values.Count Then
                        ss1 = diavSeries.Data.Values.Item(indexTime).Y
                    End If
                    If ss1 > csmax Then
                        csmax = ss1
                    End If

                    If ss1 < csmin Then
                        csmin = ss1
                    End If

                    'position negative
                    If indexTime < diapSeries.Data.Values.Count Then
                        ss2 = diapSeries.Data.Values.Item(indexTime).Y
                    End If
                    If ss2 > pc1max Then
                        pc1max = ss2
                    End If

                    If ss2 < pc1min Then
                        pc1min = ss2
                    End If
                End If

                If pos_pvt = -5 Then
                    If intactualminus5 = 0 Then
                        intactualminus5 = indexTime
                    End If
                End If

                indexTime = indexTime + 1

            Next

            ' Only a rotary R fills the rotary fields; D, E and linear axes fill the linear ones.
            If pAxis = CmcAxes.R And TalkCmc.Options.Rotary.RotEnable = True Then 'rotary
                pData.DistanceRotary = finalposition
                pData.VelocityRotary = finalvelocity
                pData.AccelerationRotary = finalacceleration
            Else 'linear
                pData.DistanceLinear = finalposition
                pData.VelocityLinear = finalvelocity
                pData.AccelerationLinear = finalacceleration
            End If

            ' Only X, Y, Z and R store CSV data, images and extremes; for other axes only the move
            ' parameters above are kept.
            Select Case pAxis

                Case CmcAxes.X

                    pData.CsvX = csvdata
                    'plot velocity data AxisX
                    pData.VelImageX = second_chart_image
                    pData.VelMaxPc1X = tvmax
                    pData.VelMinPc1X = tvmin
                    pData.VelMaxNc1X = csmax
                    pData.VelMinNc1X = csmin

                    'plot position data AxisX
                    pData.PosImageX = pic
                    pData.PosMaxPc1X = tpmax
                    pData.PosMinPc1X = tpmin
                    pData.PosMaxNc1X = pc1max
                    pData.PosMinNc1X = pc1min

                Case CmcAxes.Y

                    pData.CsvY = csvdata
                    'plot velocity data AxisY
                    pData.VelImageY = second_chart_image
                    pData.VelMaxPc1Y = tvmax
                    pData.VelMinPc1Y = tvmin
                    pData.VelMaxNc1Y = csmax
                    pData.VelMinNc1Y = csmin

                    'plot position data AxisY
                    pData.PosImageY = pic
                    pData.PosMaxPc1Y = tpmax
                    pData.PosMinPc1Y = tpmin
                    pData.PosMaxNc1Y = pc1max
                    pData.PosMinNc1Y = pc1min

                Case CmcAxes.Z

                    pData.CsvZ = csvdata
                    'plot velocity data AxisZ
                    pData.VelImageZ = second_chart_image
                    pData.VelMaxPc1Z = tvmax
                    pData.VelMinPc1Z = tvmin
                    pData.VelMaxNc1Z = csmax
                    pData.VelMinNc1Z = csmin

                    'plot position data AxisZ
                    pData.PosImageZ = pic
                    pData.PosMaxPc1Z = tpmax
                    pData.PosMinPc1Z = tpmin
                    pData.PosMaxNc1Z = pc1max
                    pData.PosMinNc1Z = pc1min

                Case CmcAxes.R

                    pData.CsvR = csvdata
                    'plot velocity data AxisR
                    pData.VelImageR = second_chart_image
                    pData.VelMaxPc1R = tvmax
                    pData.VelMinPc1R = tvmin
                    pData.VelMaxNc1R = csmax
                    pData.VelMinNc1R = csmin

                    'plot position data AxisR
                    pData.PosImageR = pic
                    pData.PosMaxPc1R = tpmax
                    pData.PosMinPc1R = tpmin
                    pData.PosMaxNc1R = pc1max
                    pData.PosMinNc1R = pc1min

            End Select

        End If

    End Sub

    Protected Overrides Sub OnMotorEnabledChanged(ByVal enabled As Boolean)
        If enabled Then
            ' Reads the version from TalkCmc.SoftwareVersion rather than swver. Axes up to R get
            ' J/ on both the velocity axis and the position axis, and higher axes get it only on
            ' the position axis.
            If TalkCmc.SoftwareVersion >= 30 Then
                If Me.pAxis <= CmcAxes.R Then
                    TalkCmc.Controller.Send("#" & CStr(vAxis) & "J/#" & CStr(pAxis) & "J/")
                    If Not wtd Is Nothing Then
                        ' The twin axis is driven only when twin_pAxis is not 0 (the value of
                        ' Nothing) and twin drive is enabled.
                        If Not twin_pAxis = Nothing And wtd.TwinDriveEnabled = True Then
                            TalkCmc.Controller.Send("#" & CStr(twin_vAxis) & "J/#" & CStr(twin_pAxis) & "J/")
                        End If
                    End If
                Else 'rotaries
                    TalkCmc.Controller.Send("#" & CStr(pAxis) & "J/")
                End If
            Else
                'Motors are disabled after controller is restarted and jogging
                TalkCmc.Controller.Send("#" & CStr(pAxis) & "J/")
                If Not wtd Is Nothing Then
                    If Not twin_pAxis = Nothing And wtd.TwinDriveEnabled = True Then
                        TalkCmc.Controller.Send("#" & CStr(twin_pAxis) & "J/")
                    End If
                End If
            End If
        End If
    End Sub

#Region "MotorPanel"
    Private Sub ReadValues()

    End Sub

    Private Sub AddHandlers()

    End Sub

    Private Sub RemoveHandlers()

    End Sub

    Private Sub Report_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The Ramp tab is labelled with the report title.
        Me.TabPageRamp.Text = Me.Title

    End Sub

#End Region

End Class
