Imports System.ComponentModel
Imports Vallerix.Cmm.Support.Forms

Partial Class WizzardMovesSettings
    Inherits WizzContent

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbMilling = New System.Windows.Forms.GroupBox()
        Me.lSpindleFactor = New System.Windows.Forms.Label()
        Me.nudSpindleFactor = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudMillAccTime = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lMillAccTime = New System.Windows.Forms.Label()
        Me.cbMillingLookahead = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.nudMillAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudMillVelFactor = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.gbRotaryJoystick = New System.Windows.Forms.GroupBox()
        Me.txtFastAccR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtSlowVelR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtFastVelR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lMesVel = New System.Windows.Forms.Label()
        Me.lMesAcc = New System.Windows.Forms.Label()
        Me.txtPosVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtPosAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtMesVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtMesAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lEd = New System.Windows.Forms.Label()
        Me.nudEd = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtBackVelCnc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtBackAccCnc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudStopTime = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.nudStopDepthTT = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudStopDepthAP = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lUsacc = New System.Windows.Forms.Label()
        Me.nudUsacc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lEsacc = New System.Windows.Forms.Label()
        Me.nudEsacc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.gbCNC = New System.Windows.Forms.GroupBox()
        Me.nudEmergMaxZ = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.gbPHSCNCJoy = New System.Windows.Forms.GroupBox()
        Me.cbPHSCollisionProtection = New System.Windows.Forms.ComboBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.nudPHSJoyVelSlow = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPHSJoyVelFast = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPHSPosAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPHSPosVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.gbAVCNCJoyM12 = New System.Windows.Forms.GroupBox()
        Me.nudAVJoyAccM12 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAVJoyVelM12 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAVPosAccM12 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAVPosVelM12 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.gbAVCNCJoyM11 = New System.Windows.Forms.GroupBox()
        Me.nudAVJoyAccM11 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAVJoyVelM11 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAVPosAccM11 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudAVPosVelM11 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.label = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtFastVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtSlowVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtFastAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtSlowAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtBackVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtBackAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.gbJoystick = New System.Windows.Forms.GroupBox()
        Me.txtPosVelR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtPosAccR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lClampOpenDelay = New System.Windows.Forms.Label()
        Me.lClampCloseDelay = New System.Windows.Forms.Label()
        Me.nudClampOpenDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudClampCloseDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.cbClampOutputLogicInverted = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.gbRotaryCNC = New System.Windows.Forms.GroupBox()
        Me.lblTrajectoryFilter = New System.Windows.Forms.Label()
        Me.nudTrajectoryFilter = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.tabControlMoveSettings = New System.Windows.Forms.TabControl()
        Me.TabPageRotary = New System.Windows.Forms.TabPage()
        Me.TabPageMilling = New System.Windows.Forms.TabPage()
        Me.GroupBoxTitle.SuspendLayout()
        Me.gbMilling.SuspendLayout()
        CType(Me.nudSpindleFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMillAccTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMillAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMillVelFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRotaryJoystick.SuspendLayout()
        CType(Me.txtFastAccR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSlowVelR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFastVelR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMesVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMesAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBackVelCnc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBackAccCnc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStopTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStopDepthTT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStopDepthAP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudUsacc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEsacc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCNC.SuspendLayout()
        CType(Me.nudEmergMaxZ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPHSCNCJoy.SuspendLayout()
        CType(Me.nudPHSJoyVelSlow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPHSJoyVelFast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPHSPosAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPHSPosVel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbAVCNCJoyM12.SuspendLayout()
        CType(Me.nudAVJoyAccM12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAVJoyVelM12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAVPosAccM12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAVPosVelM12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbAVCNCJoyM11.SuspendLayout()
        CType(Me.nudAVJoyAccM11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAVJoyVelM11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAVPosAccM11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAVPosVelM11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFastVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSlowVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFastAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSlowAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBackVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBackAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbJoystick.SuspendLayout()
        CType(Me.txtPosVelR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosAccR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudClampOpenDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudClampCloseDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRotaryCNC.SuspendLayout()
        CType(Me.nudTrajectoryFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabControlMoveSettings.SuspendLayout()
        Me.TabPageRotary.SuspendLayout()
        Me.TabPageMilling.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.tabControlMoveSettings)
        Me.GroupBoxTitle.Controls.Add(Me.nudTrajectoryFilter)
        Me.GroupBoxTitle.Controls.Add(Me.lblTrajectoryFilter)
        Me.GroupBoxTitle.Controls.Add(Me.gbJoystick)
        Me.GroupBoxTitle.Controls.Add(Me.gbCNC)
        Me.GroupBoxTitle.Controls.Add(Me.gbPHSCNCJoy)
        Me.GroupBoxTitle.Controls.Add(Me.gbAVCNCJoyM12)
        Me.GroupBoxTitle.Controls.Add(Me.gbAVCNCJoyM11)
        '
        'gbMilling
        '
        Me.gbMilling.Controls.Add(Me.lSpindleFactor)
        Me.gbMilling.Controls.Add(Me.nudSpindleFactor)
        Me.gbMilling.Controls.Add(Me.nudMillAccTime)
        Me.gbMilling.Controls.Add(Me.lMillAccTime)
        Me.gbMilling.Controls.Add(Me.cbMillingLookahead)
        Me.gbMilling.Controls.Add(Me.Label8)
        Me.gbMilling.Controls.Add(Me.Label9)
        Me.gbMilling.Controls.Add(Me.nudMillAcc)
        Me.gbMilling.Controls.Add(Me.nudMillVelFactor)
        Me.gbMilling.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbMilling.Location = New System.Drawing.Point(3, 3)
        Me.gbMilling.Name = "gbMilling"
        Me.gbMilling.Size = New System.Drawing.Size(521, 68)
        Me.gbMilling.TabIndex = 37
        Me.gbMilling.TabStop = False
        Me.gbMilling.Text = "Milling Velocity/Acceleration"
        '
        'lSpindleFactor
        '
        Me.lSpindleFactor.AutoSize = True
        Me.lSpindleFactor.Location = New System.Drawing.Point(299, 20)
        Me.lSpindleFactor.Name = "lSpindleFactor"
        Me.lSpindleFactor.Size = New System.Drawing.Size(131, 16)
        Me.lSpindleFactor.TabIndex = 38
        Me.lSpindleFactor.Text = "Factor Milling Speed"
        '
        'nudSpindleFactor
        '
        Me.nudSpindleFactor.AutoIncrement = True
        Me.nudSpindleFactor.DecimalPlaces = 1
        Me.nudSpindleFactor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudSpindleFactor.HasChangesColoring = True
        Me.nudSpindleFactor.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudSpindleFactor.Location = New System.Drawing.Point(440, 18)
        Me.nudSpindleFactor.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudSpindleFactor.Minimum = New Decimal(New Integer() {0, 0, 0, 131072})
        Me.nudSpindleFactor.Name = "nudSpindleFactor"
        Me.nudSpindleFactor.Size = New System.Drawing.Size(70, 22)
        Me.nudSpindleFactor.TabIndex = 37
        Me.nudSpindleFactor.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudMillAccTime
        '
        Me.nudMillAccTime.AutoIncrement = True
        Me.nudMillAccTime.DecimalPlaces = 1
        Me.nudMillAccTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudMillAccTime.HasChangesColoring = True
        Me.nudMillAccTime.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMillAccTime.Location = New System.Drawing.Point(190, 41)
        Me.nudMillAccTime.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudMillAccTime.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudMillAccTime.Name = "nudMillAccTime"
        Me.nudMillAccTime.Size = New System.Drawing.Size(70, 22)
        Me.nudMillAccTime.TabIndex = 36
        Me.nudMillAccTime.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'lMillAccTime
        '
        Me.lMillAccTime.AutoSize = True
        Me.lMillAccTime.Location = New System.Drawing.Point(12, 43)
        Me.lMillAccTime.Name = "lMillAccTime"
        Me.lMillAccTime.Size = New System.Drawing.Size(158, 16)
        Me.lMillAccTime.TabIndex = 35
        Me.lMillAccTime.Text = "Acc Time G1 moves [ms]"
        '
        'cbMillingLookahead
        '
        Me.cbMillingLookahead.AutoSize = True
        Me.cbMillingLookahead.Location = New System.Drawing.Point(277, 42)
        Me.cbMillingLookahead.Name = "cbMillingLookahead"
        Me.cbMillingLookahead.Size = New System.Drawing.Size(162, 20)
        Me.cbMillingLookahead.TabIndex = 33
        Me.cbMillingLookahead.Text = "Milling with Lookahead"
        Me.cbMillingLookahead.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(137, 16)
        Me.Label8.TabIndex = 32
        Me.Label8.Text = "Acc Spindle [v/10 ms]"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(330, 43)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 16)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "Vel factor [+/-10]"
        Me.Label9.Visible = False
        '
        'nudMillAcc
        '
        Me.nudMillAcc.AutoIncrement = True
        Me.nudMillAcc.DecimalPlaces = 1
        Me.nudMillAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudMillAcc.HasChangesColoring = True
        Me.nudMillAcc.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudMillAcc.Location = New System.Drawing.Point(190, 18)
        Me.nudMillAcc.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMillAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudMillAcc.Name = "nudMillAcc"
        Me.nudMillAcc.Size = New System.Drawing.Size(70, 22)
        Me.nudMillAcc.TabIndex = 21
        Me.nudMillAcc.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudMillVelFactor
        '
        Me.nudMillVelFactor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudMillVelFactor.HasChangesColoring = True
        Me.nudMillVelFactor.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMillVelFactor.Location = New System.Drawing.Point(440, 41)
        Me.nudMillVelFactor.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMillVelFactor.Minimum = New Decimal(New Integer() {10, 0, 0, -2147483648})
        Me.nudMillVelFactor.Name = "nudMillVelFactor"
        Me.nudMillVelFactor.Size = New System.Drawing.Size(70, 22)
        Me.nudMillVelFactor.TabIndex = 20
        Me.nudMillVelFactor.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudMillVelFactor.Visible = False
        '
        'gbRotaryJoystick
        '
        Me.gbRotaryJoystick.BackColor = System.Drawing.Color.Transparent
        Me.gbRotaryJoystick.Controls.Add(Me.txtFastAccR)
        Me.gbRotaryJoystick.Controls.Add(Me.txtSlowVelR)
        Me.gbRotaryJoystick.Controls.Add(Me.txtFastVelR)
        Me.gbRotaryJoystick.Controls.Add(Me.Label5)
        Me.gbRotaryJoystick.Controls.Add(Me.Label6)
        Me.gbRotaryJoystick.Controls.Add(Me.Label7)
        Me.gbRotaryJoystick.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRotaryJoystick.Location = New System.Drawing.Point(3, 6)
        Me.gbRotaryJoystick.Name = "gbRotaryJoystick"
        Me.gbRotaryJoystick.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbRotaryJoystick.Size = New System.Drawing.Size(521, 52)
        Me.gbRotaryJoystick.TabIndex = 37
        Me.gbRotaryJoystick.TabStop = False
        Me.gbRotaryJoystick.Text = "Joystick Rotary Velocity/Acceleration"
        '
        'txtFastAccR
        '
        Me.txtFastAccR.AutoIncrement = True
        Me.txtFastAccR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFastAccR.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtFastAccR.Location = New System.Drawing.Point(440, 21)
        Me.txtFastAccR.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.txtFastAccR.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtFastAccR.Name = "txtFastAccR"
        Me.txtFastAccR.Size = New System.Drawing.Size(70, 22)
        Me.txtFastAccR.TabIndex = 27
        Me.txtFastAccR.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtSlowVelR
        '
        Me.txtSlowVelR.AutoIncrement = True
        Me.txtSlowVelR.DecimalPlaces = 1
        Me.txtSlowVelR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSlowVelR.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtSlowVelR.Location = New System.Drawing.Point(262, 21)
        Me.txtSlowVelR.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtSlowVelR.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtSlowVelR.Name = "txtSlowVelR"
        Me.txtSlowVelR.Size = New System.Drawing.Size(70, 22)
        Me.txtSlowVelR.TabIndex = 28
        Me.txtSlowVelR.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtFastVelR
        '
        Me.txtFastVelR.AutoIncrement = True
        Me.txtFastVelR.DecimalPlaces = 1
        Me.txtFastVelR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFastVelR.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtFastVelR.Location = New System.Drawing.Point(119, 21)
        Me.txtFastVelR.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtFastVelR.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtFastVelR.Name = "txtFastVelR"
        Me.txtFastVelR.Size = New System.Drawing.Size(70, 22)
        Me.txtFastVelR.TabIndex = 26
        Me.txtFastVelR.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(340, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 16)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "Acc [rev/s²]"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(195, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 16)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "Slow Vel"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(98, 16)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Fast Vel [rev/s]"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 16)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Pos Vel [mm/s]"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 16)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Pos Acc [mm/s²]"
        '
        'lMesVel
        '
        Me.lMesVel.AutoSize = True
        Me.lMesVel.Location = New System.Drawing.Point(199, 23)
        Me.lMesVel.Name = "lMesVel"
        Me.lMesVel.Size = New System.Drawing.Size(57, 16)
        Me.lMesVel.TabIndex = 14
        Me.lMesVel.Text = "Mes Vel"
        '
        'lMesAcc
        '
        Me.lMesAcc.AutoSize = True
        Me.lMesAcc.Location = New System.Drawing.Point(196, 46)
        Me.lMesAcc.Name = "lMesAcc"
        Me.lMesAcc.Size = New System.Drawing.Size(60, 16)
        Me.lMesAcc.TabIndex = 15
        Me.lMesAcc.Text = "Mes Acc"
        '
        'txtPosVel
        '
        Me.txtPosVel.AutoIncrement = True
        Me.txtPosVel.DecimalPlaces = 1
        Me.txtPosVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPosVel.HasChangesColoring = True
        Me.txtPosVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtPosVel.Location = New System.Drawing.Point(119, 21)
        Me.txtPosVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtPosVel.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtPosVel.Name = "txtPosVel"
        Me.txtPosVel.Size = New System.Drawing.Size(70, 22)
        Me.txtPosVel.TabIndex = 0
        Me.txtPosVel.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtPosAcc
        '
        Me.txtPosAcc.AutoIncrement = True
        Me.txtPosAcc.DecimalPlaces = 1
        Me.txtPosAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPosAcc.HasChangesColoring = True
        Me.txtPosAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtPosAcc.Location = New System.Drawing.Point(119, 44)
        Me.txtPosAcc.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.txtPosAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtPosAcc.Name = "txtPosAcc"
        Me.txtPosAcc.Size = New System.Drawing.Size(70, 22)
        Me.txtPosAcc.TabIndex = 1
        Me.txtPosAcc.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtMesVel
        '
        Me.txtMesVel.AutoIncrement = True
        Me.txtMesVel.DecimalPlaces = 1
        Me.txtMesVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMesVel.HasChangesColoring = True
        Me.txtMesVel.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtMesVel.Location = New System.Drawing.Point(262, 21)
        Me.txtMesVel.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.txtMesVel.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtMesVel.Name = "txtMesVel"
        Me.txtMesVel.Size = New System.Drawing.Size(70, 22)
        Me.txtMesVel.TabIndex = 2
        Me.txtMesVel.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtMesAcc
        '
        Me.txtMesAcc.AutoIncrement = True
        Me.txtMesAcc.DecimalPlaces = 1
        Me.txtMesAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMesAcc.HasChangesColoring = True
        Me.txtMesAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtMesAcc.Location = New System.Drawing.Point(262, 44)
        Me.txtMesAcc.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtMesAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtMesAcc.Name = "txtMesAcc"
        Me.txtMesAcc.Size = New System.Drawing.Size(70, 22)
        Me.txtMesAcc.TabIndex = 3
        Me.txtMesAcc.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'lEd
        '
        Me.lEd.AutoSize = True
        Me.lEd.Location = New System.Drawing.Point(63, 69)
        Me.lEd.Name = "lEd"
        Me.lEd.Size = New System.Drawing.Size(193, 16)
        Me.lEd.TabIndex = 18
        Me.lEd.Text = "Emergency stop distance [mm]"
        '
        'nudEd
        '
        Me.nudEd.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudEd.HasChangesColoring = True
        Me.nudEd.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudEd.Location = New System.Drawing.Point(262, 67)
        Me.nudEd.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudEd.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudEd.Name = "nudEd"
        Me.nudEd.Size = New System.Drawing.Size(70, 22)
        Me.nudEd.TabIndex = 6
        Me.nudEd.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(361, 23)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(96, 16)
        Me.Label16.TabIndex = 21
        Me.Label16.Text = "Backmove Vel"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(358, 46)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(99, 16)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "Backmove Acc"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBackVelCnc
        '
        Me.txtBackVelCnc.AutoIncrement = True
        Me.txtBackVelCnc.DecimalPlaces = 1
        Me.txtBackVelCnc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBackVelCnc.HasChangesColoring = True
        Me.txtBackVelCnc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtBackVelCnc.Location = New System.Drawing.Point(460, 21)
        Me.txtBackVelCnc.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtBackVelCnc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtBackVelCnc.Name = "txtBackVelCnc"
        Me.txtBackVelCnc.Size = New System.Drawing.Size(70, 22)
        Me.txtBackVelCnc.TabIndex = 4
        Me.txtBackVelCnc.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtBackAccCnc
        '
        Me.txtBackAccCnc.AutoIncrement = True
        Me.txtBackAccCnc.DecimalPlaces = 1
        Me.txtBackAccCnc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBackAccCnc.HasChangesColoring = True
        Me.txtBackAccCnc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtBackAccCnc.Location = New System.Drawing.Point(460, 44)
        Me.txtBackAccCnc.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.txtBackAccCnc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtBackAccCnc.Name = "txtBackAccCnc"
        Me.txtBackAccCnc.Size = New System.Drawing.Size(70, 22)
        Me.txtBackAccCnc.TabIndex = 5
        Me.txtBackAccCnc.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudStopTime
        '
        Me.nudStopTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudStopTime.HasChangesColoring = True
        Me.nudStopTime.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStopTime.Location = New System.Drawing.Point(262, 90)
        Me.nudStopTime.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudStopTime.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudStopTime.Name = "nudStopTime"
        Me.nudStopTime.Size = New System.Drawing.Size(70, 22)
        Me.nudStopTime.TabIndex = 8
        Me.nudStopTime.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(49, 92)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(207, 16)
        Me.Label17.TabIndex = 24
        Me.Label17.Text = "Stop Time before Measuring [ms]"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(60, 115)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(196, 16)
        Me.Label19.TabIndex = 27
        Me.Label19.Text = "Stop Depth Touch Trigger [mm]"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(60, 138)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(194, 16)
        Me.Label18.TabIndex = 28
        Me.Label18.Text = "Stop Depth Analog Probe [mm]"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nudStopDepthTT
        '
        Me.nudStopDepthTT.AutoIncrement = True
        Me.nudStopDepthTT.DecimalPlaces = 1
        Me.nudStopDepthTT.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudStopDepthTT.HasChangesColoring = True
        Me.nudStopDepthTT.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStopDepthTT.Location = New System.Drawing.Point(262, 113)
        Me.nudStopDepthTT.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudStopDepthTT.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudStopDepthTT.Name = "nudStopDepthTT"
        Me.nudStopDepthTT.Size = New System.Drawing.Size(70, 22)
        Me.nudStopDepthTT.TabIndex = 9
        Me.nudStopDepthTT.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudStopDepthAP
        '
        Me.nudStopDepthAP.AutoIncrement = True
        Me.nudStopDepthAP.DecimalPlaces = 1
        Me.nudStopDepthAP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudStopDepthAP.HasChangesColoring = True
        Me.nudStopDepthAP.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudStopDepthAP.Location = New System.Drawing.Point(262, 136)
        Me.nudStopDepthAP.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudStopDepthAP.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudStopDepthAP.Name = "nudStopDepthAP"
        Me.nudStopDepthAP.Size = New System.Drawing.Size(70, 22)
        Me.nudStopDepthAP.TabIndex = 10
        Me.nudStopDepthAP.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'lUsacc
        '
        Me.lUsacc.AutoSize = True
        Me.lUsacc.Location = New System.Drawing.Point(363, 69)
        Me.lUsacc.Name = "lUsacc"
        Me.lUsacc.Size = New System.Drawing.Size(94, 16)
        Me.lUsacc.TabIndex = 30
        Me.lUsacc.Text = "User Stop Acc"
        '
        'nudUsacc
        '
        Me.nudUsacc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudUsacc.HasChangesColoring = True
        Me.nudUsacc.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudUsacc.Location = New System.Drawing.Point(460, 67)
        Me.nudUsacc.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudUsacc.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudUsacc.Name = "nudUsacc"
        Me.nudUsacc.Size = New System.Drawing.Size(70, 22)
        Me.nudUsacc.TabIndex = 7
        Me.nudUsacc.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lEsacc
        '
        Me.lEsacc.AutoSize = True
        Me.lEsacc.Location = New System.Drawing.Point(122, 69)
        Me.lEsacc.Name = "lEsacc"
        Me.lEsacc.Size = New System.Drawing.Size(134, 16)
        Me.lEsacc.TabIndex = 32
        Me.lEsacc.Text = "Emergency Stop Acc"
        '
        'nudEsacc
        '
        Me.nudEsacc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudEsacc.HasChangesColoring = True
        Me.nudEsacc.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudEsacc.Location = New System.Drawing.Point(262, 67)
        Me.nudEsacc.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudEsacc.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudEsacc.Name = "nudEsacc"
        Me.nudEsacc.Size = New System.Drawing.Size(70, 22)
        Me.nudEsacc.TabIndex = 6
        Me.nudEsacc.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'gbCNC
        '
        Me.gbCNC.Controls.Add(Me.nudEmergMaxZ)
        Me.gbCNC.Controls.Add(Me.Label20)
        Me.gbCNC.Controls.Add(Me.nudEsacc)
        Me.gbCNC.Controls.Add(Me.lEsacc)
        Me.gbCNC.Controls.Add(Me.nudUsacc)
        Me.gbCNC.Controls.Add(Me.lUsacc)
        Me.gbCNC.Controls.Add(Me.nudStopDepthAP)
        Me.gbCNC.Controls.Add(Me.nudStopDepthTT)
        Me.gbCNC.Controls.Add(Me.Label18)
        Me.gbCNC.Controls.Add(Me.Label19)
        Me.gbCNC.Controls.Add(Me.Label17)
        Me.gbCNC.Controls.Add(Me.nudStopTime)
        Me.gbCNC.Controls.Add(Me.txtBackAccCnc)
        Me.gbCNC.Controls.Add(Me.txtBackVelCnc)
        Me.gbCNC.Controls.Add(Me.Label11)
        Me.gbCNC.Controls.Add(Me.Label16)
        Me.gbCNC.Controls.Add(Me.nudEd)
        Me.gbCNC.Controls.Add(Me.lEd)
        Me.gbCNC.Controls.Add(Me.txtMesAcc)
        Me.gbCNC.Controls.Add(Me.txtMesVel)
        Me.gbCNC.Controls.Add(Me.txtPosAcc)
        Me.gbCNC.Controls.Add(Me.txtPosVel)
        Me.gbCNC.Controls.Add(Me.lMesAcc)
        Me.gbCNC.Controls.Add(Me.lMesVel)
        Me.gbCNC.Controls.Add(Me.Label4)
        Me.gbCNC.Controls.Add(Me.Label2)
        Me.gbCNC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbCNC.Location = New System.Drawing.Point(6, 41)
        Me.gbCNC.Name = "gbCNC"
        Me.gbCNC.Size = New System.Drawing.Size(538, 164)
        Me.gbCNC.TabIndex = 13
        Me.gbCNC.TabStop = False
        Me.gbCNC.Text = "CNC Velocity/Acceleration"
        '
        'nudEmergMaxZ
        '
        Me.nudEmergMaxZ.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudEmergMaxZ.HasChangesColoring = True
        Me.nudEmergMaxZ.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudEmergMaxZ.Location = New System.Drawing.Point(460, 90)
        Me.nudEmergMaxZ.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudEmergMaxZ.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudEmergMaxZ.Name = "nudEmergMaxZ"
        Me.nudEmergMaxZ.Size = New System.Drawing.Size(70, 22)
        Me.nudEmergMaxZ.TabIndex = 33
        Me.nudEmergMaxZ.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(337, 92)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(123, 16)
        Me.Label20.TabIndex = 34
        Me.Label20.Text = "Emerg. Max Z [mm]"
        '
        'gbPHSCNCJoy
        '
        Me.gbPHSCNCJoy.Controls.Add(Me.cbPHSCollisionProtection)
        Me.gbPHSCNCJoy.Controls.Add(Me.Label33)
        Me.gbPHSCNCJoy.Controls.Add(Me.nudPHSJoyVelSlow)
        Me.gbPHSCNCJoy.Controls.Add(Me.nudPHSJoyVelFast)
        Me.gbPHSCNCJoy.Controls.Add(Me.nudPHSPosAcc)
        Me.gbPHSCNCJoy.Controls.Add(Me.nudPHSPosVel)
        Me.gbPHSCNCJoy.Controls.Add(Me.Label25)
        Me.gbPHSCNCJoy.Controls.Add(Me.Label26)
        Me.gbPHSCNCJoy.Controls.Add(Me.Label27)
        Me.gbPHSCNCJoy.Controls.Add(Me.Label32)
        Me.gbPHSCNCJoy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbPHSCNCJoy.Location = New System.Drawing.Point(6, 41)
        Me.gbPHSCNCJoy.Name = "gbPHSCNCJoy"
        Me.gbPHSCNCJoy.Size = New System.Drawing.Size(538, 114)
        Me.gbPHSCNCJoy.TabIndex = 34
        Me.gbPHSCNCJoy.TabStop = False
        Me.gbPHSCNCJoy.Text = "CNC/Joystick Velocity/Acceleration"
        '
        'cbPHSCollisionProtection
        '
        Me.cbPHSCollisionProtection.BackColor = System.Drawing.SystemColors.Window
        Me.cbPHSCollisionProtection.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbPHSCollisionProtection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbPHSCollisionProtection.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbPHSCollisionProtection.Items.AddRange(New Object() {"ON", "OFF"})
        Me.cbPHSCollisionProtection.Location = New System.Drawing.Point(440, 77)
        Me.cbPHSCollisionProtection.Name = "cbPHSCollisionProtection"
        Me.cbPHSCollisionProtection.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbPHSCollisionProtection.Size = New System.Drawing.Size(70, 24)
        Me.cbPHSCollisionProtection.TabIndex = 27
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.BackColor = System.Drawing.SystemColors.Control
        Me.Label33.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(312, 80)
        Me.Label33.Name = "Label33"
        Me.Label33.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label33.Size = New System.Drawing.Size(122, 16)
        Me.Label33.TabIndex = 28
        Me.Label33.Text = "Collision Protection"
        '
        'nudPHSJoyVelSlow
        '
        Me.nudPHSJoyVelSlow.AutoIncrement = True
        Me.nudPHSJoyVelSlow.DecimalPlaces = 1
        Me.nudPHSJoyVelSlow.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPHSJoyVelSlow.HasChangesColoring = True
        Me.nudPHSJoyVelSlow.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudPHSJoyVelSlow.Location = New System.Drawing.Point(440, 49)
        Me.nudPHSJoyVelSlow.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudPHSJoyVelSlow.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudPHSJoyVelSlow.Name = "nudPHSJoyVelSlow"
        Me.nudPHSJoyVelSlow.Size = New System.Drawing.Size(70, 22)
        Me.nudPHSJoyVelSlow.TabIndex = 3
        Me.nudPHSJoyVelSlow.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudPHSJoyVelFast
        '
        Me.nudPHSJoyVelFast.AutoIncrement = True
        Me.nudPHSJoyVelFast.DecimalPlaces = 1
        Me.nudPHSJoyVelFast.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPHSJoyVelFast.HasChangesColoring = True
        Me.nudPHSJoyVelFast.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPHSJoyVelFast.Location = New System.Drawing.Point(440, 21)
        Me.nudPHSJoyVelFast.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudPHSJoyVelFast.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudPHSJoyVelFast.Name = "nudPHSJoyVelFast"
        Me.nudPHSJoyVelFast.Size = New System.Drawing.Size(70, 22)
        Me.nudPHSJoyVelFast.TabIndex = 2
        Me.nudPHSJoyVelFast.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudPHSPosAcc
        '
        Me.nudPHSPosAcc.AutoIncrement = True
        Me.nudPHSPosAcc.DecimalPlaces = 1
        Me.nudPHSPosAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPHSPosAcc.HasChangesColoring = True
        Me.nudPHSPosAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudPHSPosAcc.Location = New System.Drawing.Point(119, 49)
        Me.nudPHSPosAcc.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.nudPHSPosAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudPHSPosAcc.Name = "nudPHSPosAcc"
        Me.nudPHSPosAcc.Size = New System.Drawing.Size(70, 22)
        Me.nudPHSPosAcc.TabIndex = 1
        Me.nudPHSPosAcc.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudPHSPosVel
        '
        Me.nudPHSPosVel.AutoIncrement = True
        Me.nudPHSPosVel.DecimalPlaces = 1
        Me.nudPHSPosVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPHSPosVel.HasChangesColoring = True
        Me.nudPHSPosVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudPHSPosVel.Location = New System.Drawing.Point(119, 21)
        Me.nudPHSPosVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudPHSPosVel.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudPHSPosVel.Name = "nudPHSPosVel"
        Me.nudPHSPosVel.Size = New System.Drawing.Size(70, 22)
        Me.nudPHSPosVel.TabIndex = 0
        Me.nudPHSPosVel.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(276, 51)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(158, 16)
        Me.Label25.TabIndex = 15
        Me.Label25.Text = "Joystick Slow Vel [deg/s]"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(279, 23)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(155, 16)
        Me.Label26.TabIndex = 14
        Me.Label26.Text = "Joystick Fast Vel [deg/s]"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(8, 51)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(108, 16)
        Me.Label27.TabIndex = 13
        Me.Label27.Text = "Pos Acc [deg/s²]"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(14, 23)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(101, 16)
        Me.Label32.TabIndex = 12
        Me.Label32.Text = "Pos Vel [deg/s]"
        '
        'gbAVCNCJoyM12
        '
        Me.gbAVCNCJoyM12.Controls.Add(Me.nudAVJoyAccM12)
        Me.gbAVCNCJoyM12.Controls.Add(Me.nudAVJoyVelM12)
        Me.gbAVCNCJoyM12.Controls.Add(Me.nudAVPosAccM12)
        Me.gbAVCNCJoyM12.Controls.Add(Me.nudAVPosVelM12)
        Me.gbAVCNCJoyM12.Controls.Add(Me.Label21)
        Me.gbAVCNCJoyM12.Controls.Add(Me.Label22)
        Me.gbAVCNCJoyM12.Controls.Add(Me.Label23)
        Me.gbAVCNCJoyM12.Controls.Add(Me.Label24)
        Me.gbAVCNCJoyM12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbAVCNCJoyM12.Location = New System.Drawing.Point(6, 126)
        Me.gbAVCNCJoyM12.Name = "gbAVCNCJoyM12"
        Me.gbAVCNCJoyM12.Size = New System.Drawing.Size(538, 79)
        Me.gbAVCNCJoyM12.TabIndex = 34
        Me.gbAVCNCJoyM12.TabStop = False
        Me.gbAVCNCJoyM12.Text = "M12 CNC Velocity/Acceleration"
        '
        'nudAVJoyAccM12
        '
        Me.nudAVJoyAccM12.AutoIncrement = True
        Me.nudAVJoyAccM12.DecimalPlaces = 1
        Me.nudAVJoyAccM12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVJoyAccM12.HasChangesColoring = True
        Me.nudAVJoyAccM12.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAVJoyAccM12.Location = New System.Drawing.Point(326, 49)
        Me.nudAVJoyAccM12.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudAVJoyAccM12.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVJoyAccM12.Name = "nudAVJoyAccM12"
        Me.nudAVJoyAccM12.Size = New System.Drawing.Size(70, 22)
        Me.nudAVJoyAccM12.TabIndex = 3
        Me.nudAVJoyAccM12.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAVJoyAccM12.Visible = False
        '
        'nudAVJoyVelM12
        '
        Me.nudAVJoyVelM12.AutoIncrement = True
        Me.nudAVJoyVelM12.DecimalPlaces = 1
        Me.nudAVJoyVelM12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVJoyVelM12.HasChangesColoring = True
        Me.nudAVJoyVelM12.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAVJoyVelM12.Location = New System.Drawing.Point(326, 21)
        Me.nudAVJoyVelM12.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudAVJoyVelM12.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVJoyVelM12.Name = "nudAVJoyVelM12"
        Me.nudAVJoyVelM12.Size = New System.Drawing.Size(70, 22)
        Me.nudAVJoyVelM12.TabIndex = 2
        Me.nudAVJoyVelM12.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAVJoyVelM12.Visible = False
        '
        'nudAVPosAccM12
        '
        Me.nudAVPosAccM12.AutoIncrement = True
        Me.nudAVPosAccM12.DecimalPlaces = 1
        Me.nudAVPosAccM12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVPosAccM12.HasChangesColoring = True
        Me.nudAVPosAccM12.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAVPosAccM12.Location = New System.Drawing.Point(119, 49)
        Me.nudAVPosAccM12.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.nudAVPosAccM12.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVPosAccM12.Name = "nudAVPosAccM12"
        Me.nudAVPosAccM12.Size = New System.Drawing.Size(70, 22)
        Me.nudAVPosAccM12.TabIndex = 1
        Me.nudAVPosAccM12.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudAVPosVelM12
        '
        Me.nudAVPosVelM12.AutoIncrement = True
        Me.nudAVPosVelM12.DecimalPlaces = 1
        Me.nudAVPosVelM12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVPosVelM12.HasChangesColoring = True
        Me.nudAVPosVelM12.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAVPosVelM12.Location = New System.Drawing.Point(119, 21)
        Me.nudAVPosVelM12.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudAVPosVelM12.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVPosVelM12.Name = "nudAVPosVelM12"
        Me.nudAVPosVelM12.Size = New System.Drawing.Size(70, 22)
        Me.nudAVPosVelM12.TabIndex = 0
        Me.nudAVPosVelM12.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(196, 51)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(128, 16)
        Me.Label21.TabIndex = 15
        Me.Label21.Text = "Joystick Acc [rev/s²]"
        Me.Label21.Visible = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(199, 23)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(121, 16)
        Me.Label22.TabIndex = 14
        Me.Label22.Text = "Joystick Vel [rev/s]"
        Me.Label22.Visible = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(8, 51)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(103, 16)
        Me.Label23.TabIndex = 13
        Me.Label23.Text = "Pos Acc [rev/s²]"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(14, 23)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(96, 16)
        Me.Label24.TabIndex = 12
        Me.Label24.Text = "Pos Vel [rev/s]"
        '
        'gbAVCNCJoyM11
        '
        Me.gbAVCNCJoyM11.Controls.Add(Me.nudAVJoyAccM11)
        Me.gbAVCNCJoyM11.Controls.Add(Me.nudAVJoyVelM11)
        Me.gbAVCNCJoyM11.Controls.Add(Me.nudAVPosAccM11)
        Me.gbAVCNCJoyM11.Controls.Add(Me.nudAVPosVelM11)
        Me.gbAVCNCJoyM11.Controls.Add(Me.Label28)
        Me.gbAVCNCJoyM11.Controls.Add(Me.Label29)
        Me.gbAVCNCJoyM11.Controls.Add(Me.Label30)
        Me.gbAVCNCJoyM11.Controls.Add(Me.Label31)
        Me.gbAVCNCJoyM11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbAVCNCJoyM11.Location = New System.Drawing.Point(6, 41)
        Me.gbAVCNCJoyM11.Name = "gbAVCNCJoyM11"
        Me.gbAVCNCJoyM11.Size = New System.Drawing.Size(538, 79)
        Me.gbAVCNCJoyM11.TabIndex = 33
        Me.gbAVCNCJoyM11.TabStop = False
        Me.gbAVCNCJoyM11.Text = "M11 CNC Velocity/Acceleration"
        '
        'nudAVJoyAccM11
        '
        Me.nudAVJoyAccM11.AutoIncrement = True
        Me.nudAVJoyAccM11.DecimalPlaces = 1
        Me.nudAVJoyAccM11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVJoyAccM11.HasChangesColoring = True
        Me.nudAVJoyAccM11.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAVJoyAccM11.Location = New System.Drawing.Point(326, 49)
        Me.nudAVJoyAccM11.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudAVJoyAccM11.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVJoyAccM11.Name = "nudAVJoyAccM11"
        Me.nudAVJoyAccM11.Size = New System.Drawing.Size(70, 22)
        Me.nudAVJoyAccM11.TabIndex = 3
        Me.nudAVJoyAccM11.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAVJoyAccM11.Visible = False
        '
        'nudAVJoyVelM11
        '
        Me.nudAVJoyVelM11.AutoIncrement = True
        Me.nudAVJoyVelM11.DecimalPlaces = 1
        Me.nudAVJoyVelM11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVJoyVelM11.HasChangesColoring = True
        Me.nudAVJoyVelM11.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAVJoyVelM11.Location = New System.Drawing.Point(326, 21)
        Me.nudAVJoyVelM11.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.nudAVJoyVelM11.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVJoyVelM11.Name = "nudAVJoyVelM11"
        Me.nudAVJoyVelM11.Size = New System.Drawing.Size(70, 22)
        Me.nudAVJoyVelM11.TabIndex = 2
        Me.nudAVJoyVelM11.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAVJoyVelM11.Visible = False
        '
        'nudAVPosAccM11
        '
        Me.nudAVPosAccM11.AutoIncrement = True
        Me.nudAVPosAccM11.DecimalPlaces = 1
        Me.nudAVPosAccM11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVPosAccM11.HasChangesColoring = True
        Me.nudAVPosAccM11.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAVPosAccM11.Location = New System.Drawing.Point(119, 49)
        Me.nudAVPosAccM11.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.nudAVPosAccM11.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVPosAccM11.Name = "nudAVPosAccM11"
        Me.nudAVPosAccM11.Size = New System.Drawing.Size(70, 22)
        Me.nudAVPosAccM11.TabIndex = 1
        Me.nudAVPosAccM11.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudAVPosVelM11
        '
        Me.nudAVPosVelM11.AutoIncrement = True
        Me.nudAVPosVelM11.DecimalPlaces = 1
        Me.nudAVPosVelM11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudAVPosVelM11.HasChangesColoring = True
        Me.nudAVPosVelM11.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAVPosVelM11.Location = New System.Drawing.Point(119, 21)
        Me.nudAVPosVelM11.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudAVPosVelM11.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudAVPosVelM11.Name = "nudAVPosVelM11"
        Me.nudAVPosVelM11.Size = New System.Drawing.Size(70, 22)
        Me.nudAVPosVelM11.TabIndex = 0
        Me.nudAVPosVelM11.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(196, 51)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(128, 16)
        Me.Label28.TabIndex = 15
        Me.Label28.Text = "Joystick Acc [rev/s²]"
        Me.Label28.Visible = False
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(199, 23)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(121, 16)
        Me.Label29.TabIndex = 14
        Me.Label29.Text = "Joystick Vel [rev/s]"
        Me.Label29.Visible = False
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(8, 51)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(103, 16)
        Me.Label30.TabIndex = 13
        Me.Label30.Text = "Pos Acc [rev/s²]"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(14, 23)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(96, 16)
        Me.Label31.TabIndex = 12
        Me.Label31.Text = "Pos Vel [rev/s]"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(101, 16)
        Me.Label10.TabIndex = 33
        Me.Label10.Text = "Fast Vel [mm/s]"
        '
        'label
        '
        Me.label.AutoSize = True
        Me.label.Location = New System.Drawing.Point(196, 24)
        Me.label.Name = "label"
        Me.label.Size = New System.Drawing.Size(60, 16)
        Me.label.TabIndex = 34
        Me.label.Text = "Slow Vel"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(5, 47)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 16)
        Me.Label12.TabIndex = 35
        Me.Label12.Text = "Fast Acc [mm/s²]"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(193, 48)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(63, 16)
        Me.Label13.TabIndex = 36
        Me.Label13.Text = "Slow Acc"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(361, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(96, 16)
        Me.Label14.TabIndex = 37
        Me.Label14.Text = "Backmove Vel"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(358, 47)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(99, 16)
        Me.Label15.TabIndex = 38
        Me.Label15.Text = "Backmove Acc"
        '
        'txtFastVel
        '
        Me.txtFastVel.AutoIncrement = True
        Me.txtFastVel.DecimalPlaces = 1
        Me.txtFastVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFastVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtFastVel.Location = New System.Drawing.Point(119, 21)
        Me.txtFastVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtFastVel.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtFastVel.Name = "txtFastVel"
        Me.txtFastVel.Size = New System.Drawing.Size(70, 22)
        Me.txtFastVel.TabIndex = 11
        Me.txtFastVel.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtSlowVel
        '
        Me.txtSlowVel.AutoIncrement = True
        Me.txtSlowVel.DecimalPlaces = 1
        Me.txtSlowVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSlowVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtSlowVel.Location = New System.Drawing.Point(262, 21)
        Me.txtSlowVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtSlowVel.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.txtSlowVel.Name = "txtSlowVel"
        Me.txtSlowVel.Size = New System.Drawing.Size(70, 22)
        Me.txtSlowVel.TabIndex = 12
        Me.txtSlowVel.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtFastAcc
        '
        Me.txtFastAcc.AutoIncrement = True
        Me.txtFastAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFastAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtFastAcc.Location = New System.Drawing.Point(119, 45)
        Me.txtFastAcc.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.txtFastAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtFastAcc.Name = "txtFastAcc"
        Me.txtFastAcc.Size = New System.Drawing.Size(70, 22)
        Me.txtFastAcc.TabIndex = 14
        Me.txtFastAcc.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtSlowAcc
        '
        Me.txtSlowAcc.AutoIncrement = True
        Me.txtSlowAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSlowAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtSlowAcc.Location = New System.Drawing.Point(262, 45)
        Me.txtSlowAcc.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.txtSlowAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtSlowAcc.Name = "txtSlowAcc"
        Me.txtSlowAcc.Size = New System.Drawing.Size(70, 22)
        Me.txtSlowAcc.TabIndex = 15
        Me.txtSlowAcc.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtBackVel
        '
        Me.txtBackVel.AutoIncrement = True
        Me.txtBackVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBackVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtBackVel.Location = New System.Drawing.Point(460, 22)
        Me.txtBackVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtBackVel.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtBackVel.Name = "txtBackVel"
        Me.txtBackVel.Size = New System.Drawing.Size(70, 22)
        Me.txtBackVel.TabIndex = 13
        Me.txtBackVel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtBackAcc
        '
        Me.txtBackAcc.AutoIncrement = True
        Me.txtBackAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBackAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtBackAcc.Location = New System.Drawing.Point(460, 45)
        Me.txtBackAcc.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
        Me.txtBackAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtBackAcc.Name = "txtBackAcc"
        Me.txtBackAcc.Size = New System.Drawing.Size(70, 22)
        Me.txtBackAcc.TabIndex = 16
        Me.txtBackAcc.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'gbJoystick
        '
        Me.gbJoystick.BackColor = System.Drawing.SystemColors.Control
        Me.gbJoystick.Controls.Add(Me.txtBackAcc)
        Me.gbJoystick.Controls.Add(Me.txtBackVel)
        Me.gbJoystick.Controls.Add(Me.txtSlowAcc)
        Me.gbJoystick.Controls.Add(Me.txtFastAcc)
        Me.gbJoystick.Controls.Add(Me.txtSlowVel)
        Me.gbJoystick.Controls.Add(Me.txtFastVel)
        Me.gbJoystick.Controls.Add(Me.Label15)
        Me.gbJoystick.Controls.Add(Me.Label14)
        Me.gbJoystick.Controls.Add(Me.Label13)
        Me.gbJoystick.Controls.Add(Me.Label12)
        Me.gbJoystick.Controls.Add(Me.label)
        Me.gbJoystick.Controls.Add(Me.Label10)
        Me.gbJoystick.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbJoystick.Location = New System.Drawing.Point(6, 211)
        Me.gbJoystick.Name = "gbJoystick"
        Me.gbJoystick.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbJoystick.Size = New System.Drawing.Size(538, 75)
        Me.gbJoystick.TabIndex = 35
        Me.gbJoystick.TabStop = False
        Me.gbJoystick.Text = "Joystick Velocity/Acceleration"
        '
        'txtPosVelR
        '
        Me.txtPosVelR.AutoIncrement = True
        Me.txtPosVelR.DecimalPlaces = 1
        Me.txtPosVelR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPosVelR.HasChangesColoring = True
        Me.txtPosVelR.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtPosVelR.Location = New System.Drawing.Point(117, 34)
        Me.txtPosVelR.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.txtPosVelR.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtPosVelR.Name = "txtPosVelR"
        Me.txtPosVelR.Size = New System.Drawing.Size(70, 22)
        Me.txtPosVelR.TabIndex = 20
        Me.txtPosVelR.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'txtPosAccR
        '
        Me.txtPosAccR.AutoIncrement = True
        Me.txtPosAccR.DecimalPlaces = 1
        Me.txtPosAccR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPosAccR.HasChangesColoring = True
        Me.txtPosAccR.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtPosAccR.Location = New System.Drawing.Point(117, 57)
        Me.txtPosAccR.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.txtPosAccR.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtPosAccR.Name = "txtPosAccR"
        Me.txtPosAccR.Size = New System.Drawing.Size(70, 22)
        Me.txtPosAccR.TabIndex = 21
        Me.txtPosAccR.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'lClampOpenDelay
        '
        Me.lClampOpenDelay.AutoSize = True
        Me.lClampOpenDelay.Location = New System.Drawing.Point(276, 36)
        Me.lClampOpenDelay.Name = "lClampOpenDelay"
        Me.lClampOpenDelay.Size = New System.Drawing.Size(147, 16)
        Me.lClampOpenDelay.TabIndex = 26
        Me.lClampOpenDelay.Text = "Clamp open delay [ms]"
        '
        'lClampCloseDelay
        '
        Me.lClampCloseDelay.AutoSize = True
        Me.lClampCloseDelay.Location = New System.Drawing.Point(276, 59)
        Me.lClampCloseDelay.Name = "lClampCloseDelay"
        Me.lClampCloseDelay.Size = New System.Drawing.Size(149, 16)
        Me.lClampCloseDelay.TabIndex = 27
        Me.lClampCloseDelay.Text = "Clamp close delay [ms]"
        '
        'nudClampOpenDelay
        '
        Me.nudClampOpenDelay.AutoIncrement = True
        Me.nudClampOpenDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudClampOpenDelay.HasChangesColoring = True
        Me.nudClampOpenDelay.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudClampOpenDelay.Location = New System.Drawing.Point(437, 34)
        Me.nudClampOpenDelay.Maximum = New Decimal(New Integer() {32000, 0, 0, 0})
        Me.nudClampOpenDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudClampOpenDelay.Name = "nudClampOpenDelay"
        Me.nudClampOpenDelay.Size = New System.Drawing.Size(70, 22)
        Me.nudClampOpenDelay.TabIndex = 24
        Me.nudClampOpenDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudClampCloseDelay
        '
        Me.nudClampCloseDelay.AutoIncrement = True
        Me.nudClampCloseDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudClampCloseDelay.HasChangesColoring = True
        Me.nudClampCloseDelay.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudClampCloseDelay.Location = New System.Drawing.Point(437, 57)
        Me.nudClampCloseDelay.Maximum = New Decimal(New Integer() {32000, 0, 0, 0})
        Me.nudClampCloseDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudClampCloseDelay.Name = "nudClampCloseDelay"
        Me.nudClampCloseDelay.Size = New System.Drawing.Size(70, 22)
        Me.nudClampCloseDelay.TabIndex = 25
        Me.nudClampCloseDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'cbClampOutputLogicInverted
        '
        Me.cbClampOutputLogicInverted.AutoSize = True
        Me.cbClampOutputLogicInverted.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbClampOutputLogicInverted.Location = New System.Drawing.Point(276, 13)
        Me.cbClampOutputLogicInverted.Name = "cbClampOutputLogicInverted"
        Me.cbClampOutputLogicInverted.Size = New System.Drawing.Size(194, 20)
        Me.cbClampOutputLogicInverted.TabIndex = 30
        Me.cbClampOutputLogicInverted.Text = "Clamp Output Logic Inverted"
        Me.cbClampOutputLogicInverted.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Pos Vel [rev/s]"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 16)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Pos Acc [rev/s²]"
        '
        'gbRotaryCNC
        '
        Me.gbRotaryCNC.Controls.Add(Me.Label3)
        Me.gbRotaryCNC.Controls.Add(Me.Label1)
        Me.gbRotaryCNC.Controls.Add(Me.cbClampOutputLogicInverted)
        Me.gbRotaryCNC.Controls.Add(Me.nudClampCloseDelay)
        Me.gbRotaryCNC.Controls.Add(Me.nudClampOpenDelay)
        Me.gbRotaryCNC.Controls.Add(Me.lClampCloseDelay)
        Me.gbRotaryCNC.Controls.Add(Me.lClampOpenDelay)
        Me.gbRotaryCNC.Controls.Add(Me.txtPosAccR)
        Me.gbRotaryCNC.Controls.Add(Me.txtPosVelR)
        Me.gbRotaryCNC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbRotaryCNC.Location = New System.Drawing.Point(2, 64)
        Me.gbRotaryCNC.Name = "gbRotaryCNC"
        Me.gbRotaryCNC.Size = New System.Drawing.Size(522, 86)
        Me.gbRotaryCNC.TabIndex = 36
        Me.gbRotaryCNC.TabStop = False
        Me.gbRotaryCNC.Text = "CNC Rotary Velocity/Acceleration"
        '
        'lblTrajectoryFilter
        '
        Me.lblTrajectoryFilter.AutoSize = True
        Me.lblTrajectoryFilter.Location = New System.Drawing.Point(274, 20)
        Me.lblTrajectoryFilter.Name = "lblTrajectoryFilter"
        Me.lblTrajectoryFilter.Size = New System.Drawing.Size(123, 16)
        Me.lblTrajectoryFilter.TabIndex = 38
        Me.lblTrajectoryFilter.Text = "Trajectory filter [Hz]"
        '
        'nudTrajectoryFilter
        '
        Me.nudTrajectoryFilter.AutoIncrement = True
        Me.nudTrajectoryFilter.DecimalPlaces = 1
        Me.nudTrajectoryFilter.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudTrajectoryFilter.HasChangesColoring = True
        Me.nudTrajectoryFilter.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudTrajectoryFilter.Location = New System.Drawing.Point(403, 18)
        Me.nudTrajectoryFilter.Maximum = New Decimal(New Integer() {50000, 0, 0, 0})
        Me.nudTrajectoryFilter.Minimum = New Decimal(New Integer() {0, 0, 0, 196608})
        Me.nudTrajectoryFilter.Name = "nudTrajectoryFilter"
        Me.nudTrajectoryFilter.Size = New System.Drawing.Size(113, 22)
        Me.nudTrajectoryFilter.TabIndex = 16
        Me.nudTrajectoryFilter.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'tabControlMoveSettings
        '
        Me.tabControlMoveSettings.Controls.Add(Me.TabPageRotary)
        Me.tabControlMoveSettings.Controls.Add(Me.TabPageMilling)
        Me.tabControlMoveSettings.Location = New System.Drawing.Point(6, 292)
        Me.tabControlMoveSettings.Name = "tabControlMoveSettings"
        Me.tabControlMoveSettings.SelectedIndex = 0
        Me.tabControlMoveSettings.Size = New System.Drawing.Size(538, 208)
        Me.tabControlMoveSettings.TabIndex = 39
        '
        'TabPageRotary
        '
        Me.TabPageRotary.Controls.Add(Me.gbRotaryJoystick)
        Me.TabPageRotary.Controls.Add(Me.gbRotaryCNC)
        Me.TabPageRotary.Location = New System.Drawing.Point(4, 25)
        Me.TabPageRotary.Name = "TabPageRotary"
        Me.TabPageRotary.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRotary.Size = New System.Drawing.Size(530, 179)
        Me.TabPageRotary.TabIndex = 0
        Me.TabPageRotary.Text = "Rotary Table"
        Me.TabPageRotary.UseVisualStyleBackColor = True
        '
        'TabPageMilling
        '
        Me.TabPageMilling.Controls.Add(Me.gbMilling)
        Me.TabPageMilling.Location = New System.Drawing.Point(4, 25)
        Me.TabPageMilling.Name = "TabPageMilling"
        Me.TabPageMilling.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMilling.Size = New System.Drawing.Size(530, 179)
        Me.TabPageMilling.TabIndex = 1
        Me.TabPageMilling.Text = "Milling"
        Me.TabPageMilling.UseVisualStyleBackColor = True
        '
        'WizzardMovesSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardMovesSettings"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        Me.gbMilling.ResumeLayout(False)
        Me.gbMilling.PerformLayout()
        CType(Me.nudSpindleFactor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMillAccTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMillAcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMillVelFactor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRotaryJoystick.ResumeLayout(False)
        Me.gbRotaryJoystick.PerformLayout()
        CType(Me.txtFastAccR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSlowVelR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFastVelR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPosVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPosAcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMesVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMesAcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBackVelCnc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBackAccCnc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStopTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStopDepthTT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStopDepthAP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudUsacc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEsacc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCNC.ResumeLayout(False)
        Me.gbCNC.PerformLayout()
        CType(Me.nudEmergMaxZ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPHSCNCJoy.ResumeLayout(False)
        Me.gbPHSCNCJoy.PerformLayout()
        CType(Me.nudPHSJoyVelSlow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPHSJoyVelFast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPHSPosAcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPHSPosVel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbAVCNCJoyM12.ResumeLayout(False)
        Me.gbAVCNCJoyM12.PerformLayout()
        CType(Me.nudAVJoyAccM12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAVJoyVelM12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAVPosAccM12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAVPosVelM12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbAVCNCJoyM11.ResumeLayout(False)
        Me.gbAVCNCJoyM11.PerformLayout()
        CType(Me.nudAVJoyAccM11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAVJoyVelM11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAVPosAccM11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAVPosVelM11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFastVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSlowVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFastAcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSlowAcc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBackVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBackAcc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbJoystick.ResumeLayout(False)
        Me.gbJoystick.PerformLayout()
        CType(Me.txtPosVelR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPosAccR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudClampOpenDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudClampCloseDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRotaryCNC.ResumeLayout(False)
        Me.gbRotaryCNC.PerformLayout()
        CType(Me.nudTrajectoryFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabControlMoveSettings.ResumeLayout(False)
        Me.TabPageRotary.ResumeLayout(False)
        Me.TabPageMilling.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
