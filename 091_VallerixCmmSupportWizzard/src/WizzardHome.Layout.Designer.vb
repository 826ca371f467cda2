Partial Class WizzardHome
    Inherits WizzContent

    'Hinweis: Für diese Prozedur ist der Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit einem
    'Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Frame2 = New System.Windows.Forms.Panel()
        Me.optx_n = New System.Windows.Forms.RadioButton()
        Me.optx_p = New System.Windows.Forms.RadioButton()
        Me.cmbSequenz = New System.Windows.Forms.ComboBox()
        Me.opty_n = New System.Windows.Forms.RadioButton()
        Me.opty_p = New System.Windows.Forms.RadioButton()
        Me.txtFastVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.optz_n = New System.Windows.Forms.RadioButton()
        Me.optz_p = New System.Windows.Forms.RadioButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.l = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame4 = New System.Windows.Forms.Panel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Frame3 = New System.Windows.Forms.Panel()
        Me.txtRVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.txtRAcc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Frame6 = New System.Windows.Forms.Panel()
        Me.optr_p = New System.Windows.Forms.RadioButton()
        Me.optr_n = New System.Windows.Forms.RadioButton()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.gbXYZ = New System.Windows.Forms.GroupBox()
        Me.nudOffsetX = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudOffsetY = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudOffsetZ = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.nudPostMoveX = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPostMoveY = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPostMoveZ = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.nudOffsetM11 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudOffsetM12 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPostMoveM11 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudPostMoveM12 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.gbM11 = New System.Windows.Forms.GroupBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.nudM11HomeVelSlow = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lblM11HomeFlag = New System.Windows.Forms.Label()
        Me.lblM11Homed = New System.Windows.Forms.Label()
        Me.btM11Home = New System.Windows.Forms.Button()
        Me.nudM11Off = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.nudM11Acc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.nudM11Vel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.rbM11DirM = New System.Windows.Forms.RadioButton()
        Me.rbM11DirP = New System.Windows.Forms.RadioButton()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.nudM12Off = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.rbM12DirM = New System.Windows.Forms.RadioButton()
        Me.rbM12DirP = New System.Windows.Forms.RadioButton()
        Me.gbR = New System.Windows.Forms.GroupBox()
        Me.nudOffsetR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.nudPostMoveR = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtRFastVel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.gbM12 = New System.Windows.Forms.GroupBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.nudM12HomeVelSlow = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lblM12HomeFlag = New System.Windows.Forms.Label()
        Me.lblM12Homed = New System.Windows.Forms.Label()
        Me.btM12Home = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.nudM12Acc = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.nudM12Vel = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.gbX2Y2 = New System.Windows.Forms.GroupBox()
        Me.lblMaxErrorDiff = New System.Windows.Forms.Label()
        Me.nudMaxErrorDiff = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lblMaxErrorDiffU = New System.Windows.Forms.Label()
        Me.lblDiffRefMarksU = New System.Windows.Forms.Label()
        Me.txtDiffRefMarks = New System.Windows.Forms.TextBox()
        Me.lblDiffRefMarks = New System.Windows.Forms.Label()
        Me.cbHomeProcedure = New System.Windows.Forms.ComboBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.lblSettlingTime = New System.Windows.Forms.Label()
        Me.lblOffsetRefMarks = New System.Windows.Forms.Label()
        Me.nudSettlingTime = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.nudOffsetRefMarks = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lblOffsetRefMarksU = New System.Windows.Forms.Label()
        Me.lblSettlingTimeU = New System.Windows.Forms.Label()
        Me.lblTheoreticalDistance = New System.Windows.Forms.Label()
        Me.lblTheoreticalDistanceR = New System.Windows.Forms.Label()
        Me.GroupBoxTitle.SuspendLayout()
        CType(Me.txtAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame2.SuspendLayout()
        CType(Me.txtFastVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame4.SuspendLayout()
        Me.Frame3.SuspendLayout()
        CType(Me.txtRVel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRAcc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame6.SuspendLayout()
        Me.gbXYZ.SuspendLayout()
        CType(Me.nudOffsetX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsetY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsetZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPostMoveX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPostMoveY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPostMoveZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsetM11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsetM12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPostMoveM11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPostMoveM12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbM11.SuspendLayout()
        CType(Me.nudM11HomeVelSlow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudM11Off, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudM11Acc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudM11Vel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.nudM12Off, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.gbR.SuspendLayout()
        CType(Me.nudOffsetR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPostMoveR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFastVel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbM12.SuspendLayout()
        CType(Me.nudM12HomeVelSlow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudM12Acc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudM12Vel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbX2Y2.SuspendLayout()
        CType(Me.nudMaxErrorDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSettlingTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOffsetRefMarks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.cmbSequenz)
        Me.GroupBoxTitle.Controls.Add(Me.Label8)
        Me.GroupBoxTitle.Controls.Add(Me.gbXYZ)
        Me.GroupBoxTitle.Controls.Add(Me.gbR)
        Me.GroupBoxTitle.Controls.Add(Me.gbX2Y2)
        Me.GroupBoxTitle.Controls.Add(Me.gbM11)
        Me.GroupBoxTitle.Controls.Add(Me.gbM12)
        '
        'txtAcc
        '
        Me.txtAcc.AutoIncrement = True
        Me.txtAcc.DecimalPlaces = 3
        Me.txtAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtAcc.Location = New System.Drawing.Point(95, 40)
        Me.txtAcc.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtAcc.Name = "txtAcc"
        Me.txtAcc.Size = New System.Drawing.Size(102, 22)
        Me.txtAcc.TabIndex = 0
        Me.txtAcc.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Frame2
        '
        Me.Frame2.AutoSize = True
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.optx_n)
        Me.Frame2.Controls.Add(Me.optx_p)
        Me.Frame2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame2.Location = New System.Drawing.Point(279, 37)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(75, 26)
        Me.Frame2.TabIndex = 31
        '
        'optx_n
        '
        Me.optx_n.AutoSize = True
        Me.optx_n.Location = New System.Drawing.Point(42, 3)
        Me.optx_n.Name = "optx_n"
        Me.optx_n.Size = New System.Drawing.Size(30, 20)
        Me.optx_n.TabIndex = 33
        Me.optx_n.TabStop = True
        Me.optx_n.Tag = "x-"
        Me.optx_n.Text = "-"
        '
        'optx_p
        '
        Me.optx_p.AutoSize = True
        Me.optx_p.Location = New System.Drawing.Point(3, 3)
        Me.optx_p.Name = "optx_p"
        Me.optx_p.Size = New System.Drawing.Size(33, 20)
        Me.optx_p.TabIndex = 32
        Me.optx_p.TabStop = True
        Me.optx_p.Tag = "x+"
        Me.optx_p.Text = "+"
        '
        'cmbSequenz
        '
        Me.cmbSequenz.BackColor = System.Drawing.SystemColors.Window
        Me.cmbSequenz.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbSequenz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSequenz.Location = New System.Drawing.Point(131, 21)
        Me.cmbSequenz.Name = "cmbSequenz"
        Me.cmbSequenz.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSequenz.Size = New System.Drawing.Size(150, 24)
        Me.cmbSequenz.TabIndex = 8
        '
        'opty_n
        '
        Me.opty_n.AutoSize = True
        Me.opty_n.Location = New System.Drawing.Point(42, 3)
        Me.opty_n.Name = "opty_n"
        Me.opty_n.Size = New System.Drawing.Size(30, 20)
        Me.opty_n.TabIndex = 36
        Me.opty_n.TabStop = True
        Me.opty_n.Tag = "y-"
        Me.opty_n.Text = "-"
        '
        'opty_p
        '
        Me.opty_p.AutoSize = True
        Me.opty_p.Location = New System.Drawing.Point(3, 3)
        Me.opty_p.Name = "opty_p"
        Me.opty_p.Size = New System.Drawing.Size(33, 20)
        Me.opty_p.TabIndex = 35
        Me.opty_p.TabStop = True
        Me.opty_p.Tag = "y+"
        Me.opty_p.Text = "+"
        '
        'txtFastVel
        '
        Me.txtFastVel.AutoIncrement = True
        Me.txtFastVel.DecimalPlaces = 3
        Me.txtFastVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFastVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtFastVel.Location = New System.Drawing.Point(95, 96)
        Me.txtFastVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtFastVel.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.txtFastVel.Name = "txtFastVel"
        Me.txtFastVel.Size = New System.Drawing.Size(102, 22)
        Me.txtFastVel.TabIndex = 2
        Me.txtFastVel.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'txtVel
        '
        Me.txtVel.AutoIncrement = True
        Me.txtVel.DecimalPlaces = 3
        Me.txtVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtVel.Location = New System.Drawing.Point(95, 68)
        Me.txtVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtVel.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.txtVel.Name = "txtVel"
        Me.txtVel.Size = New System.Drawing.Size(102, 22)
        Me.txtVel.TabIndex = 1
        Me.txtVel.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'optz_n
        '
        Me.optz_n.AutoSize = True
        Me.optz_n.Location = New System.Drawing.Point(42, 3)
        Me.optz_n.Name = "optz_n"
        Me.optz_n.Size = New System.Drawing.Size(30, 20)
        Me.optz_n.TabIndex = 39
        Me.optz_n.TabStop = True
        Me.optz_n.Tag = "z-"
        Me.optz_n.Text = "-"
        '
        'optz_p
        '
        Me.optz_p.AutoSize = True
        Me.optz_p.Location = New System.Drawing.Point(3, 3)
        Me.optz_p.Name = "optz_p"
        Me.optz_p.Size = New System.Drawing.Size(33, 20)
        Me.optz_p.TabIndex = 38
        Me.optz_p.TabStop = True
        Me.optz_p.Tag = "z+"
        Me.optz_p.Text = "+"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(256, 100)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(19, 16)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = " Z"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(254, 71)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(20, 16)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = " Y"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(254, 42)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(19, 16)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = " X"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(108, 16)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Home sequence"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(203, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(41, 16)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "mm/s"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(203, 98)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(41, 16)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "mm/s"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(203, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 16)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "mm/s²"
        '
        'l
        '
        Me.l.AutoSize = True
        Me.l.Location = New System.Drawing.Point(4, 98)
        Me.l.Name = "l"
        Me.l.Size = New System.Drawing.Size(85, 16)
        Me.l.TabIndex = 22
        Me.l.Text = "Fast Velocity"
        Me.l.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(33, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Velocity"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 16)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Acceleration"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.optz_n)
        Me.Frame4.Controls.Add(Me.optz_p)
        Me.Frame4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame4.Location = New System.Drawing.Point(279, 95)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(75, 26)
        Me.Frame4.TabIndex = 37
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(279, 18)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(61, 16)
        Me.Label14.TabIndex = 64
        Me.Label14.Text = "Direction"
        '
        'Frame3
        '
        Me.Frame3.AutoSize = True
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.opty_n)
        Me.Frame3.Controls.Add(Me.opty_p)
        Me.Frame3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame3.Location = New System.Drawing.Point(279, 66)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(75, 26)
        Me.Frame3.TabIndex = 34
        '
        'txtRVel
        '
        Me.txtRVel.AutoIncrement = True
        Me.txtRVel.DecimalPlaces = 3
        Me.txtRVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtRVel.Location = New System.Drawing.Point(95, 69)
        Me.txtRVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtRVel.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.txtRVel.Name = "txtRVel"
        Me.txtRVel.Size = New System.Drawing.Size(102, 22)
        Me.txtRVel.TabIndex = 71
        Me.txtRVel.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'txtRAcc
        '
        Me.txtRAcc.AutoIncrement = True
        Me.txtRAcc.DecimalPlaces = 3
        Me.txtRAcc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRAcc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtRAcc.Location = New System.Drawing.Point(95, 40)
        Me.txtRAcc.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtRAcc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.txtRAcc.Name = "txtRAcc"
        Me.txtRAcc.Size = New System.Drawing.Size(102, 22)
        Me.txtRAcc.TabIndex = 70
        Me.txtRAcc.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Frame6
        '
        Me.Frame6.AutoSize = True
        Me.Frame6.BackColor = System.Drawing.SystemColors.Control
        Me.Frame6.Controls.Add(Me.optr_p)
        Me.Frame6.Controls.Add(Me.optr_n)
        Me.Frame6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Frame6.Location = New System.Drawing.Point(279, 37)
        Me.Frame6.Name = "Frame6"
        Me.Frame6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame6.Size = New System.Drawing.Size(75, 26)
        Me.Frame6.TabIndex = 72
        '
        'optr_p
        '
        Me.optr_p.AutoSize = True
        Me.optr_p.Location = New System.Drawing.Point(3, 3)
        Me.optr_p.Name = "optr_p"
        Me.optr_p.Size = New System.Drawing.Size(33, 20)
        Me.optr_p.TabIndex = 58
        Me.optr_p.TabStop = True
        Me.optr_p.Tag = "r+"
        Me.optr_p.Text = "+"
        '
        'optr_n
        '
        Me.optr_n.AutoSize = True
        Me.optr_n.Location = New System.Drawing.Point(42, 3)
        Me.optr_n.Name = "optr_n"
        Me.optr_n.Size = New System.Drawing.Size(30, 20)
        Me.optr_n.TabIndex = 57
        Me.optr_n.TabStop = True
        Me.optr_n.Tag = "r-"
        Me.optr_n.Text = "-"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(203, 42)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(42, 16)
        Me.Label27.TabIndex = 77
        Me.Label27.Text = "rev/s²"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(206, 71)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(38, 16)
        Me.Label26.TabIndex = 76
        Me.Label26.Text = "rev/s"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(255, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(18, 16)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "R"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'gbXYZ
        '
        Me.gbXYZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbXYZ.Controls.Add(Me.lblTheoreticalDistance)
        Me.gbXYZ.Controls.Add(Me.nudOffsetX)
        Me.gbXYZ.Controls.Add(Me.nudOffsetY)
        Me.gbXYZ.Controls.Add(Me.nudOffsetZ)
        Me.gbXYZ.Controls.Add(Me.Label18)
        Me.gbXYZ.Controls.Add(Me.nudPostMoveX)
        Me.gbXYZ.Controls.Add(Me.nudPostMoveY)
        Me.gbXYZ.Controls.Add(Me.nudPostMoveZ)
        Me.gbXYZ.Controls.Add(Me.Label17)
        Me.gbXYZ.Controls.Add(Me.txtAcc)
        Me.gbXYZ.Controls.Add(Me.Label1)
        Me.gbXYZ.Controls.Add(Me.Label2)
        Me.gbXYZ.Controls.Add(Me.l)
        Me.gbXYZ.Controls.Add(Me.Label4)
        Me.gbXYZ.Controls.Add(Me.Label5)
        Me.gbXYZ.Controls.Add(Me.Label6)
        Me.gbXYZ.Controls.Add(Me.Label9)
        Me.gbXYZ.Controls.Add(Me.Label10)
        Me.gbXYZ.Controls.Add(Me.Label11)
        Me.gbXYZ.Controls.Add(Me.txtVel)
        Me.gbXYZ.Controls.Add(Me.txtFastVel)
        Me.gbXYZ.Controls.Add(Me.Frame2)
        Me.gbXYZ.Controls.Add(Me.Frame3)
        Me.gbXYZ.Controls.Add(Me.Label14)
        Me.gbXYZ.Controls.Add(Me.Frame4)
        Me.gbXYZ.Location = New System.Drawing.Point(6, 51)
        Me.gbXYZ.Name = "gbXYZ"
        Me.gbXYZ.Size = New System.Drawing.Size(538, 148)
        Me.gbXYZ.TabIndex = 78
        Me.gbXYZ.TabStop = False
        Me.gbXYZ.Text = "X Y Z"
        '
        'nudOffsetX
        '
        Me.nudOffsetX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetX.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudOffsetX.Location = New System.Drawing.Point(351, 40)
        Me.nudOffsetX.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudOffsetX.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudOffsetX.Name = "nudOffsetX"
        Me.nudOffsetX.Size = New System.Drawing.Size(79, 22)
        Me.nudOffsetX.TabIndex = 70
        Me.nudOffsetX.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudOffsetY
        '
        Me.nudOffsetY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetY.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudOffsetY.Location = New System.Drawing.Point(351, 69)
        Me.nudOffsetY.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudOffsetY.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudOffsetY.Name = "nudOffsetY"
        Me.nudOffsetY.Size = New System.Drawing.Size(79, 22)
        Me.nudOffsetY.TabIndex = 71
        Me.nudOffsetY.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudOffsetZ
        '
        Me.nudOffsetZ.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetZ.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudOffsetZ.Location = New System.Drawing.Point(351, 97)
        Me.nudOffsetZ.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudOffsetZ.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudOffsetZ.Name = "nudOffsetZ"
        Me.nudOffsetZ.Size = New System.Drawing.Size(79, 22)
        Me.nudOffsetZ.TabIndex = 72
        Me.nudOffsetZ.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(357, 18)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 16)
        Me.Label18.TabIndex = 69
        Me.Label18.Text = "offset [mm]"
        '
        'nudPostMoveX
        '
        Me.nudPostMoveX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPostMoveX.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPostMoveX.Location = New System.Drawing.Point(447, 40)
        Me.nudPostMoveX.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudPostMoveX.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudPostMoveX.Name = "nudPostMoveX"
        Me.nudPostMoveX.Size = New System.Drawing.Size(79, 22)
        Me.nudPostMoveX.TabIndex = 66
        Me.nudPostMoveX.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudPostMoveY
        '
        Me.nudPostMoveY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPostMoveY.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPostMoveY.Location = New System.Drawing.Point(447, 69)
        Me.nudPostMoveY.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudPostMoveY.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudPostMoveY.Name = "nudPostMoveY"
        Me.nudPostMoveY.Size = New System.Drawing.Size(79, 22)
        Me.nudPostMoveY.TabIndex = 67
        Me.nudPostMoveY.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudPostMoveZ
        '
        Me.nudPostMoveZ.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPostMoveZ.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPostMoveZ.Location = New System.Drawing.Point(447, 97)
        Me.nudPostMoveZ.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudPostMoveZ.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudPostMoveZ.Name = "nudPostMoveZ"
        Me.nudPostMoveZ.Size = New System.Drawing.Size(79, 22)
        Me.nudPostMoveZ.TabIndex = 68
        Me.nudPostMoveZ.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(433, 18)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(105, 16)
        Me.Label17.TabIndex = 65
        Me.Label17.Text = "post-move [mm]"
        '
        'nudOffsetM11
        '
        Me.nudOffsetM11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetM11.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudOffsetM11.Location = New System.Drawing.Point(351, 40)
        Me.nudOffsetM11.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudOffsetM11.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudOffsetM11.Name = "nudOffsetM11"
        Me.nudOffsetM11.Size = New System.Drawing.Size(79, 22)
        Me.nudOffsetM11.TabIndex = 70
        Me.nudOffsetM11.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudOffsetM12
        '
        Me.nudOffsetM12.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetM12.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudOffsetM12.Location = New System.Drawing.Point(351, 40)
        Me.nudOffsetM12.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudOffsetM12.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudOffsetM12.Name = "nudOffsetM12"
        Me.nudOffsetM12.Size = New System.Drawing.Size(79, 22)
        Me.nudOffsetM12.TabIndex = 70
        Me.nudOffsetM12.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudPostMoveM11
        '
        Me.nudPostMoveM11.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudPostMoveM11.Location = New System.Drawing.Point(447, 40)
        Me.nudPostMoveM11.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudPostMoveM11.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudPostMoveM11.Name = "nudPostMoveM11"
        Me.nudPostMoveM11.Size = New System.Drawing.Size(79, 22)
        Me.nudPostMoveM11.TabIndex = 78
        Me.nudPostMoveM11.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudPostMoveM12
        '
        Me.nudPostMoveM12.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudPostMoveM12.Location = New System.Drawing.Point(447, 40)
        Me.nudPostMoveM12.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudPostMoveM12.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudPostMoveM12.Name = "nudPostMoveM12"
        Me.nudPostMoveM12.Size = New System.Drawing.Size(79, 22)
        Me.nudPostMoveM12.TabIndex = 77
        Me.nudPostMoveM12.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'gbM11
        '
        Me.gbM11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbM11.Controls.Add(Me.Label39)
        Me.gbM11.Controls.Add(Me.Label38)
        Me.gbM11.Controls.Add(Me.nudM11HomeVelSlow)
        Me.gbM11.Controls.Add(Me.lblM11HomeFlag)
        Me.gbM11.Controls.Add(Me.lblM11Homed)
        Me.gbM11.Controls.Add(Me.btM11Home)
        Me.gbM11.Controls.Add(Me.nudM11Off)
        Me.gbM11.Controls.Add(Me.nudOffsetM11)
        Me.gbM11.Controls.Add(Me.nudPostMoveM11)
        Me.gbM11.Controls.Add(Me.Label21)
        Me.gbM11.Controls.Add(Me.Label22)
        Me.gbM11.Controls.Add(Me.nudM11Acc)
        Me.gbM11.Controls.Add(Me.Label23)
        Me.gbM11.Controls.Add(Me.Label24)
        Me.gbM11.Controls.Add(Me.Label28)
        Me.gbM11.Controls.Add(Me.Label30)
        Me.gbM11.Controls.Add(Me.Label31)
        Me.gbM11.Controls.Add(Me.nudM11Vel)
        Me.gbM11.Controls.Add(Me.Panel1)
        Me.gbM11.Controls.Add(Me.Label34)
        Me.gbM11.Location = New System.Drawing.Point(6, 51)
        Me.gbM11.Name = "gbM11"
        Me.gbM11.Size = New System.Drawing.Size(538, 129)
        Me.gbM11.TabIndex = 79
        Me.gbM11.TabStop = False
        Me.gbM11.Text = "M11"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(203, 98)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(38, 16)
        Me.Label39.TabIndex = 81
        Me.Label39.Text = "rev/s"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(4, 98)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(88, 16)
        Me.Label38.TabIndex = 80
        Me.Label38.Text = "Slow Velocity"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudM11HomeVelSlow
        '
        Me.nudM11HomeVelSlow.AutoIncrement = True
        Me.nudM11HomeVelSlow.DecimalPlaces = 3
        Me.nudM11HomeVelSlow.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM11HomeVelSlow.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudM11HomeVelSlow.Location = New System.Drawing.Point(98, 96)
        Me.nudM11HomeVelSlow.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudM11HomeVelSlow.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.nudM11HomeVelSlow.Name = "nudM11HomeVelSlow"
        Me.nudM11HomeVelSlow.Size = New System.Drawing.Size(102, 22)
        Me.nudM11HomeVelSlow.TabIndex = 79
        Me.nudM11HomeVelSlow.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'lblM11HomeFlag
        '
        Me.lblM11HomeFlag.AutoSize = True
        Me.lblM11HomeFlag.Location = New System.Drawing.Point(357, 96)
        Me.lblM11HomeFlag.Name = "lblM11HomeFlag"
        Me.lblM11HomeFlag.Size = New System.Drawing.Size(42, 16)
        Me.lblM11HomeFlag.TabIndex = 77
        Me.lblM11HomeFlag.Text = "False"
        '
        'lblM11Homed
        '
        Me.lblM11Homed.AutoSize = True
        Me.lblM11Homed.Location = New System.Drawing.Point(266, 96)
        Me.lblM11Homed.Name = "lblM11Homed"
        Me.lblM11Homed.Size = New System.Drawing.Size(81, 16)
        Me.lblM11Homed.TabIndex = 76
        Me.lblM11Homed.Text = "M11 homed:"
        '
        'btM11Home
        '
        Me.btM11Home.Location = New System.Drawing.Point(440, 93)
        Me.btM11Home.Name = "btM11Home"
        Me.btM11Home.Size = New System.Drawing.Size(90, 23)
        Me.btM11Home.TabIndex = 73
        Me.btM11Home.Text = "Home M11"
        Me.btM11Home.UseVisualStyleBackColor = True
        '
        'nudM11Off
        '
        Me.nudM11Off.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM11Off.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudM11Off.Location = New System.Drawing.Point(351, 40)
        Me.nudM11Off.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudM11Off.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudM11Off.Name = "nudM11Off"
        Me.nudM11Off.Size = New System.Drawing.Size(79, 22)
        Me.nudM11Off.TabIndex = 70
        Me.nudM11Off.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudM11Off.Visible = False
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(357, 18)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(70, 16)
        Me.Label21.TabIndex = 69
        Me.Label21.Text = "offset [rev]"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(433, 18)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(102, 16)
        Me.Label22.TabIndex = 65
        Me.Label22.Text = "post-move [rev]"
        '
        'nudM11Acc
        '
        Me.nudM11Acc.AutoIncrement = True
        Me.nudM11Acc.DecimalPlaces = 3
        Me.nudM11Acc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM11Acc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudM11Acc.Location = New System.Drawing.Point(98, 40)
        Me.nudM11Acc.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudM11Acc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudM11Acc.Name = "nudM11Acc"
        Me.nudM11Acc.Size = New System.Drawing.Size(102, 22)
        Me.nudM11Acc.TabIndex = 0
        Me.nudM11Acc.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(9, 42)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(83, 16)
        Me.Label23.TabIndex = 20
        Me.Label23.Text = "Acceleration"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(36, 71)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(56, 16)
        Me.Label24.TabIndex = 21
        Me.Label24.Text = "Velocity"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(203, 42)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(42, 16)
        Me.Label28.TabIndex = 23
        Me.Label28.Text = "rev/s²"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(203, 70)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(38, 16)
        Me.Label30.TabIndex = 25
        Me.Label30.Text = "rev/s"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(247, 42)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(33, 16)
        Me.Label31.TabIndex = 28
        Me.Label31.Text = "M11"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudM11Vel
        '
        Me.nudM11Vel.AutoIncrement = True
        Me.nudM11Vel.DecimalPlaces = 3
        Me.nudM11Vel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM11Vel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudM11Vel.Location = New System.Drawing.Point(98, 68)
        Me.nudM11Vel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudM11Vel.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.nudM11Vel.Name = "nudM11Vel"
        Me.nudM11Vel.Size = New System.Drawing.Size(102, 22)
        Me.nudM11Vel.TabIndex = 1
        Me.nudM11Vel.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.rbM11DirM)
        Me.Panel1.Controls.Add(Me.rbM11DirP)
        Me.Panel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel1.Location = New System.Drawing.Point(279, 37)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Panel1.Size = New System.Drawing.Size(75, 26)
        Me.Panel1.TabIndex = 31
        '
        'rbM11DirM
        '
        Me.rbM11DirM.AutoSize = True
        Me.rbM11DirM.Location = New System.Drawing.Point(42, 3)
        Me.rbM11DirM.Name = "rbM11DirM"
        Me.rbM11DirM.Size = New System.Drawing.Size(30, 20)
        Me.rbM11DirM.TabIndex = 33
        Me.rbM11DirM.TabStop = True
        Me.rbM11DirM.Tag = "m11-"
        Me.rbM11DirM.Text = "-"
        '
        'rbM11DirP
        '
        Me.rbM11DirP.AutoSize = True
        Me.rbM11DirP.Location = New System.Drawing.Point(3, 3)
        Me.rbM11DirP.Name = "rbM11DirP"
        Me.rbM11DirP.Size = New System.Drawing.Size(33, 20)
        Me.rbM11DirP.TabIndex = 32
        Me.rbM11DirP.TabStop = True
        Me.rbM11DirP.Tag = "m11+"
        Me.rbM11DirP.Text = "+"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(279, 18)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(61, 16)
        Me.Label34.TabIndex = 64
        Me.Label34.Text = "Direction"
        '
        'nudM12Off
        '
        Me.nudM12Off.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM12Off.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudM12Off.Location = New System.Drawing.Point(354, 40)
        Me.nudM12Off.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudM12Off.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudM12Off.Name = "nudM12Off"
        Me.nudM12Off.Size = New System.Drawing.Size(79, 22)
        Me.nudM12Off.TabIndex = 71
        Me.nudM12Off.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudM12Off.Visible = False
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(247, 42)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(36, 16)
        Me.Label32.TabIndex = 29
        Me.Label32.Text = " M12"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.Controls.Add(Me.rbM12DirM)
        Me.Panel2.Controls.Add(Me.rbM12DirP)
        Me.Panel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel2.Location = New System.Drawing.Point(282, 37)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Panel2.Size = New System.Drawing.Size(75, 26)
        Me.Panel2.TabIndex = 34
        '
        'rbM12DirM
        '
        Me.rbM12DirM.AutoSize = True
        Me.rbM12DirM.Location = New System.Drawing.Point(42, 3)
        Me.rbM12DirM.Name = "rbM12DirM"
        Me.rbM12DirM.Size = New System.Drawing.Size(30, 20)
        Me.rbM12DirM.TabIndex = 36
        Me.rbM12DirM.TabStop = True
        Me.rbM12DirM.Tag = "m12-"
        Me.rbM12DirM.Text = "-"
        '
        'rbM12DirP
        '
        Me.rbM12DirP.AutoSize = True
        Me.rbM12DirP.Location = New System.Drawing.Point(3, 3)
        Me.rbM12DirP.Name = "rbM12DirP"
        Me.rbM12DirP.Size = New System.Drawing.Size(33, 20)
        Me.rbM12DirP.TabIndex = 35
        Me.rbM12DirP.TabStop = True
        Me.rbM12DirP.Tag = "m12+"
        Me.rbM12DirP.Text = "+"
        '
        'gbR
        '
        Me.gbR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbR.Controls.Add(Me.lblTheoreticalDistanceR)
        Me.gbR.Controls.Add(Me.nudOffsetR)
        Me.gbR.Controls.Add(Me.Label19)
        Me.gbR.Controls.Add(Me.nudPostMoveR)
        Me.gbR.Controls.Add(Me.Label20)
        Me.gbR.Controls.Add(Me.Label12)
        Me.gbR.Controls.Add(Me.Label15)
        Me.gbR.Controls.Add(Me.Label16)
        Me.gbR.Controls.Add(Me.txtRFastVel)
        Me.gbR.Controls.Add(Me.Label13)
        Me.gbR.Controls.Add(Me.Label3)
        Me.gbR.Controls.Add(Me.txtRAcc)
        Me.gbR.Controls.Add(Me.Label7)
        Me.gbR.Controls.Add(Me.txtRVel)
        Me.gbR.Controls.Add(Me.Frame6)
        Me.gbR.Controls.Add(Me.Label26)
        Me.gbR.Controls.Add(Me.Label27)
        Me.gbR.Location = New System.Drawing.Point(6, 210)
        Me.gbR.Name = "gbR"
        Me.gbR.Size = New System.Drawing.Size(538, 146)
        Me.gbR.TabIndex = 79
        Me.gbR.TabStop = False
        Me.gbR.Text = "R"
        '
        'nudOffsetR
        '
        Me.nudOffsetR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetR.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudOffsetR.Location = New System.Drawing.Point(351, 40)
        Me.nudOffsetR.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudOffsetR.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudOffsetR.Name = "nudOffsetR"
        Me.nudOffsetR.Size = New System.Drawing.Size(79, 22)
        Me.nudOffsetR.TabIndex = 88
        Me.nudOffsetR.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudOffsetR.Visible = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(357, 18)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(73, 16)
        Me.Label19.TabIndex = 87
        Me.Label19.Text = "offset [mm]"
        Me.Label19.Visible = False
        '
        'nudPostMoveR
        '
        Me.nudPostMoveR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudPostMoveR.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPostMoveR.Location = New System.Drawing.Point(447, 40)
        Me.nudPostMoveR.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.nudPostMoveR.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nudPostMoveR.Name = "nudPostMoveR"
        Me.nudPostMoveR.Size = New System.Drawing.Size(79, 22)
        Me.nudPostMoveR.TabIndex = 86
        Me.nudPostMoveR.Value = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudPostMoveR.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(433, 18)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(105, 16)
        Me.Label20.TabIndex = 85
        Me.Label20.Text = "post-move [mm]"
        Me.Label20.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 42)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(83, 16)
        Me.Label12.TabIndex = 82
        Me.Label12.Text = "Acceleration"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(33, 71)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(56, 16)
        Me.Label15.TabIndex = 83
        Me.Label15.Text = "Velocity"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(4, 98)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(85, 16)
        Me.Label16.TabIndex = 84
        Me.Label16.Text = "Fast Velocity"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtRFastVel
        '
        Me.txtRFastVel.AutoIncrement = True
        Me.txtRFastVel.DecimalPlaces = 3
        Me.txtRFastVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRFastVel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtRFastVel.Location = New System.Drawing.Point(95, 96)
        Me.txtRFastVel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtRFastVel.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.txtRFastVel.Name = "txtRFastVel"
        Me.txtRFastVel.Size = New System.Drawing.Size(102, 22)
        Me.txtRFastVel.TabIndex = 79
        Me.txtRFastVel.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(206, 98)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(38, 16)
        Me.Label13.TabIndex = 81
        Me.Label13.Text = "rev/s"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(279, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 16)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "Direction"
        '
        'gbM12
        '
        Me.gbM12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbM12.Controls.Add(Me.Label42)
        Me.gbM12.Controls.Add(Me.Label41)
        Me.gbM12.Controls.Add(Me.nudM12HomeVelSlow)
        Me.gbM12.Controls.Add(Me.lblM12HomeFlag)
        Me.gbM12.Controls.Add(Me.lblM12Homed)
        Me.gbM12.Controls.Add(Me.btM12Home)
        Me.gbM12.Controls.Add(Me.Label25)
        Me.gbM12.Controls.Add(Me.Label29)
        Me.gbM12.Controls.Add(Me.nudM12Acc)
        Me.gbM12.Controls.Add(Me.nudM12Off)
        Me.gbM12.Controls.Add(Me.nudOffsetM12)
        Me.gbM12.Controls.Add(Me.nudPostMoveM12)
        Me.gbM12.Controls.Add(Me.Label33)
        Me.gbM12.Controls.Add(Me.Label35)
        Me.gbM12.Controls.Add(Me.Label36)
        Me.gbM12.Controls.Add(Me.Label37)
        Me.gbM12.Controls.Add(Me.nudM12Vel)
        Me.gbM12.Controls.Add(Me.Label40)
        Me.gbM12.Controls.Add(Me.Label32)
        Me.gbM12.Controls.Add(Me.Panel2)
        Me.gbM12.Location = New System.Drawing.Point(6, 186)
        Me.gbM12.Name = "gbM12"
        Me.gbM12.Size = New System.Drawing.Size(538, 133)
        Me.gbM12.TabIndex = 80
        Me.gbM12.TabStop = False
        Me.gbM12.Text = "M12"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(203, 98)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(38, 16)
        Me.Label42.TabIndex = 80
        Me.Label42.Text = "rev/s"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(4, 98)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(88, 16)
        Me.Label41.TabIndex = 79
        Me.Label41.Text = "Slow Velocity"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudM12HomeVelSlow
        '
        Me.nudM12HomeVelSlow.AutoIncrement = True
        Me.nudM12HomeVelSlow.DecimalPlaces = 3
        Me.nudM12HomeVelSlow.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM12HomeVelSlow.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudM12HomeVelSlow.Location = New System.Drawing.Point(98, 96)
        Me.nudM12HomeVelSlow.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudM12HomeVelSlow.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.nudM12HomeVelSlow.Name = "nudM12HomeVelSlow"
        Me.nudM12HomeVelSlow.Size = New System.Drawing.Size(102, 22)
        Me.nudM12HomeVelSlow.TabIndex = 78
        Me.nudM12HomeVelSlow.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'lblM12HomeFlag
        '
        Me.lblM12HomeFlag.AutoSize = True
        Me.lblM12HomeFlag.Location = New System.Drawing.Point(357, 99)
        Me.lblM12HomeFlag.Name = "lblM12HomeFlag"
        Me.lblM12HomeFlag.Size = New System.Drawing.Size(42, 16)
        Me.lblM12HomeFlag.TabIndex = 76
        Me.lblM12HomeFlag.Text = "False"
        '
        'lblM12Homed
        '
        Me.lblM12Homed.AutoSize = True
        Me.lblM12Homed.Location = New System.Drawing.Point(266, 99)
        Me.lblM12Homed.Name = "lblM12Homed"
        Me.lblM12Homed.Size = New System.Drawing.Size(81, 16)
        Me.lblM12Homed.TabIndex = 75
        Me.lblM12Homed.Text = "M12 homed:"
        '
        'btM12Home
        '
        Me.btM12Home.Location = New System.Drawing.Point(440, 94)
        Me.btM12Home.Name = "btM12Home"
        Me.btM12Home.Size = New System.Drawing.Size(90, 23)
        Me.btM12Home.TabIndex = 74
        Me.btM12Home.Text = "Home M12"
        Me.btM12Home.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(357, 18)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(70, 16)
        Me.Label25.TabIndex = 69
        Me.Label25.Text = "offset [rev]"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(433, 18)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(102, 16)
        Me.Label29.TabIndex = 65
        Me.Label29.Text = "post-move [rev]"
        '
        'nudM12Acc
        '
        Me.nudM12Acc.AutoIncrement = True
        Me.nudM12Acc.DecimalPlaces = 3
        Me.nudM12Acc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM12Acc.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudM12Acc.Location = New System.Drawing.Point(98, 40)
        Me.nudM12Acc.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudM12Acc.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudM12Acc.Name = "nudM12Acc"
        Me.nudM12Acc.Size = New System.Drawing.Size(102, 22)
        Me.nudM12Acc.TabIndex = 0
        Me.nudM12Acc.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(9, 42)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(83, 16)
        Me.Label33.TabIndex = 20
        Me.Label33.Text = "Acceleration"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(36, 71)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(56, 16)
        Me.Label35.TabIndex = 21
        Me.Label35.Text = "Velocity"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(203, 42)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(42, 16)
        Me.Label36.TabIndex = 23
        Me.Label36.Text = "rev/s²"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(203, 70)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(38, 16)
        Me.Label37.TabIndex = 25
        Me.Label37.Text = "rev/s"
        '
        'nudM12Vel
        '
        Me.nudM12Vel.AutoIncrement = True
        Me.nudM12Vel.DecimalPlaces = 3
        Me.nudM12Vel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudM12Vel.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudM12Vel.Location = New System.Drawing.Point(98, 68)
        Me.nudM12Vel.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudM12Vel.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.nudM12Vel.Name = "nudM12Vel"
        Me.nudM12Vel.Size = New System.Drawing.Size(102, 22)
        Me.nudM12Vel.TabIndex = 1
        Me.nudM12Vel.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(279, 18)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(61, 16)
        Me.Label40.TabIndex = 64
        Me.Label40.Text = "Direction"
        '
        'gbX2Y2
        '
        Me.gbX2Y2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbX2Y2.Controls.Add(Me.lblMaxErrorDiff)
        Me.gbX2Y2.Controls.Add(Me.nudMaxErrorDiff)
        Me.gbX2Y2.Controls.Add(Me.lblMaxErrorDiffU)
        Me.gbX2Y2.Controls.Add(Me.lblDiffRefMarksU)
        Me.gbX2Y2.Controls.Add(Me.txtDiffRefMarks)
        Me.gbX2Y2.Controls.Add(Me.lblDiffRefMarks)
        Me.gbX2Y2.Controls.Add(Me.cbHomeProcedure)
        Me.gbX2Y2.Controls.Add(Me.Label49)
        Me.gbX2Y2.Controls.Add(Me.lblSettlingTime)
        Me.gbX2Y2.Controls.Add(Me.lblOffsetRefMarks)
        Me.gbX2Y2.Controls.Add(Me.nudSettlingTime)
        Me.gbX2Y2.Controls.Add(Me.nudOffsetRefMarks)
        Me.gbX2Y2.Controls.Add(Me.lblOffsetRefMarksU)
        Me.gbX2Y2.Controls.Add(Me.lblSettlingTimeU)
        Me.gbX2Y2.Location = New System.Drawing.Point(6, 200)
        Me.gbX2Y2.Name = "gbX2Y2"
        Me.gbX2Y2.Size = New System.Drawing.Size(538, 162)
        Me.gbX2Y2.TabIndex = 81
        Me.gbX2Y2.TabStop = False
        Me.gbX2Y2.Text = "X2 / Y2"
        '
        'lblMaxErrorDiff
        '
        Me.lblMaxErrorDiff.AutoSize = True
        Me.lblMaxErrorDiff.Location = New System.Drawing.Point(146, 94)
        Me.lblMaxErrorDiff.Name = "lblMaxErrorDiff"
        Me.lblMaxErrorDiff.Size = New System.Drawing.Size(129, 16)
        Me.lblMaxErrorDiff.TabIndex = 89
        Me.lblMaxErrorDiff.Text = "Max Error Difference"
        Me.lblMaxErrorDiff.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudMaxErrorDiff
        '
        Me.nudMaxErrorDiff.DecimalPlaces = 3
        Me.nudMaxErrorDiff.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudMaxErrorDiff.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMaxErrorDiff.Location = New System.Drawing.Point(285, 92)
        Me.nudMaxErrorDiff.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudMaxErrorDiff.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudMaxErrorDiff.Name = "nudMaxErrorDiff"
        Me.nudMaxErrorDiff.Size = New System.Drawing.Size(102, 22)
        Me.nudMaxErrorDiff.TabIndex = 87
        Me.nudMaxErrorDiff.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'lblMaxErrorDiffU
        '
        Me.lblMaxErrorDiffU.AutoSize = True
        Me.lblMaxErrorDiffU.Location = New System.Drawing.Point(393, 94)
        Me.lblMaxErrorDiffU.Name = "lblMaxErrorDiffU"
        Me.lblMaxErrorDiffU.Size = New System.Drawing.Size(30, 16)
        Me.lblMaxErrorDiffU.TabIndex = 88
        Me.lblMaxErrorDiffU.Text = "mm"
        '
        'lblDiffRefMarksU
        '
        Me.lblDiffRefMarksU.AutoSize = True
        Me.lblDiffRefMarksU.Location = New System.Drawing.Point(393, 122)
        Me.lblDiffRefMarksU.Name = "lblDiffRefMarksU"
        Me.lblDiffRefMarksU.Size = New System.Drawing.Size(30, 16)
        Me.lblDiffRefMarksU.TabIndex = 86
        Me.lblDiffRefMarksU.Text = "mm"
        '
        'txtDiffRefMarks
        '
        Me.txtDiffRefMarks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDiffRefMarks.Location = New System.Drawing.Point(285, 120)
        Me.txtDiffRefMarks.Name = "txtDiffRefMarks"
        Me.txtDiffRefMarks.ReadOnly = True
        Me.txtDiffRefMarks.Size = New System.Drawing.Size(102, 22)
        Me.txtDiffRefMarks.TabIndex = 85
        '
        'lblDiffRefMarks
        '
        Me.lblDiffRefMarks.AutoSize = True
        Me.lblDiffRefMarks.Location = New System.Drawing.Point(110, 122)
        Me.lblDiffRefMarks.Name = "lblDiffRefMarks"
        Me.lblDiffRefMarks.Size = New System.Drawing.Size(169, 16)
        Me.lblDiffRefMarks.TabIndex = 84
        Me.lblDiffRefMarks.Text = "Difference reference marks"
        Me.lblDiffRefMarks.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbHomeProcedure
        '
        Me.cbHomeProcedure.BackColor = System.Drawing.SystemColors.Window
        Me.cbHomeProcedure.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbHomeProcedure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbHomeProcedure.Items.AddRange(New Object() {"Ref. Mark only on main axis", "Reserve", "Ref. Mark on each axis"})
        Me.cbHomeProcedure.Location = New System.Drawing.Point(206, 25)
        Me.cbHomeProcedure.Name = "cbHomeProcedure"
        Me.cbHomeProcedure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbHomeProcedure.Size = New System.Drawing.Size(284, 24)
        Me.cbHomeProcedure.TabIndex = 82
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(30, 28)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(155, 16)
        Me.Label49.TabIndex = 83
        Me.Label49.Text = "Reference Mark Settings"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSettlingTime
        '
        Me.lblSettlingTime.AutoSize = True
        Me.lblSettlingTime.Location = New System.Drawing.Point(200, 66)
        Me.lblSettlingTime.Name = "lblSettlingTime"
        Me.lblSettlingTime.Size = New System.Drawing.Size(80, 16)
        Me.lblSettlingTime.TabIndex = 82
        Me.lblSettlingTime.Text = "Settling time"
        Me.lblSettlingTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblOffsetRefMarks
        '
        Me.lblOffsetRefMarks.AutoSize = True
        Me.lblOffsetRefMarks.Location = New System.Drawing.Point(171, 66)
        Me.lblOffsetRefMarks.Name = "lblOffsetRefMarks"
        Me.lblOffsetRefMarks.Size = New System.Drawing.Size(109, 16)
        Me.lblOffsetRefMarks.TabIndex = 83
        Me.lblOffsetRefMarks.Text = "Offset Ref. Marks"
        Me.lblOffsetRefMarks.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nudSettlingTime
        '
        Me.nudSettlingTime.AutoIncrement = True
        Me.nudSettlingTime.DecimalPlaces = 3
        Me.nudSettlingTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudSettlingTime.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudSettlingTime.Location = New System.Drawing.Point(285, 64)
        Me.nudSettlingTime.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudSettlingTime.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.nudSettlingTime.Name = "nudSettlingTime"
        Me.nudSettlingTime.Size = New System.Drawing.Size(102, 22)
        Me.nudSettlingTime.TabIndex = 70
        Me.nudSettlingTime.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'nudOffsetRefMarks
        '
        Me.nudOffsetRefMarks.AutoIncrement = True
        Me.nudOffsetRefMarks.DecimalPlaces = 3
        Me.nudOffsetRefMarks.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudOffsetRefMarks.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudOffsetRefMarks.Location = New System.Drawing.Point(285, 64)
        Me.nudOffsetRefMarks.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudOffsetRefMarks.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.nudOffsetRefMarks.Name = "nudOffsetRefMarks"
        Me.nudOffsetRefMarks.Size = New System.Drawing.Size(102, 22)
        Me.nudOffsetRefMarks.TabIndex = 71
        Me.nudOffsetRefMarks.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'lblOffsetRefMarksU
        '
        Me.lblOffsetRefMarksU.AutoSize = True
        Me.lblOffsetRefMarksU.Location = New System.Drawing.Point(393, 66)
        Me.lblOffsetRefMarksU.Name = "lblOffsetRefMarksU"
        Me.lblOffsetRefMarksU.Size = New System.Drawing.Size(30, 16)
        Me.lblOffsetRefMarksU.TabIndex = 76
        Me.lblOffsetRefMarksU.Text = "mm"
        '
        'lblSettlingTimeU
        '
        Me.lblSettlingTimeU.AutoSize = True
        Me.lblSettlingTimeU.Location = New System.Drawing.Point(393, 66)
        Me.lblSettlingTimeU.Name = "lblSettlingTimeU"
        Me.lblSettlingTimeU.Size = New System.Drawing.Size(26, 16)
        Me.lblSettlingTimeU.TabIndex = 77
        Me.lblSettlingTimeU.Text = "ms"
        '
        'lblTheoreticalDistance
        '
        Me.lblTheoreticalDistance.AutoSize = True
        Me.lblTheoreticalDistance.Location = New System.Drawing.Point(6, 121)
        Me.lblTheoreticalDistance.Name = "lblTheoreticalDistance"
        Me.lblTheoreticalDistance.Size = New System.Drawing.Size(141, 16)
        Me.lblTheoreticalDistance.TabIndex = 90
        Me.lblTheoreticalDistance.Text = "Calc. Stop Distance: 0 "
        '
        'lblTheoreticalDistanceR
        '
        Me.lblTheoreticalDistanceR.AutoSize = True
        Me.lblTheoreticalDistanceR.Location = New System.Drawing.Point(6, 121)
        Me.lblTheoreticalDistanceR.Name = "lblTheoreticalDistanceR"
        Me.lblTheoreticalDistanceR.Size = New System.Drawing.Size(141, 16)
        Me.lblTheoreticalDistanceR.TabIndex = 89
        Me.lblTheoreticalDistanceR.Text = "Calc. Stop Distance: 0 "
        '
        'WizzardHome
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardHome"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        CType(Me.txtAcc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        CType(Me.txtFastVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        CType(Me.txtRVel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRAcc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame6.ResumeLayout(False)
        Me.Frame6.PerformLayout()
        Me.gbXYZ.ResumeLayout(False)
        Me.gbXYZ.PerformLayout()
        CType(Me.nudOffsetX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsetY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsetZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPostMoveX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPostMoveY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPostMoveZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsetM11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsetM12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPostMoveM11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPostMoveM12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbM11.ResumeLayout(False)
        Me.gbM11.PerformLayout()
        CType(Me.nudM11HomeVelSlow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudM11Off, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudM11Acc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudM11Vel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nudM12Off, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.gbR.ResumeLayout(False)
        Me.gbR.PerformLayout()
        CType(Me.nudOffsetR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPostMoveR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFastVel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbM12.ResumeLayout(False)
        Me.gbM12.PerformLayout()
        CType(Me.nudM12HomeVelSlow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudM12Acc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudM12Vel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbX2Y2.ResumeLayout(False)
        Me.gbX2Y2.PerformLayout()
        CType(Me.nudMaxErrorDiff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSettlingTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOffsetRefMarks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
