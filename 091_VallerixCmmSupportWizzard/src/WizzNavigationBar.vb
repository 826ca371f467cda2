Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Driver.Devices

''' <summary>
''' The wizard's bottom bar: Back, Next (Finish on the last page) and Close, and the controller mode
''' buttons a page asks for (ModeControls) with the controller's current mode.
''' </summary>
Public Class WizzNavigationBar
    Inherits UserControl

    Public Event GoBack()
    Public Event GoNext()
    Public Event CloseClick()

    ''' <summary>
    ''' Back, Next and Close only raise GoBack, GoNext and CloseClick; whoever handles these events
    ''' does the actual navigation.
    ''' </summary>
    Public WithEvents cmdBack As New Button With {.Text = "< Back", .Dock = DockStyle.Right, .Width = 80}
    Public WithEvents cmdNext As New Button With {.Text = "Next >", .Dock = DockStyle.Right, .Width = 80}
    Public WithEvents cmdClose As New Button With {.Text = "Close", .Dock = DockStyle.Right, .Width = 80}
    ''' <summary>
    ''' The three mode controls start hidden; only ModeControlsNeeded makes them visible.
    ''' </summary>
    Private WithEvents cmdJoystick As New Button With {.Text = "Joystick", .Dock = DockStyle.Left, .Width = 70, .Visible = False}
    Private WithEvents cbOverride As New CheckBox With {.Text = "Override", .Dock = DockStyle.Left, .Width = 75, .Visible = False}
    Private WithEvents cmdHome As New Button With {.Text = "Home", .Dock = DockStyle.Left, .Width = 70, .Visible = False}
    Private ReadOnly lMode As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Private _modeControls As ModeControls
    Private _finish As Boolean

    Public Sub New()
        Padding = New Padding(6)
        ' Docking is laid out from the last control in the collection to the first, so lMode,
        ' added first, fills only the space left between Joystick, Override and Home on the left
        ' and Back, Next and Close on the right.
        Controls.AddRange(New Control() {lMode, cmdHome, cbOverride, cmdJoystick, cmdBack, cmdNext, cmdClose})
    End Sub

    ''' <summary>
    ''' The service is looked up on each access rather than cached; Dispatch_Thread treats a Nothing
    ''' result as no controller.
    ''' </summary>
    Private Shared ReadOnly Property TalkCmc() As Cmc
        Get
            Return CType(Vallerix.Services.Service.Service_GetRunningService(GetType(Cmc)), Cmc)
        End Get
    End Property

    Public Property Finish() As Boolean
        Get
            Return _finish
        End Get
        Set(ByVal value As Boolean)
            _finish = value
            ' Only the caption changes; Finish still raises GoNext, so a handler tells the two
            ' apart by reading Finish.
            cmdNext.Text = If(value, "Finish", "Next >")
        End Set
    End Property

    Public Property ModeControlsNeeded() As ModeControls
        Get
            Return _modeControls
        End Get
        Set(ByVal value As ModeControls)
            _modeControls = value
            ' ModeControls is tested bit by bit: Joystick Or Home shows those two and hides
            ' Override, and any value other than None also shows the mode label.
            cmdJoystick.Visible = (value And ModeControls.Joystick) <> 0
            cbOverride.Visible = (value And ModeControls.Override) <> 0
            cmdHome.Visible = (value And ModeControls.Home) <> 0
            lMode.Visible = value <> ModeControls.None
        End Set
    End Property

    ''' <summary>
    ''' Shows the controller's mode while mode controls are shown.
    ''' </summary>
    Public Sub Dispatch_Thread()
        ' With no mode controls or no controller the label keeps whatever text it had.
        If _modeControls <> ModeControls.None AndAlso TalkCmc IsNot Nothing Then
            Dim mode As CmcModes = TalkCmc.Mode
            lMode.Text = "Mode: " & TalkCmc.GetModeName(mode)
        End If
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        RaiseEvent GoBack()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        RaiseEvent GoNext()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        RaiseEvent CloseClick()
    End Sub

    Private Sub cmdJoystick_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdJoystick.Click
        ' The new mode reaches the label only on the next Dispatch_Thread call.
        TalkCmc.Mode = CmcModes.Joystick
    End Sub

    Private Sub cmdHome_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHome.Click
        TalkCmc.Mode = CmcModes.Home
    End Sub

    Private Sub cbOverride_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cbOverride.Click
        ' A CheckBox toggles Checked before raising Click, so the state sent to the controller is
        ' the one the user just chose.
        TalkCmc.Override = cbOverride.Checked
    End Sub
End Class
