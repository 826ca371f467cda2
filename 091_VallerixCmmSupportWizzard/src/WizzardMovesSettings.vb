' Defines a wizard page for editing move settings, built on WizzContent and split into a partial
' class whose shown part holds the designer's control fields, the page's identity and its
' disposal. The constructor calls InitializeComponent before anything else uses the controls. The
' controls are grouped by motion context: milling, joystick and rotary joystick, CNC and rotary
' CNC, two AV CNC joystick sets, and PHS. Key and Title give the wizard a numeric identifier and a
' caption for the page. Two private Boolean flags hold page state, and Dispose releases the
' designer's component container before handing off to the base class.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WizzardMovesSettings
    Inherits WizzContent

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Tooltip provider for the page. A ToolTip is a component rather than a control, so it is the
    ''' kind of object the components container exists to dispose.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Groups the milling feed controls: acceleration, velocity factor, acceleration time, spindle
    ''' factor and the lookahead checkbox.
    ''' </summary>
    Friend WithEvents gbMilling As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    ''' <summary>
    ''' These numeric inputs use the project's own NumericUpDown type from
    ''' Vallerix.Cmm.Support.Forms rather than the standard WinForms control.
    ''' </summary>
    Friend WithEvents nudMillAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudMillVelFactor As Vallerix.Cmm.Support.Forms.NumericUpDown
    ''' <summary>
    ''' Rotary-axis joystick group, holding fast and slow velocity and fast acceleration fields with
    ''' an R suffix.
    ''' </summary>
    Friend WithEvents gbRotaryJoystick As System.Windows.Forms.GroupBox
    Friend WithEvents txtFastAccR As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtSlowVelR As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtFastVelR As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    ''' <summary>
    ''' Linear joystick group, holding fast, slow and back velocity and acceleration pairs.
    ''' </summary>
    Friend WithEvents gbJoystick As System.Windows.Forms.GroupBox
    Friend WithEvents txtBackAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtBackVel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtSlowAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtFastAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtSlowVel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtFastVel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    ''' <summary>
    ''' Visual Basic names ignore case, so inside this class an unqualified Label would resolve to
    ''' this field rather than the control type, which is why the declarations spell out
    ''' System.Windows.Forms.Label.
    ''' </summary>
    Friend WithEvents label As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    ''' <summary>
    ''' CNC motion group, covering positioning and measuring velocity and acceleration, back moves,
    ''' stop depths, stop time and the Esacc, Usacc and Ed values.
    ''' </summary>
    Friend WithEvents gbCNC As System.Windows.Forms.GroupBox
    Friend WithEvents nudEsacc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lEsacc As System.Windows.Forms.Label
    Friend WithEvents nudUsacc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lUsacc As System.Windows.Forms.Label
    Friend WithEvents nudStopDepthAP As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudStopDepthTT As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents nudStopTime As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtBackAccCnc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtBackVelCnc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents nudEd As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lEd As System.Windows.Forms.Label
    Friend WithEvents txtMesAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtMesVel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtPosAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtPosVel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lMesAcc As System.Windows.Forms.Label
    Friend WithEvents lMesVel As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Rotary CNC group, holding clamp open and close delays, the inverted clamp output checkbox
    ''' and rotary positioning velocity and acceleration.
    ''' </summary>
    Friend WithEvents gbRotaryCNC As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbClampOutputLogicInverted As System.Windows.Forms.CheckBox
    Friend WithEvents nudClampCloseDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudClampOpenDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lClampCloseDelay As System.Windows.Forms.Label
    Friend WithEvents lClampOpenDelay As System.Windows.Forms.Label
    Friend WithEvents txtPosAccR As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtPosVelR As Vallerix.Cmm.Support.Forms.NumericUpDown
    ''' <summary>
    ''' The M11 and M12 groups declare the same four fields (joystick and positioning velocity and
    ''' acceleration), told apart only by the suffix.
    ''' </summary>
    Friend WithEvents gbAVCNCJoyM11 As System.Windows.Forms.GroupBox
    Friend WithEvents nudAVJoyAccM11 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudAVJoyVelM11 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudAVPosAccM11 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudAVPosVelM11 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents nudEmergMaxZ As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents gbAVCNCJoyM12 As System.Windows.Forms.GroupBox
    Friend WithEvents nudAVJoyAccM12 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudAVJoyVelM12 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudAVPosAccM12 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudAVPosVelM12 As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    ''' <summary>
    ''' PHS group, covering slow and fast joystick velocity, positioning velocity and acceleration,
    ''' and the collision protection combo box.
    ''' </summary>
    Friend WithEvents gbPHSCNCJoy As System.Windows.Forms.GroupBox
    Friend WithEvents nudPHSJoyVelSlow As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudPHSJoyVelFast As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudPHSPosAcc As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudPHSPosVel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents cbPHSCollisionProtection As System.Windows.Forms.ComboBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents nudTrajectoryFilter As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lblTrajectoryFilter As System.Windows.Forms.Label
    Friend WithEvents lSpindleFactor As System.Windows.Forms.Label
    Friend WithEvents nudSpindleFactor As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents nudMillAccTime As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lMillAccTime As System.Windows.Forms.Label
    Friend WithEvents cbMillingLookahead As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Tab control whose pages split the rotary and milling settings.
    ''' </summary>
    Friend WithEvents tabControlMoveSettings As System.Windows.Forms.TabControl
    Friend WithEvents TabPageRotary As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMilling As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Shared and public, so one value serves every instance and can be read without creating the
    ''' page. It is declared as a field, not a constant, so other code is able to reassign it.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_MOVE_SETTINGS

    Public Overrides ReadOnly Property Key() As Integer
        Get
            ' The WizzardKeys enum value widens to Integer here, which lets the base class compare
            ' keys without knowing this enum.
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            ' A fixed literal, so the caption does not change with page state.
            Return "Move Settings"
        End Get
    End Property

#Region "Vars"
    ''' <summary>
    ''' Left at False until code assigns it, since that is the default for a Boolean field.
    ''' </summary>
    Private clampEnabled As Boolean
    Private restartForced As Boolean
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class is disposed even if disposing the components
        ' throws.
        Try
            ' The components container is only touched on the disposing path. A finalizer call
            ' passes False, and managed objects must not be touched then. The Nothing check covers
            ' a page with no container-owned components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Always runs, so the base UserControl releases its own resources and window handle.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
