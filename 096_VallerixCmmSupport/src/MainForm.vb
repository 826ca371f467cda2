Imports System.Configuration
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Services

''' <summary>
''' The support application's main window: the MDI parent of the ServiceUI plug-ins. It starts the
''' driver services, creates the plug-ins, shows their toolbar buttons and menu items, ticks their
''' dispatch thread and unloads every service on exit.
''' </summary>
Public Class MainForm
    Inherits Form

    Private ReadOnly menu As New MenuStrip
    Private ReadOnly tsmiTools As New ToolStripMenuItem("&Tools")
    Private ReadOnly tsmiSettings As New ToolStripMenuItem("&Settings")
    Private WithEvents tsmiAdvancedUser As New ToolStripMenuItem("&Advanced user") With {.CheckOnClick = True}
    Private ReadOnly toolBar As New ToolStrip
    Private WithEvents dispatchTimer As New Timer With {.Interval = 50}
    Private WithEvents cmc As Vallerix.Cmm.Driver.Devices.Cmc
    Private ReadOnly configs As New Dictionary(Of String, String)

    ''' <summary>
    ''' The driver services' settings (controller, probe head, hand terminal) as each service
    ''' writes them on unload: one config element a service, named by its service name.
    ''' </summary>
    Public Shared ReadOnly ConfigsFile As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "configs.xml")

    Public Sub New()
        Text = "Vallerix CMM Support"
        IsMdiContainer = True
        Size = New Drawing.Size(1024, 768)
        tsmiSettings.DropDownItems.Add(tsmiAdvancedUser)
        menu.Items.AddRange(New ToolStripItem() {tsmiTools, tsmiSettings})
        Controls.Add(toolBar)
        Controls.Add(menu)
        MainMenuStrip = menu
    End Sub

    Private Shared ReadOnly Property RunningServices() As List(Of IService)
        Get
            Return New List(Of IService)(Service.RunningServices(Service.DefaultParentID).Values)
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If IO.File.Exists(ConfigsFile) Then
            For Each c As XElement In XElement.Load(ConfigsFile).Elements("config")
                configs(c.@name) = c.Elements().First().ToString()
            Next
        End If
        ' Driver services first (they take the parent id), then the plug-ins, which reach them
        ' through TalkCmc, TalkDG and CmcServer.
        Service.CreateServices(Service.DefaultParentID, configs)
        Dim controller = TryCast(Service.Service_GetRunningService(GetType(Controller)), Controller)
        Dim connection As String = ConfigurationManager.AppSettings("ControllerConnection")
        If controller IsNot Nothing AndAlso connection IsNot Nothing Then
            Dim settings = controller.Communication.CommunicationSetting
            settings.Connection.Type = CInt([Enum].Parse(GetType(Communication.Settings.ConnectionTypes), connection))
            ' The Ethernet link's address and port (the driver's default address is a fixed one).
            Dim address As String = ConfigurationManager.AppSettings("ControllerIP")
            If address IsNot Nothing Then settings.Connection.Ethernet.IP = address
            Dim port As String = ConfigurationManager.AppSettings("ControllerPort")
            If port IsNot Nothing Then settings.Connection.Ethernet.Port = CInt(port)
            controller.Communication.CommunicationSetting = settings
        End If
        ServiceUI.CreateServices()
        For Each s As ServiceUI In RunningServices.OfType(Of ServiceUI)()
            s.Service_MdiParent = Me
            toolBar.Items.Add(s.Service_Tsb)
            tsmiTools.DropDownItems.Add(s.Service_Tsmi)
            tsmiSettings.DropDownItems.Add(s.Service_TsmiSettings)
        Next
        For Each s As IService In RunningServices
            s.Service_TimerEnabled = True
        Next
        cmc = TryCast(Service.Service_GetRunningService(GetType(Vallerix.Cmm.Driver.Devices.Cmc)), Vallerix.Cmm.Driver.Devices.Cmc)
        If cmc IsNot Nothing Then
            Try
                cmc.Connect()
                ' The CMM server's session follows the controller's status (home, moves, touches)
                ' for the plug-ins that work through it.
                ServiceUI.CmcServer.i_StartSession()
            Catch ex As System.Exception
                Trace.TraceError("Controller connection failed: " & ex.Message)
            End Try
        End If
        dispatchTimer.Start()
    End Sub

    Private Sub dispatchTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dispatchTimer.Tick
        For Each s As IService In RunningServices
            Try
                s.Service_DispatchThread()
            Catch ex As System.Exception
                Trace.TraceError(s.Service_Name & ": " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The controller keeps the advanced-user flag; the plug-ins show or hide their advanced tools
    ''' when it changes.
    ''' </summary>
    Private Sub cmc_ControllerContextChanged(ByVal sender As Object, ByVal e As ControllerContextEventArgs) Handles cmc.ControllerContextChanged
        tsmiAdvancedUser.Checked = e.AdvancedUser
        For Each s As ServiceUI In RunningServices.OfType(Of ServiceUI)()
            s.Service_AdvancedUser(e.AdvancedUser)
        Next
    End Sub

    Private Sub tsmiAdvancedUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmiAdvancedUser.Click
        cmc.AdvancedUser = tsmiAdvancedUser.Checked
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        dispatchTimer.Stop()
        ' Ending the session disconnects the controller and the configured probe head and hand
        ' terminal that starting it connected.
        If cmc IsNot Nothing Then ServiceUI.CmcServer.i_EndSession()
        For Each s As IService In RunningServices
            s.Service_Unload(configs)
        Next
        Dim saved = <configs><%= From c In configs Where c.Value IsNot Nothing Select <config name=<%= c.Key %>><%= XElement.Parse(c.Value) %></config> %></configs>
        saved.Save(ConfigsFile)
        MyBase.OnFormClosed(e)
    End Sub

End Class

Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New MainForm)
    End Sub
End Module
