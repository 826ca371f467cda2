Imports Vallerix.Services
Imports Vallerix.Cmm.Driver.Devices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The support application's host with its plug-ins, as its start joins them, on the Ethernet link
''' to the controller stand-in, started here on the address and port the settings name.
''' </summary>
Public Class HostFixture
    Implements IDisposable
    Public ReadOnly Controller As New PmacController.PmacController(CInt(Configuration.ConfigurationManager.AppSettings("ControllerPort")))
    Public ReadOnly Form As New Vallerix.Cmm.Support.MainForm

    ''' <summary>The captions of the message boxes the tools showed; each is closed (answered No).</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>When set, a message box with a button of this text is answered with it instead.</summary>
    Public Answer As String
    Private WithEvents closer As New Timer With {.Interval = 100, .Enabled = True}

    Public Sub New()
        ' The tools keep their files (the move table, ...) in the per-user folder: this host's own, apart from the
        ' other test projects' hosts that run at the same time; the move table holds one row when it loads.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "config"))
        System.IO.File.WriteAllText(System.IO.Path.Combine(Application.UserAppDataPath, "CncMoveTable.csv"), "1;7;10;20;30" & vbCrLf)
        Form.Show()
        Application.DoEvents()
    End Sub

    Private Sub closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles closer.Tick
        For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType.Name.Contains("MessageBox")).ToList()
            Messages.Add(f.Text)
            Dim button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer)
            If button IsNot Nothing Then button.PerformClick() Else f.Close()
        Next
    End Sub

    ''' <summary>Pumps the window messages until the condition holds (at most 30 s).</summary>
    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do Until condition() OrElse sw.ElapsedMilliseconds > 30000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(condition())
    End Sub

    Public Function Running(Of T)() As T
        Return CType(Service.Service_GetRunningService(GetType(T)), T)
    End Function

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Controller.Dispose()
    End Sub
End Class

<CollectionDefinition("host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class

<Collection("host")>
Public Class WizardTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    <Fact>
    Public Sub WizardNavigatesAndHomePageReadsAndWritesTheController()
        Dim wizard = host.Running(Of Vallerix.Cmm.Support.Wizzard.Wizzard)()
        Dim cmc = host.Running(Of Cmc)()
        Assert.NotNull(wizard)
        wizard.Service_Tsmi.PerformClick()
        Assert.True(wizard.Visible)
        Assert.Equal(Keys.F5, wizard.Service_Tsmi.ShortcutKeys)
        ' Start page, then Next and Back through the navigation bar.
        Assert.EndsWith("[Start]", wizard.Text)
        Dim bar = HostFixture.Find(Of Vallerix.Cmm.Support.Wizzard.WizzNavigationBar)(wizard, "wNavigationBar")
        bar.cmdNext.PerformClick()
        Assert.DoesNotContain("[Start]", wizard.Text)
        Assert.Contains(" - [", wizard.Text)
        Assert.True(bar.cmdBack.Enabled)
        bar.cmdBack.PerformClick()
        Assert.EndsWith("[Start]", wizard.Text)
        ' The home settings page reads its values when shown and writes a changed one back.
        cmc.Controller.SendAssignment("P284", 123)
        cmc.Controller.SendAssignment("P703", 4.5)
        wizard.SetContent(Vallerix.Cmm.Support.Wizzard.Wizzard.WizzardKeys.WIZZKEY_HOME_SETTINGS)
        Assert.EndsWith("[Home Settings]", wizard.Text)
        Dim acc = HostFixture.Find(Of NumericUpDown)(wizard, "txtAcc")
        Assert.Equal(123D, acc.Value)
        Assert.Equal(4.5D, HostFixture.Find(Of NumericUpDown)(wizard, "nudPostMoveX").Value)
        acc.Value = 77
        Assert.Equal(77.0, cmc.Controller.SendQuery("P284"))
        HostFixture.Find(Of NumericUpDown)(wizard, "nudPostMoveX").Value = 6
        Assert.Equal(6.0, cmc.Controller.SendQuery("P703"))
    End Sub

    <Fact>
    Public Sub ReportWritesTheMeasuredValuesIntoTheHtmlTemplate()
        Dim report = host.Running(Of Vallerix.Cmm.Support.Reports.Report)()
        Assert.NotNull(report)
        report.Service_Tsmi.PerformClick()
        Assert.Equal(Keys.F6, report.Service_Tsmi.ShortcutKeys)
        ' Step by step: the start page's Automatic option is cleared.
        HostFixture.Find(Of CheckBox)(report, "cbAutomatic").Checked = False
        ' The controller page reads the versions from the controller.
        report.SetContent(Vallerix.Cmm.Support.Reports.ReportController.ClassKey)
        Application.DoEvents()
        Dim page = Shown(report, "ReportController")
        page.OnDoJob()
        Assert.Contains("CPU: ", HostFixture.Find(Of Label)(page, "ldata").Text)
        ' The finish page fills the shipped template with the collected data.
        report.SetContent(Vallerix.Cmm.Support.Reports.ReportFinish.ClassKey)
        Dim finish = Shown(report, "ReportFinish")
        Dim dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "WizardTestsReport")
        System.IO.Directory.CreateDirectory(dir)
        Dim buffer = finish.GetType.GetField("tbuffer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim template = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(WizardTests).Assembly.Location), "Reports", "Default2040", "Report.htm")
        ' A measured curve (CsvData) goes to its own .csv file.
        Dim steady As New Vallerix.Cmm.Support.Reports.ReportSteadyStateData With {.CsvX = New Vallerix.Cmm.Support.Reports.CsvData("t;x" & vbLf & "0;1")}
        finish.DataCollection.Add(steady)
        buffer.SetValue(finish, System.IO.File.ReadAllText(template))
        finish.FindReplace(dir)
        Dim html = CStr(buffer.GetValue(finish))
        Assert.Contains("<tr><td>CPU<td>" & host.Running(Of Cmc)().SoftwareVersionNios.ToString() & vbLf, html)
        Assert.DoesNotContain("ReportFinishData.", html)
        Assert.Equal("t;x" & vbLf & "0;1", System.IO.File.ReadAllText(System.IO.Path.Combine(dir, "Vallerix.Cmm.Support.Reports.ReportSteadyStateData.CsvX.csv")))
        Assert.Contains("<img src=""Vallerix.Cmm.Support.Reports.ReportSteadyStateData.ImgX.png"">", html)
        Assert.DoesNotContain("ReportControllerData.", html)
    End Sub

    <Fact>
    Public Sub HostRunsOnTheEthernetLinkToTheControllerStandIn()
        Dim cmc = host.Running(Of Cmc)()
        Assert.True(cmc.IsConnected)
        Assert.Equal(Vallerix.BrileLin.Driver.Communication.DeviceTypes.Ethernet, cmc.Controller.Communication.Device.Type)
        Assert.Equal("127.0.0.1", cmc.Controller.Communication.CommunicationSetting.Connection.Ethernet.IP)
        ' The firmware the stand-in reports, read when the link opened.
        Assert.Equal(31.45, cmc.SoftwareVersion)
    End Sub

    <Fact>
    Public Sub ProbeCalibrationDeterminesTheSphereCentreFromTheTouches()
        Dim cal = host.Running(Of Vallerix.Cmm.Support.Calibration.Calibration)()
        Dim homed = cal.GetType.GetField("_IsHomed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        host.Running(Of Cmc)().Mode = CmcModes.Home
        Dim homeFlag As Boolean
        HostFixture.WaitFor(Function()
                                host.Running(Of Cmc)().GetStatus(homeFlag:=homeFlag)
                                Return homeFlag
                            End Function)
        ' The CMM server's status poll reports the home status to the calibration.
        HostFixture.WaitFor(Function() CInt(homed.GetValue(cal)) = CInt(Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS.CHS_HOMED_BY_SENSOR))
        host.Messages.Clear()
        cal.Service_Tsmi.PerformClick()
        HostFixture.Find(Of NumericUpDown)(cal, "txtSphereDiameter").Value = 25
        Dim x, y, z, r, a, b, tx, ty As Double
        host.Running(Of Cmc)().GetPosition(x, y, z, r, a, b, tx, ty)
        ' Touches of earlier measuring moves (the move table's) are read out of the buffer first.
        host.Running(Of Cmc)().GetProbePoints(New List(Of IProbePoint))
        HostFixture.Find(Of Button)(cal, "btnCalibrate").PerformClick()
        Dim sigma = HostFixture.Find(Of TextBox)(cal, "txtSigma")
        HostFixture.WaitFor(Function() sigma.Text <> "")
        ' The touches end where they aim: four from the start position locate a sphere centred
        ' 133/12 below it; the touch path on that sphere gives the same centre.
        Assert.Equal(x, CDbl(HostFixture.Find(Of TextBox)(cal, "txtSphereCenterI").Text), 6)
        Assert.Equal(y, CDbl(HostFixture.Find(Of TextBox)(cal, "txtSphereCenterJ").Text), 6)
        Assert.Equal(z - 133 / 12, CDbl(HostFixture.Find(Of TextBox)(cal, "txtSphereCenterK").Text), 6)
        Assert.Equal(0, CDbl(sigma.Text), 6)
        Assert.DoesNotContain("Calibration", host.Messages)
        cal.Hide()
    End Sub

    <Fact>
    Public Sub ReportPositionStepGathersAndFinishes()
        Dim cmc = host.Running(Of Cmc)()
        ' As the setup wizard's axis and move settings pages write them.
        cmc.Motors(CmcMotors.X).ScaleRes = 0.0001
        cmc.Modes.CNC.PositioningVelocityMaximum = 100
        Dim report = host.Running(Of Vallerix.Cmm.Support.Reports.Report)()
        report.Service_Settings("PosStepDwellTimeLinear") = 0.0
        report.Service_Tsmi.PerformClick()
        HostFixture.Find(Of CheckBox)(report, "cbAutomatic").Checked = False
        report.SetContent(Vallerix.Cmm.Support.Reports.ReportPosStep.ClassKey)
        Dim page = Shown(report, "ReportPosStep")
        page.OnDoJob()
        ' The step gathered the X axis and keeps its curve and rise-time chart for the report.
        Dim data = page.GetType.GetField("pData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(page)
        Assert.NotNull(data.CsvX)
        Assert.NotNull(data.RiseTimeImageX)
        report.Hide()
    End Sub

    <Fact>
    Public Sub MoveTableSendsItsMoves()
        Dim cmc = host.Running(Of Cmc)()
        cmc.Mode = CmcModes.Home
        cmc.AdvancedUser = True
        Dim moves = host.Running(Of Vallerix.Cmm.Support.CNCBuffer.CncMoveTable)()
        moves.Service_Tsmi.PerformClick()
        ' Two rows after those of the saved table; the last one is where the machine ends.
        moves.AddDaten(10, 20, -30, 0)
        moves.AddDaten(15, 25, -35, 0)
        HostFixture.Find(Of Button)(moves, "bCNCmode").PerformClick()
        moves.ButtonStart.PerformClick()
        ' The run ends by itself once the dispatch thread has sent every row.
        HostFixture.WaitFor(Function() moves.ButtonTeach.Enabled)
        Dim x, y, z, r, a, b, tx, ty As Double
        cmc.GetPosition(x, y, z, r, a, b, tx, ty)
        Assert.Equal({15.0, 25.0, -35.0}, {x, y, z})
        ' The saved table is left as it was loaded.
        Dim table = Vallerix.Cmm.Support.CNCBuffer.CNCMovesData.GetTable()
        table.Rows.RemoveAt(table.Rows.Count - 1)
        table.Rows.RemoveAt(table.Rows.Count - 1)
        moves.Hide()
    End Sub

    <Fact>
    Public Sub CaaWizardMovesTheMachine()
        host.Running(Of Cmc)().Mode = CmcModes.Home
        Dim op = Vallerix.Cmm.Support.Toolbox.CAAWizzard.CAAWizzard.CmmOp
        HostFixture.WaitFor(Function() op.IsHomed())
        Dim pos(3) As Double
        ' The wizard's CNC move of one axis (as its laser-sync step moves the axis to its home offset).
        Assert.Equal(Vallerix.Cmm.Support.Toolbox.CAAWizzard.CMM_OP_STATUS.OK, op.MakeMove(CmcModes.CNC, Vallerix.Cmm.Support.Toolbox.CAAWizzard.CAAData.CMMAxis.YAxis, True, 40, 10))
        HostFixture.WaitFor(Function() Not op.IsMoving())
        ' Waiting for the start of a move that has already ended returns.
        Assert.True(Threading.Tasks.Task.Run(Sub() op.WaitUntilCmmMoves(10)).Wait(5000))
        Assert.Equal(Vallerix.Cmm.Support.Toolbox.CAAWizzard.CMM_OP_STATUS.OK, op.ReadCmmRawPosition(pos))
        Assert.Equal({0.0, 40.0, 0.0}, pos.Take(3).ToArray())
    End Sub

    <Fact>
    Public Sub AlignmentEndLeavesTheControllerInItsMode()
        Dim cmc = host.Running(Of Cmc)()
        cmc.Mode = CmcModes.Joystick
        ' At the end of a probe head alignment (as the session start with a probe head ends one)
        ' the calibration sends the calibration matrix request, a command that selects no mode.
        Dim cal = host.Running(Of Vallerix.Cmm.Support.Calibration.Calibration)()
        cal.GetType.GetMethod("CmcServer_o_AlignStatus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(cal,
            New Object() {Vallerix.Cmm.Server.Devices.Interface.CMM_ALIGN_STATUS.CAS_FINISHED, CType(0, Vallerix.Cmm.Server.Devices.Interface.PH_ERROR)})
        Assert.Equal(CmcModes.Joystick, cmc.Mode)
    End Sub

    <Fact>
    Public Sub AxesStatusShowsThePositionVelocityAndFollowingErrorAfterAMove()
        Dim cmc = host.Running(Of Cmc)()
        cmc.Mode = CmcModes.Home
        cmc.Mode = CmcModes.CNC
        Dim moves As New Queue(Of IMovePoint)
        moves.Enqueue(New MovePoint(12.5, -3.25, 100, 0, 0, 50, 0, 0, 0, 1))
        cmc.SendMoves(moves)
        Dim axes = host.Running(Of Vallerix.Cmm.Support.Toolbox.AxesStatus.ToolBoxAxesStatus)()
        axes.Service_Tsmi.PerformClick()
        Dim text = Function(label As String) HostFixture.Find(Of Label)(axes, label).Text
        ' The window's refresh (its dispatch tick) once the homing has ended and the move has run.
        HostFixture.WaitFor(Function()
                                axes.Service_OnDispatchThread()
                                Return text("LabelApX") = "12.5000"
                            End Function)
        Assert.Equal({"12.5000", "-3.2500", "100.0000"}, {text("LabelApX"), text("LabelApY"), text("LabelApZ")})
        Assert.Equal({"0.0000", "0.0000", "0.0000"}, {text("LabelVx"), text("LabelVy"), text("LabelVz")})
        Assert.Equal({"0.0000", "0.0000", "0.0000"}, {text("LabelFeX"), text("LabelFeY"), text("LabelFeZ")})
        axes.Hide()
    End Sub

    <Fact>
    Public Sub WizardGoesOnFromTheShownPageWhenPagesBeforeItAppear()
        Dim wizard = host.Running(Of Vallerix.Cmm.Support.Wizzard.Wizzard)()
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        wizard.Service_Tsmi.PerformClick()
        wizard.SetContent(Vallerix.Cmm.Support.Wizzard.Wizzard.WizzardKeys.WIZZKEY_JOYSTICK)
        ' The controller type P1020 (4 on the stand-in; a Power PMAC's pages ask for it) shows the
        ' driver settings and emergency I/O pages, which come before the joystick page.
        Dim conditions = CType(wizard.GetType.GetField("wConditionVariables", flags).GetValue(wizard), Dictionary(Of String, String))
        conditions.Add("P1020", "")
        Dim page = Shown(wizard, "WizzardJoystick")
        page.Dispatch_VisibleConditionVariableValueChanged(page, "P1020", "4")
        Try
            HostFixture.Find(Of Vallerix.Cmm.Support.Wizzard.WizzNavigationBar)(wizard, "wNavigationBar").cmdNext.PerformClick()
            Assert.EndsWith("[Home Settings]", wizard.Text)
        Finally
            conditions.Remove("P1020")
            wizard.GetType.GetMethod("SetVisibleContent", flags).Invoke(wizard, {wizard.GetType.GetField("_usr_flag", flags).GetValue(wizard)})
            wizard.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub ControllerTypeTenCountsAsFourOrAbove()
        Dim type10 As New Dictionary(Of String, String) From {{"P1020", "10"}}
        Using optionalIo As New Vallerix.Cmm.Support.Wizzard.WizzardIoOptional
            Assert.True(optionalIo.IsVisible(type10))
            Assert.False(optionalIo.IsVisible(New Dictionary(Of String, String) From {{"P1020", "3"}}))
        End Using
        ' The hardware limits page shows one input list per axis direction instead of the old limit groups.
        Dim wizard = host.Running(Of Vallerix.Cmm.Support.Wizzard.Wizzard)()
        wizard.Service_Tsmi.PerformClick()
        wizard.SetContent(Vallerix.Cmm.Support.Wizzard.Wizzard.WizzardKeys.WIZZKEY_HARDWARE_LIMITS)
        Shown(wizard, "WizzardHardwareLimits").IsVisible(type10)
        Assert.True(HostFixture.Find(Of GroupBox)(wizard, "gbLimitInputs").Visible)
        Assert.False(HostFixture.Find(Of GroupBox)(wizard, "gbLimitConfigurations").Visible)
        wizard.Hide()
    End Sub

    <Fact>
    Public Sub BrakeSelectionAndDelayAreKeptWhenTheSettingsAreSavedAndReadAgain()
        ' Values other than those stored, saved as the host saves each service's settings when it
        ' closes, and read again as the next start reads them.
        Dim settings = Vallerix.Cmm.Support.Wizzard.ServiceSettings.Default
        Dim selection = (settings.BrakeSelection(CmcMotors.Y) + 1) Mod settings.BrakeNames.Length
        Dim delay = settings.BrakeDelay(CmcMotors.Y) + 10
        settings.BrakeSelection(CmcMotors.Y) = selection
        settings.BrakeDelay(CmcMotors.Y) = delay
        settings.Save()
        settings.Reload()
        Assert.Equal(selection, settings.BrakeSelection(CmcMotors.Y))
        Assert.Equal(delay, settings.BrakeDelay(CmcMotors.Y))
    End Sub

    ' Building a page keeps the stored move delays, recurrences and brake delay.
    <Fact>
    Public Sub BuildingAPageKeepsTheStoredDelays()
        Dim settings = Vallerix.Cmm.Support.Wizzard.ServiceSettings.Default
        Dim stored = {settings.StartDelay, settings.HalfWayDelay, settings.EndDelay, settings.Recurrences, settings.BrakeDelay(CmcMotors.None)}
        Dim values = {5.0, 6.0, 7.0, 2.0, 8.0}
        settings.StartDelay = values(0) : settings.HalfWayDelay = values(1) : settings.EndDelay = values(2) : settings.Recurrences = CInt(values(3)) : settings.BrakeDelay(CmcMotors.None) = values(4)
        Try
            Using page As New Vallerix.Cmm.Support.Wizzard.WizzContent
                Assert.Equal(values, {settings.StartDelay, settings.HalfWayDelay, settings.EndDelay, settings.Recurrences, settings.BrakeDelay(CmcMotors.None)})
            End Using
        Finally
            settings.StartDelay = stored(0) : settings.HalfWayDelay = stored(1) : settings.EndDelay = stored(2) : settings.Recurrences = CInt(stored(3)) : settings.BrakeDelay(CmcMotors.None) = stored(4)
        End Try
    End Sub

    ' Positioning Move 2 and Measurement 1 on X redefine, feed and gather in X's coordinate
    ' system (1): the controller stand-in logs what it receives.
    <Fact>
    Public Sub ReportMovesUseTheMotorsCoordinateSystem()
        Dim cmc = host.Running(Of Cmc)()
        cmc.Motors(CmcMotors.X).ScaleRes = 0.0001
        cmc.Modes.CNC.PositioningVelocityMaximum = 100
        cmc.Modes.CNC.PositioningAccelerationMaximum = 1000
        cmc.Modes.CNC.MeasuringVelocityMaximum = 50
        cmc.Modes.CNC.MeasuringAccelerationMaximum = 500
        Dim report = host.Running(Of Vallerix.Cmm.Support.Reports.Report)()
        report.Service_Tsmi.PerformClick()
        HostFixture.Find(Of CheckBox)(report, "cbAutomatic").Checked = False
        For Each key In {Vallerix.Cmm.Support.Reports.ReportPos2.ClassKey, Vallerix.Cmm.Support.Reports.ReportMes1.ClassKey}
            report.SetContent(key)
            Dim page = report.Controls.Find("wPanelContent", True)(0).Controls(0)
            Dim log As New System.IO.StringWriter
            Dim out = Console.Out
            Console.SetOut(System.IO.TextWriter.Synchronized(log))
            host.Controller.Verbose = True
            Try
                DirectCast(page, Vallerix.Cmm.Support.Reports.RepContent).OnDoJob()
            Finally
                host.Controller.Verbose = False
                Console.SetOut(out)
            End Try
            Assert.Contains("> &1UNDEFINE", log.ToString())
            Assert.Contains("> &1%100", log.ToString())
            Assert.DoesNotContain("> &0", log.ToString())
        Next
        report.Hide()
    End Sub

    ' With the twin drive on and a velocity setting of 200 %, Yes to the override raises the twin
    ' motor's program velocity limit (Ixx16) with the selected motor's, on every page that asks.
    <Fact>
    Public Sub ReportVelocityOverrideRaisesTheTwinMotorsLimitToo()
        Dim cmc = host.Running(Of Cmc)()
        cmc.Motors(CmcMotors.X).ScaleRes = 0.0001
        cmc.Modes.CNC.PositioningVelocityMaximum = 100
        cmc.Modes.CNC.MeasuringVelocityMaximum = 100
        ' No acceleration: after the override question each job stops at the (endless) move distance.
        cmc.Modes.CNC.PositioningAccelerationMaximum = 0 : cmc.Modes.CNC.MeasuringAccelerationMaximum = 0
        cmc.Options.TwinDrive.TwinXEnabled = True
        Dim report = host.Running(Of Vallerix.Cmm.Support.Reports.Report)()
        Dim names = {"Pos1VelocityLinearPercent", "Pos2VelocityLinearPercent", "PosMesVelocityPosLinearPercent", "Mes1VelocityLinearPercent", "Mes2VelocityLinearPercent"}
        Dim stored = names.Select(Function(n) report.Service_Settings(n)).ToArray()
        Try
            For Each n In names : report.Service_Settings(n) = 200 : Next
            report.Service_Tsmi.PerformClick()
            HostFixture.Find(Of CheckBox)(report, "cbAutomatic").Checked = False
            For Each key In {Vallerix.Cmm.Support.Reports.ReportPos1.ClassKey, Vallerix.Cmm.Support.Reports.ReportPos2.ClassKey, Vallerix.Cmm.Support.Reports.ReportPosMes.ClassKey,
                             Vallerix.Cmm.Support.Reports.ReportMes1.ClassKey, Vallerix.Cmm.Support.Reports.ReportMes2.ClassKey}
                report.SetContent(key)
                Dim page = report.Controls.Find("wPanelContent", True)(0).Controls(0)
                HostFixture.Find(Of Vallerix.Cmm.Support.Wizzard.WizzTwinDrive)(page, "wtd").cbTwinDriveEnable.Checked = True
                ' Only the job's override question is answered Yes (not the page change's mode question).
                host.Answer = "Yes"
                DirectCast(page, Vallerix.Cmm.Support.Reports.RepContent).OnDoJob()
                host.Answer = Nothing
                ' 200 mm/s at 0.0001 mm/count: 2000 counts/ms.
                Assert.Equal({2000.0, 2000.0}, {cmc.Axes(CmcAxes.X).Ixx16MaximumProgramVelocity, cmc.Axes(CmcAxes.R).Ixx16MaximumProgramVelocity})
            Next
        Finally
            host.Answer = Nothing
            cmc.Options.TwinDrive.TwinXEnabled = False
            For i = 0 To names.Length - 1 : report.Service_Settings(names(i)) = stored(i) : Next
            report.Hide()
        End Try
    End Sub

    ' A Start after one cancelled at the move distance question (no acceleration: an endless
    ' distance) waits for its gather again and keeps the measured curve.
    <Fact>
    Public Sub ReportMeasuringMoveGathersAgainAfterACancelledStart()
        Dim cmc = host.Running(Of Cmc)()
        cmc.Motors(CmcMotors.X).ScaleRes = 0.0001
        cmc.Modes.CNC.MeasuringVelocityMaximum = 50
        cmc.Modes.CNC.MeasuringAccelerationMaximum = 0
        Dim report = host.Running(Of Vallerix.Cmm.Support.Reports.Report)()
        report.Service_Tsmi.PerformClick()
        HostFixture.Find(Of CheckBox)(report, "cbAutomatic").Checked = False
        report.SetContent(Vallerix.Cmm.Support.Reports.ReportMes1.ClassKey)
        Dim page = Shown(report, "ReportMes1")
        Dim data = page.GetType.GetField("pData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(page)
        page.OnDoJob()
        data.CsvX = Nothing
        cmc.Modes.CNC.MeasuringAccelerationMaximum = 500
        page.OnDoJob()
        Assert.NotNull(data.CsvX)
        report.Hide()
    End Sub

    ' The wizard's motor selection offers only the motors with an axis of the page's axis types.
    <Fact>
    Public Sub MotorSelectionOffersOnlyMotorsWithAnAxisOfThePagesTypes()
        Dim cmc = host.Running(Of Cmc)()
        Dim sel = MotorSelection()
        cmc.Motors(CmcMotors.Z).Axes(0).Type = CmcAxisType.PositionLoop Or CmcAxisType.CurrentLoop
        Try
            sel.VisibleAxisTypes = CmcAxisType.CurrentLoop
            Assert.Equal(CmcMotors.Z, sel.SelectedAxis)
            sel.GoBack()
            Assert.Equal(CmcMotors.Z, sel.SelectedAxis)
        Finally
            cmc.Motors(CmcMotors.Z).Axes(0).Type = CmcAxisType.PositionLoop
            sel.VisibleAxisTypes = CmcAxisType.PositionLoop
            sel.GoFirst()
        End Try
    End Sub

    ' In combined mode, with the selection on a motor the groups skip (Y) and no motor to offer,
    ' the search for a motor ends and the selection stays.
    <Fact>
    Public Sub CombinedMotorSelectionWithNoMotorToOfferEnds()
        Dim sel = MotorSelection()
        sel.GoNext()
        sel.CombMainAxisNeeded = True
        Try
            Assert.True(Threading.Tasks.Task.Run(Sub() sel.VisibleAxisTypes = CmcAxisType.VelocityLoop).Wait(5000))
            Assert.Equal(CmcMotors.Y, sel.SelectedAxis)
        Finally
            sel.CombMainAxisNeeded = False
            sel.VisibleAxisTypes = CmcAxisType.PositionLoop
            sel.GoFirst()
        End Try
    End Sub

    ''' <summary>The controller-setup wizard's motor selection, on its first motor (X).</summary>
    Private Function MotorSelection() As Vallerix.Cmm.Support.Wizzard.WizzMotorSelection
        Dim wizard = host.Running(Of Vallerix.Cmm.Support.Wizzard.Wizzard)()
        wizard.Service_Tsmi.PerformClick()
        Dim sel = HostFixture.Find(Of Vallerix.Cmm.Support.Wizzard.WizzMotorSelection)(wizard, "wAxisSelection")
        sel.GoFirst()
        Return sel
    End Function

    ''' <summary>The page the report shows (late bound).</summary>
    Private Shared Function Shown(ByVal report As Form, ByVal type As String) As Object
        Return report.Controls.Find("wPanelContent", True)(0).Controls.Cast(Of Control).Single(Function(c) c.GetType.Name = type)
    End Function

    ' The job of the machine page, run while the report window is hidden (closed during an
    ' automatic run), still reads the limits from the controller.
    <Fact>
    Public Sub MachinePageJobReadsTheLimitsWhileTheReportIsHidden()
        host.Running(Of Cmc)().Modes.CNC.PositioningVelocityMaximum = 120
        Dim report = host.Running(Of Vallerix.Cmm.Support.Reports.Report)()
        report.Service_Tsmi.PerformClick()
        HostFixture.Find(Of CheckBox)(report, "cbAutomatic").Checked = False
        report.SetContent(Vallerix.Cmm.Support.Reports.ReportMachine.ClassKey)
        Dim page = report.Controls.Find("wPanelContent", True)(0).Controls(0)
        report.Hide()
        DirectCast(page, Vallerix.Cmm.Support.Reports.ReportMachine).OnDoJob()
        Assert.Contains("MaxPosVel: 120" & vbCrLf, HostFixture.Find(Of Label)(page, "ldata").Text)
    End Sub
End Class
