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
    Public Sub WizardShowsHomePageReadsAndWritesTheController()
        Dim wizard = host.Running(Of Vallerix.Cmm.Support.Wizzard.Wizzard)()
        Dim cmc = host.Running(Of Cmc)()
        Assert.NotNull(wizard)
        cmc.Controller.SendAssignment("P284", 123)
        wizard.Service_Tsmi.PerformClick()
        Assert.True(wizard.Visible)
        wizard.SetContent(Vallerix.Cmm.Support.Wizzard.Wizzard.WizzardKeys.WIZZKEY_HOME_SETTINGS)
        Assert.Contains("Home Settings", wizard.Text)
        Dim acc = HostFixture.Find(Of NumericUpDown)(wizard, "txtAcc")
        Assert.Equal(123D, acc.Value)
        acc.Value = 77
        Assert.Equal(77.0, cmc.Controller.SendQuery("P284"))
    End Sub
End Class
