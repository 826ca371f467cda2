' Builds the Axes Status tool window as a service UI and wires it to the user settings. The
' constructor loads PRODUCT_NAME from the INI file, then sets up the toolbar button, the menu item
' and the settings menu item. On Load it subscribes to settings changes, restores the saved
' location and builds the three number format strings. Each later settings change rebuilds those
' formats. Only a close not started by the user unsubscribes and saves the location.
Imports System.ComponentModel
Imports Vallerix.Cmm.Driver.Axes
Imports Vallerix.Cmm.Support.Wizzard
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer


Partial Public Class ToolBoxAxesStatus
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    Public Shared source As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    Public Shared baseId As Integer = 60000


    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call GetConfigData()

        ' ToolStripButton
        '   Der Image und ImageTransparentColor Eintrag wird vom ToolStripManager verwendet, 
        '   falls das Tool als ToolBar Element erzeugt und in einer Savevorlage abgelegt wurde (Infos: siehe Msdn)
        Me.tsb.Image = My.Resources.AxesStatus
        Me.tsb.ImageTransparentColor = Color.Silver
        Me.tsb.Name = "tsbAxesPosition"
        Me.tsb.Size = New System.Drawing.Size(23, 22)
        Me.tsb.ToolTipText = Me.Service_Name


        'tsmi
        Me.tsmi.Image = My.Resources.AxesStatus
        Me.tsmi.ImageTransparentColor = Color.Silver
        Me.tsmi.Name = "tsmiAxesStatus"
        Me.tsmi.ShortcutKeyDisplayString = ""
        ' F9 opens the tool from the menu item, and ShortcutKeyDisplayString is left empty.
        Me.tsmi.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.tsmi.Size = New System.Drawing.Size(157, 22)
        Me.tsmi.Text = Me.Service_Name

        'tsmiSettings
        Me.tsmiSettings.Name = "tsmiSettingsAxesStatus"
        Me.tsmiSettings.Size = New System.Drawing.Size(150, 22)
        Me.tsmiSettings.Text = Me.Service_Name & " ..."
        ' The start button fills its container and shows only the plot image, with no text.
        tps.bStart.Dock = DockStyle.Fill
        tps.bStart.Text = ""
        tps.bStart.Image = My.Resources.Toolbox_Plot

        LabelApXn.Checked = True
    End Sub
    ''' <summary>
    ''' Reads every key of the given section from the INI file in the application folder and keeps
    ''' only PRODUCT_NAME. Other keys are ignored, and if the key appears twice the last value wins.
    ''' </summary>
    Public Sub GetConfigData()
        Dim ValuesINI() As Vallerix.Cmm.Support.Toolbox.LEDs.LEDsSettings.INIDatas
        Dim datei As String
        Dim i As Integer


        Dim Section As String = "Vallerix.Cmm.Support"
        Dim File As String = My.Application.Info.DirectoryPath & "\Vallerix.Cmm.Support.Config.ini"
        Call Vallerix.Cmm.Support.Toolbox.LEDs.LEDsSettings.GetIniValues(ValuesINI, Section, File, datei)
        For i = 0 To UBound(ValuesINI)
            Select Case ValuesINI(i).Name
                Case "PRODUCT_NAME" : PRODUCT_NAME = ValuesINI(i).Value
            End Select
        Next
    End Sub
    Private Sub ToolBoxViewAxes_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        ' The handler is added on every Load but removed only in the non-user branch of
        ' FormClosing. This keeps it attached while the window is merely hidden.
        AddHandler ServiceSettings.Default.PropertyChanged, AddressOf ToolBoxViewAxesSettings_PropertyChanged
        Me.Location = ServiceSettings.Default.ToolBoxAxesStatusLocation
        Me.Text = Me.Service_Name


        Dim Prod As String = PRODUCT_NAME
        ' With PositionDecimalPlaces = 3 the format is "#0.000", so 12.3456 shows as "12.346". A
        ' negative setting is clamped to 0, which gives "#0.", a format with no decimal digits.
        formatPosition = "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.PositionDecimalPlaces))
        formatVelocity = "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.VelocityDecimalPlaces))
        formatFollowingError = "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.FollowingErrorDecimalPlaces))
    End Sub

    Private Sub ToolBoxViewAxes_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' A user close is cancelled and the form is hidden, so the same instance and its state
        ' return when it is shown again.
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        Else
            RemoveHandler ServiceSettings.Default.PropertyChanged, AddressOf ToolBoxViewAxesSettings_PropertyChanged
            ServiceSettings.Default.ToolBoxAxesStatusLocation = Me.Location
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all three formats whichever property changed. The decimal places then apply without
    ''' reopening the window.
    ''' </summary>
    Private Sub ToolBoxViewAxesSettings_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' Update formats immediately in case decimal places settings changed
        formatPosition = "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.PositionDecimalPlaces))
        formatVelocity = "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.VelocityDecimalPlaces))
        formatFollowingError = "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.FollowingErrorDecimalPlaces))
    End Sub

    Protected Overrides Sub Service_TsmiSettingsOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Dlg As ToolBoxPropertyViewer
        ' Gets the running property viewer instance, shows it and restores it if minimized, then
        ' points it at the shared settings object.
        Dlg = Service_GetRunningService(GetType(ToolBoxPropertyViewer))
        Dlg.Show()
        If Dlg.WindowState = FormWindowState.Minimized Then Dlg.WindowState = FormWindowState.Normal

        Dlg.SelectedObject = ServiceSettings.Default

    End Sub

    Public ReadOnly Overrides Property Service_Name() As String
        Get
            Return "Axes Status"
        End Get
    End Property

    Private dis_name As String = "Axes.Status"

    ''' <summary>
    ''' Both delegate fields are bound once to this instance's state handlers when the object is
    ''' created.
    ''' </summary>
    Private _tps_StateChangingDelegate As New tps_StateChangingDelegate(AddressOf tps_StateChanging)
    Private _tps_StateChangedDelegate As New tps_StateChangedDelegate(AddressOf tps_StateChanged)

End Class
