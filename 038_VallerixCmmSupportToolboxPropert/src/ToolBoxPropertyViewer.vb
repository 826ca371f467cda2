' A service-hosted tool window that shows a property grid for whatever object is assigned to
' SelectedObject. Load restores the saved location, size and window state from
' ServiceSettings.Default, then creates the grid. The move and resize handlers track the bounds
' while the window is Normal. A close started by the user only hides the window, and any other
' close writes those bounds back to the settings.
Imports Vallerix.Cmm.Support.Services

Public Class ToolBoxPropertyViewer
    Inherits ServiceUI


    ''' <summary>
    ''' Created in the Load handler, not the constructor, so SelectedObject works only after the
    ''' form has loaded.
    ''' </summary>
    Private propertyGrid As Forms.PropertyGridLocalized

    Public Property SelectedObject As Object
        Get
            Return propertyGrid.SelectedObject
        End Get
        Set(value As Object)
            propertyGrid.SelectedObject = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()

        tsb.Visible = False
        tsmi.Visible = False
        tsmiSettings.Visible = False


    End Sub
    'services personnalisation Window
    Private Sub ToolBoxPropertyViewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Window state is applied after location and size, so a maximized window still has normal
        ' bounds to return to.
        Me.Location = ServiceSettings.Default.ToolBoxPropertyViewerLocation
        Me.Size = ServiceSettings.Default.ToolBoxPropertyViewerSize
        Me.WindowState = ServiceSettings.Default.ToolBoxPropertyViewerWindowState

        Me.Text = Service_Name
        propertyGrid = New Forms.PropertyGridLocalized
        propertyGrid.Dock = DockStyle.Fill
        Me.Controls.Add(propertyGrid)
    End Sub
    ''' <summary>
    ''' Bounds last seen in Normal state, kept apart so that a maximized or minimized window never
    ''' saves its current size or position.
    ''' </summary>
    Private pToolBoxPropertyViewerLocation As Point
    Private pToolBoxPropertyViewerSize As Size
    Private Sub ToolBoxPropertyViewer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling and hiding keeps this instance and its grid alive for reuse.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        Else
            ServiceSettings.Default.ToolBoxPropertyViewerWindowState = Me.WindowState
            ServiceSettings.Default.ToolBoxPropertyViewerSize = pToolBoxPropertyViewerSize
            ServiceSettings.Default.ToolBoxPropertyViewerLocation = pToolBoxPropertyViewerLocation
        End If
    End Sub

    Private Sub ToolBoxPropertyViewer_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ' Ignoring moves while minimized or maximized keeps the restorable position.
        If Me.WindowState = FormWindowState.Normal Then
            pToolBoxPropertyViewerLocation = Me.Location
        End If
    End Sub

    Private Sub ToolBoxPropertyViewer_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Normal Then
            pToolBoxPropertyViewerSize = Me.Size
        End If
    End Sub

    Public Overrides ReadOnly Property Service_Name As String
        Get
            Return "Settings Viewer"
        End Get
    End Property

    Public Overrides ReadOnly Property Service_DispatchThreadTime As Long
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority As Integer
        Get
            Return 1000
        End Get
    End Property

    Public Overrides Sub Service_OnTimerEnabled(ByRef value As Boolean)
        value = False 'permet de stopper Service_OnTimer
    End Sub

    Public Overrides ReadOnly Property Service_Settings As Configuration.ApplicationSettingsBase
        Get
            ' The same settings object that holds this window's persisted bounds.
            Return ServiceSettings.Default
        End Get
    End Property


End Class
