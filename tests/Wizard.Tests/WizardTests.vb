Imports Vallerix.Services
Imports Vallerix.Cmm.Driver.Devices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The support application's host with its plug-ins on the OffLine controller, as its start joins
''' them.
''' </summary>
Public Class HostFixture
    Implements IDisposable
    Public ReadOnly Form As New Vallerix.Cmm.Support.MainForm

    Public Sub New()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Function Running(Of T)() As T
        Return CType(Service.Service_GetRunningService(GetType(T)), T)
    End Function

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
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

    ''' <summary>The page the report shows (late bound).</summary>
    Private Shared Function Shown(ByVal report As Form, ByVal type As String) As Object
        Return report.Controls.Find("wPanelContent", True)(0).Controls.Cast(Of Control).Single(Function(c) c.GetType.Name = type)
    End Function
End Class
