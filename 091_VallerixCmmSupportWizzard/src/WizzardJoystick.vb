' Shows live joystick state read through TalkCmc and lets the user edit joystick gains, window,
' velocity override limits, axis assignments, the M603 setting and, where configured, an R clamp.
' Load first runs Init once to build the gauge array and the -4..4 assignment lists, then fills
' the controls from the controller, and only then attaches the combo and checkbox handlers, so the
' initial fill is not written back. OnDispatch_Thread refreshes the display from the controller.
' OnIsVisible decides whether the clamp button appears. Unload forces the M603 checkbox on before
' detaching the handlers.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports Vallerix.Diagnostics
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.BrileLin.Driver.Devices

Partial Friend Class WizzardJoystick
    Inherits WizzContent

    ''' <summary>
    ''' Indexes 0..4 after Init; 1..4 show the X, Y, Z and R axis values, and an assignment of
    ''' magnitude n colors gauge(n), so 0 is used only by a zero assignment.
    ''' </summary>
    Private gauge() As Colorful
    ''' <summary>
    ''' Set by Init so that the gauge array and combo items are built once, even when Load runs many
    ''' times.
    ''' </summary>
    Private initDone As Boolean
    ''' <summary>
    ''' True only when OnIsVisible found both P360 and P357 equal to "1"; it gates the clamp refresh
    ''' in OnDispatch_Thread.
    ''' </summary>
    Private clampEnabled As Boolean

    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_JOYSTICK

    Public Overrides ReadOnly Property IsMotorSelectionNeeded As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "Joystick"
        End Get
    End Property

    Public Overrides ReadOnly Property IsModeControlsNeeded As ModeControls
        Get
            Return ModeControls.Joystick ' 083 has no ACTPOS_OR_COORDS control
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()
        Dim val As Double

        ' Option Strict Off lets these values be assigned to Text without explicit conversion.
        txtDefX.Text = TalkCmc.Modes.Joystick.JoystickDeflectionX 'need only be refreshed when a joystick motion monitor is running!
        txtDefY.Text = TalkCmc.Modes.Joystick.JoystickDeflectionY
        txtDefZ.Text = TalkCmc.Modes.Joystick.JoystickDeflectionZ
        txtDefR.Text = TalkCmc.Modes.Joystick.JoystickDeflectionR

        ' Below this firmware value the SmartPad controls are hidden instead of updated; at or
        ' above it, the key value comes from M2702 and the controls are enabled only when P120
        ' reads exactly 1.
        If swver >= 31.3699 Then
            txtKey_SmartPad.Value = TalkCmc.Controller.SendQueryInt("M2702")
            Dim smartPadConnected As Integer = TalkCmc.Controller.SendQueryInt("P120")
            If smartPadConnected = 1 Then
                txtKey_SmartPad.Enabled = True
                lblSmartPadCon.Enabled = True
            Else
                txtKey_SmartPad.Enabled = False
                lblSmartPadCon.Enabled = False
            End If
        Else
            txtKey_SmartPad.Visible = False
            lblSmartPadCon.Visible = False
        End If

        ' The checkbox is inverted against M603: 0 shows checked and any other value shows
        ' unchecked, the same mapping chkSoftware_CheckStateChanged sends back.
        val = TalkCmc.Controller.SendQuery("M603") 'keys by flip flops? 
        chkSoftware.CheckState = IIf(val = 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)

        ' Handlers are attached here, so if the read state differs from the box,
        ' cbVelOverride_CheckStateChanged fires and writes the read value back.
        cbVelOverride.Checked = TalkCmc.Modes.Joystick.VelOverride 'read from process

        ' Axis values are scaled by 100 for the gauges, e.g. 0.25 becomes 25.
        val = TalkCmc.Modes.Joystick.JoystickAxesX
        gauge(1).Value = val * 100
        val = TalkCmc.Modes.Joystick.JoystickAxesY
        gauge(2).Value = val * 100
        val = TalkCmc.Modes.Joystick.JoystickAxesZ
        gauge(3).Value = val * 100
        val = TalkCmc.Modes.Joystick.JoystickAxesR
        gauge(4).Value = val * 100

        ' The box is checked while the clamp is open, and its caption offers the opposite action.
        ' A nonzero M949 replaces the caption with the pending text.
        If clampEnabled = True Then
            If TalkCmc.Options.Rotary.RotClampOpen = True Then  'read from process 
                cbRbrake.Checked = True
                cbRbrake.Text = "R Clamp Close"
            Else
                cbRbrake.Checked = False
                cbRbrake.Text = "R Clamp Open"
            End If
            If TalkCmc.Controller.SendQuery("M949") <> 0 Then
                cbRbrake.Text = "R Clamp ..."
            End If
        End If

    End Sub

    Public Overrides Function OnIsVisible(variables As Dictionary(Of String, String)) As Boolean
        'look for external r clamping  
        Dim keyP360 As String = "P360"
        Dim keyP357 As String = "P357"
        Dim valueP360 As String = "1"
        Dim valueP357 As String = "1"
        ' Reset first so that a missing key, or any value other than the string "1", leaves the
        ' clamp disabled and its button hidden.
        clampEnabled = False
        If variables.ContainsKey(keyP360) = True AndAlso variables(keyP360) = valueP360 Then
            If variables.ContainsKey(keyP357) = True AndAlso variables(keyP357) = valueP357 Then
                clampEnabled = True
            End If
        End If
        cbRbrake.Visible = clampEnabled

        ' The page is always shown; this call only configures the clamp button.
        Return True

    End Function

    ''' <summary>
    ''' Item index 0..8 maps to assignment -4..4, so the label and gauge at Abs(index - 4) are
    ''' recolored, e.g. index 2 gives assignment -2 and colors gauge(2). Colors set by earlier
    ''' selections are not reset.
    ''' </summary>
    Private Sub cmbX_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        lbla(System.Math.Abs(cmbX.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
        gauge(System.Math.Abs(cmbX.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H80000012)

        TalkCmc.Modes.Joystick.XAssingnment = cmbX.SelectedIndex - 4
    End Sub
    Private Sub cmbY_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        lbla(System.Math.Abs(cmbY.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H40)
        gauge(System.Math.Abs(cmbY.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H40)

        TalkCmc.Modes.Joystick.YAssingnment = cmbY.SelectedIndex - 4
    End Sub

    Private Sub cmbZ_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        lbla(System.Math.Abs(cmbZ.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H400000)
        gauge(System.Math.Abs(cmbZ.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H400000)

        TalkCmc.Modes.Joystick.ZAssingnment = cmbZ.SelectedIndex - 4
    End Sub
    Private Sub cmbR_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        lbla(System.Math.Abs(cmbR.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H4000)
        gauge(System.Math.Abs(cmbR.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H4000)

        TalkCmc.Modes.Joystick.RAssingnment = cmbR.SelectedIndex - 4
    End Sub

    Private Sub chkSoftware_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Checked sends M603=0 and unchecked sends M603=1.
        TalkCmc.Controller.Send("M603=" & IIf(chkSoftware.Checked, 0, 1)) 'keys by flip flops? 
    End Sub
    Private Sub cbVelOverride_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        TalkCmc.Modes.Joystick.VelOverride = cbVelOverride.Checked
    End Sub

    ''' <summary>
    ''' Must run before anything indexes gauge, since ReDim gauge(4) creates the five slots that the
    ''' five design-time gauges fill.
    ''' </summary>
    Private Sub Init()
        ReDim gauge(4)
        gauge(0) = _gauge_0
        gauge(1) = _gauge_1
        gauge(2) = _gauge_2
        gauge(3) = _gauge_3
        gauge(4) = _gauge_4

        ' Inserting at cnt + 4 gives items "-4" to "4" at indexes 0 to 8, which is the offset the
        ' assignment code adds and subtracts.
        For cnt As Short = -4 To 4
            cmbX.Items.Insert(cnt + 4, CStr(cnt))
            cmbY.Items.Insert(cnt + 4, CStr(cnt))
            cmbZ.Items.Insert(cnt + 4, CStr(cnt))
            cmbR.Items.Insert(cnt + 4, CStr(cnt))
        Next cnt

        initDone = True
    End Sub

    ''' <summary>
    ''' These ValueChanged handlers are bound with Handles, not AddHandlers, so they stay attached
    ''' while Load assigns their controls.
    ''' </summary>
    Private Sub txtadGain_ValueChanged(sender As System.Object, e As System.EventArgs) Handles txtadGain.ValueChanged
        TalkCmc.Modes.Joystick.ADGain = Convert.ToDouble(txtadGain.Value)

    End Sub

    Private Sub txtAdGainZ_ValueChanged(sender As Object, e As System.EventArgs) Handles txtAdGainZ.ValueChanged
        TalkCmc.Controller.SendAssignment("P598", Convert.ToDouble(txtAdGainZ.Value))
    End Sub

    Private Sub txtWindow_ValueChanged(sender As Object, e As System.EventArgs) Handles txtWindow.ValueChanged
        TalkCmc.Modes.Joystick.Window = Convert.ToDouble(txtWindow.Value)
    End Sub

    ''' <summary>
    ''' Only the combo and checkbox handlers are attached here, so Load can set their values without
    ''' sending anything to the controller.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler cmbX.SelectedIndexChanged, AddressOf Me.cmbX_SelectedIndexChanged
        AddHandler cmbY.SelectedIndexChanged, AddressOf Me.cmbY_SelectedIndexChanged
        AddHandler cmbZ.SelectedIndexChanged, AddressOf Me.cmbZ_SelectedIndexChanged
        AddHandler cmbR.SelectedIndexChanged, AddressOf Me.cmbR_SelectedIndexChanged
        AddHandler chkSoftware.CheckStateChanged, AddressOf Me.chkSoftware_CheckStateChanged
        AddHandler cbVelOverride.CheckStateChanged, AddressOf Me.cbVelOverride_CheckStateChanged
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler cmbX.SelectedIndexChanged, AddressOf Me.cmbX_SelectedIndexChanged
        RemoveHandler cmbY.SelectedIndexChanged, AddressOf Me.cmbY_SelectedIndexChanged
        RemoveHandler cmbZ.SelectedIndexChanged, AddressOf Me.cmbZ_SelectedIndexChanged
        RemoveHandler cmbR.SelectedIndexChanged, AddressOf Me.cmbR_SelectedIndexChanged
        RemoveHandler chkSoftware.CheckStateChanged, AddressOf Me.chkSoftware_CheckStateChanged
        RemoveHandler cbVelOverride.CheckStateChanged, AddressOf Me.cbVelOverride_CheckStateChanged
    End Sub

    Public Overrides Sub Unload(closing As Boolean)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Runs while the handlers are still attached, so unchecking-to-checked sends M603=0 before
        ' RemoveHandlers detaches them.
        If chkSoftware.Checked = False Then chkSoftware.Checked = True
        RemoveHandlers()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Public Overrides Sub Load()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Init is skipped on later loads because the combo items and gauge array already exist.
        If initDone = False Then Init()
        txtadGain.Value = TalkCmc.Modes.Joystick.ADGain
        txtAdGainZ.Value = TalkCmc.Controller.SendQuery("P598")
        txtWindow.Value = TalkCmc.Modes.Joystick.Window
        txtMaxAD.Value = TalkCmc.Modes.Joystick.MaxVelOverride
        txtMinAD.Value = TalkCmc.Modes.Joystick.MinVelOverride

        ' Adds the 4 offset, so a stored assignment of -4 selects item 0 and 4 selects item 8.
        cmbX.SelectedIndex = TalkCmc.Modes.Joystick.XAssingnment + 4
        cmbY.SelectedIndex = TalkCmc.Modes.Joystick.YAssingnment + 4
        cmbZ.SelectedIndex = TalkCmc.Modes.Joystick.ZAssingnment + 4
        cmbR.SelectedIndex = TalkCmc.Modes.Joystick.RAssingnment + 4

        ' Repeats the coloring of the SelectedIndexChanged handlers, which are not attached yet
        ' and did not run for the selections above.
        lbla(System.Math.Abs(cmbX.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H80000012)
        gauge(System.Math.Abs(cmbX.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H80000012)
        lbla(System.Math.Abs(cmbY.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H40)
        gauge(System.Math.Abs(cmbY.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H40)
        lbla(System.Math.Abs(cmbZ.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H400000)
        gauge(System.Math.Abs(cmbZ.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H400000)
        lbla(System.Math.Abs(cmbR.SelectedIndex - 4)).ForeColor = System.Drawing.ColorTranslator.FromOle(&H4000)
        gauge(System.Math.Abs(cmbR.SelectedIndex - 4)).Color = System.Drawing.ColorTranslator.FromOle(&H4000)

        chkSoftware.CheckState = IIf(TalkCmc.Controller.SendQuery("M603") = 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
        cbVelOverride.Checked = TalkCmc.Modes.Joystick.VelOverride

        ' Attached last so that none of the assignments above are echoed back to the controller.
        AddHandlers()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets the mode that reverses the current clamp state. The caption shows a pending state until
    ''' OnDispatch_Thread reads the new state.
    ''' </summary>
    Private Sub cbRbrake_Click(sender As Object, e As System.EventArgs) Handles cbRbrake.Click
        If TalkCmc.Options.Rotary.RotClampOpen = True Then
            TalkCmc.Mode = CmcModes.RotaryBrakeClose
        Else
            TalkCmc.Mode = CmcModes.RotaryBrakeOpen
        End If
        cbRbrake.Text = "R Clamp ..."
    End Sub

    ''' <summary>
    ''' Writes each change straight to the joystick mode; Load fills this control from
    ''' MaxVelOverride.
    ''' </summary>
    Private Sub txtMaxAD_ValueChanged(sender As Object, e As EventArgs) Handles txtMaxAD.ValueChanged
        TalkCmc.Modes.Joystick.MaxVelOverride = Convert.ToDouble(txtMaxAD.Value)
    End Sub

    Private Sub txtMinAD_ValueChanged(sender As Object, e As EventArgs) Handles txtMinAD.ValueChanged
        TalkCmc.Modes.Joystick.MinVelOverride = Convert.ToDouble(txtMinAD.Value)
    End Sub
End Class
