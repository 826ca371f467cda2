<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardJoystick
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Me.cmbZ = New System.Windows.Forms.ComboBox
Me.cmbY = New System.Windows.Forms.ComboBox
Me.cmbX = New System.Windows.Forms.ComboBox
Me._gauge_4 = New Vallerix.Cmm.Support.Forms.Colorful
Me._gauge_3 = New Vallerix.Cmm.Support.Forms.Colorful
Me._gauge_2 = New Vallerix.Cmm.Support.Forms.Colorful
Me.Label17 = New System.Windows.Forms.Label
Me.Label11 = New System.Windows.Forms.Label
Me._lbla_0 = New System.Windows.Forms.Label
Me.Label9 = New System.Windows.Forms.Label
Me.Label8 = New System.Windows.Forms.Label
Me.Label1 = New System.Windows.Forms.Label
Me._lbla_4 = New System.Windows.Forms.Label
Me.lbla = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
Me._lbla_3 = New System.Windows.Forms.Label
Me._lbla_2 = New System.Windows.Forms.Label
Me._lbla_1 = New System.Windows.Forms.Label
Me.Label7 = New System.Windows.Forms.Label
Me.Label6 = New System.Windows.Forms.Label
Me.Label5 = New System.Windows.Forms.Label
Me.Label4 = New System.Windows.Forms.Label
Me.Label3 = New System.Windows.Forms.Label
Me.Label2 = New System.Windows.Forms.Label
Me._gauge_0 = New Vallerix.Cmm.Support.Forms.Colorful
Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
Me._gauge_1 = New Vallerix.Cmm.Support.Forms.Colorful
Me.txtadGain = New Vallerix.Cmm.Support.Forms.NumericUpDown
Me.txtWindow = New Vallerix.Cmm.Support.Forms.NumericUpDown
Me.txtDefR = New System.Windows.Forms.Label
Me.txtDefZ = New System.Windows.Forms.Label
Me.txtDefY = New System.Windows.Forms.Label
Me.txtDefX = New System.Windows.Forms.Label
Me.FormJoy = New System.Windows.Forms.GroupBox
Me.lblMinAD = New System.Windows.Forms.Label
Me.lblMaxAD = New System.Windows.Forms.Label
Me.txtMinAD = New Vallerix.Cmm.Support.Forms.NumericUpDown
Me.txtMaxAD = New Vallerix.Cmm.Support.Forms.NumericUpDown
Me.txtAdGainZ = New Vallerix.Cmm.Support.Forms.NumericUpDown
Me.Label10 = New System.Windows.Forms.Label
Me.cbRbrake = New System.Windows.Forms.CheckBox
Me.cbVelOverride = New System.Windows.Forms.CheckBox
Me.cmbR = New System.Windows.Forms.ComboBox
Me.Frame4 = New System.Windows.Forms.GroupBox
Me.txtKey_SmartPad = New Vallerix.Cmm.Support.Forms.LabelInput
Me.lblSmartPadCon = New System.Windows.Forms.Label
Me.ButtonOutputItem1 = New ButtonOutputItem
Me.LabelInputItem4 = New LabelInputItem
Me.chkSoftware = New System.Windows.Forms.CheckBox
Me.LabelInputItem3 = New LabelInputItem
Me.LabelInputItem2 = New LabelInputItem
Me.LabelInputItem1 = New LabelInputItem
Me.txtKey_8 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_7 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_6 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_5 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_4 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_3 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_2 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.txtKey_1 = New Vallerix.Cmm.Support.Forms.LabelInput
Me.Label30 = New System.Windows.Forms.Label
Me.Label29 = New System.Windows.Forms.Label
Me.Label28 = New System.Windows.Forms.Label
Me.Label27 = New System.Windows.Forms.Label
Me.Label23 = New System.Windows.Forms.Label
Me.Label26 = New System.Windows.Forms.Label
Me.Label25 = New System.Windows.Forms.Label
Me.Label24 = New System.Windows.Forms.Label
Me.GroupBoxTitle.SuspendLayout()
CType(Me.lbla, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.txtadGain, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.txtWindow, System.ComponentModel.ISupportInitialize).BeginInit()
Me.FormJoy.SuspendLayout()
CType(Me.txtMinAD, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.txtMaxAD, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.txtAdGainZ, System.ComponentModel.ISupportInitialize).BeginInit()
Me.Frame4.SuspendLayout()
Me.SuspendLayout()
'
'GroupBoxTitle
'
Me.GroupBoxTitle.Controls.Add(Me.Frame4)
Me.GroupBoxTitle.Controls.Add(Me.FormJoy)
'
'cmbZ
'
Me.cmbZ.BackColor = System.Drawing.SystemColors.Window
Me.cmbZ.Cursor = System.Windows.Forms.Cursors.Default
Me.cmbZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cmbZ.Location = New System.Drawing.Point(166, 111)
Me.cmbZ.Name = "cmbZ"
Me.cmbZ.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmbZ.Size = New System.Drawing.Size(71, 24)
Me.cmbZ.TabIndex = 2
'
'cmbY
'
Me.cmbY.BackColor = System.Drawing.SystemColors.Window
Me.cmbY.Cursor = System.Windows.Forms.Cursors.Default
Me.cmbY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cmbY.Location = New System.Drawing.Point(166, 79)
Me.cmbY.Name = "cmbY"
Me.cmbY.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmbY.Size = New System.Drawing.Size(71, 24)
Me.cmbY.TabIndex = 1
'
'cmbX
'
Me.cmbX.BackColor = System.Drawing.SystemColors.Window
Me.cmbX.Cursor = System.Windows.Forms.Cursors.Default
Me.cmbX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cmbX.Location = New System.Drawing.Point(166, 47)
Me.cmbX.Name = "cmbX"
Me.cmbX.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmbX.Size = New System.Drawing.Size(71, 24)
Me.cmbX.TabIndex = 0
'
'_gauge_4
'
Me._gauge_4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me._gauge_4.Color = System.Drawing.Color.Yellow
Me._gauge_4.Location = New System.Drawing.Point(324, 144)
Me._gauge_4.Name = "_gauge_4"
Me._gauge_4.Size = New System.Drawing.Size(81, 17)
Me._gauge_4.TabIndex = 42
Me._gauge_4.Value = 0.0#
'
'_gauge_3
'
Me._gauge_3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me._gauge_3.Color = System.Drawing.Color.Yellow
Me._gauge_3.Location = New System.Drawing.Point(324, 112)
Me._gauge_3.Name = "_gauge_3"
Me._gauge_3.Size = New System.Drawing.Size(81, 17)
Me._gauge_3.TabIndex = 43
Me._gauge_3.Value = 0.0#
'
'_gauge_2
'
Me._gauge_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me._gauge_2.Color = System.Drawing.Color.Yellow
Me._gauge_2.Location = New System.Drawing.Point(324, 80)
Me._gauge_2.Name = "_gauge_2"
Me._gauge_2.Size = New System.Drawing.Size(81, 17)
Me._gauge_2.TabIndex = 44
Me._gauge_2.Value = 0.0#
'
'Label17
'
Me.Label17.AutoSize = True
Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
Me.Label17.Location = New System.Drawing.Point(396, 168)
Me.Label17.Name = "Label17"
Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label17.Size = New System.Drawing.Size(15, 16)
Me.Label17.TabIndex = 47
Me.Label17.Text = "1"
'
'Label11
'
Me.Label11.AutoSize = True
Me.Label11.Cursor = System.Windows.Forms.Cursors.Default
Me.Label11.Location = New System.Drawing.Point(324, 168)
Me.Label11.Name = "Label11"
Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label11.Size = New System.Drawing.Size(19, 16)
Me.Label11.TabIndex = 46
Me.Label11.Text = "-1"
'
'_lbla_0
'
Me._lbla_0.AutoSize = True
Me._lbla_0.BackColor = System.Drawing.SystemColors.Control
Me._lbla_0.Cursor = System.Windows.Forms.Cursors.Default
Me.lbla.SetIndex(Me._lbla_0, CType(0, Short))
Me._lbla_0.Location = New System.Drawing.Point(419, 222)
Me._lbla_0.Name = "_lbla_0"
Me._lbla_0.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._lbla_0.Size = New System.Drawing.Size(56, 16)
Me._lbla_0.TabIndex = 40
Me._lbla_0.Text = "Label11"
Me._lbla_0.Visible = False
'
'Label9
'
Me.Label9.AutoSize = True
Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
Me.Label9.Location = New System.Drawing.Point(101, 225)
Me.Label9.Name = "Label9"
Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label9.Size = New System.Drawing.Size(59, 16)
Me.Label9.TabIndex = 31
Me.Label9.Text = "AD-Gain"
Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'Label8
'
Me.Label8.AutoSize = True
Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
Me.Label8.Location = New System.Drawing.Point(1, 197)
Me.Label8.Name = "Label8"
Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label8.Size = New System.Drawing.Size(159, 16)
Me.Label8.TabIndex = 30
Me.Label8.Text = "Joystick Window [AD-Inc]"
Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'Label1
'
Me.Label1.AutoSize = True
Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
Me.Label1.Location = New System.Drawing.Point(157, 24)
Me.Label1.Name = "Label1"
Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label1.Size = New System.Drawing.Size(78, 16)
Me.Label1.TabIndex = 29
Me.Label1.Text = "Assignment"
'
'_lbla_4
'
Me._lbla_4.AutoSize = True
Me._lbla_4.Cursor = System.Windows.Forms.Cursors.Default
Me.lbla.SetIndex(Me._lbla_4, CType(4, Short))
Me._lbla_4.Location = New System.Drawing.Point(295, 145)
Me._lbla_4.Name = "_lbla_4"
Me._lbla_4.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._lbla_4.Size = New System.Drawing.Size(15, 16)
Me._lbla_4.TabIndex = 24
Me._lbla_4.Text = "4"
'
'_lbla_3
'
Me._lbla_3.AutoSize = True
Me._lbla_3.Cursor = System.Windows.Forms.Cursors.Default
Me.lbla.SetIndex(Me._lbla_3, CType(3, Short))
Me._lbla_3.Location = New System.Drawing.Point(295, 113)
Me._lbla_3.Name = "_lbla_3"
Me._lbla_3.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._lbla_3.Size = New System.Drawing.Size(15, 16)
Me._lbla_3.TabIndex = 23
Me._lbla_3.Text = "3"
'
'_lbla_2
'
Me._lbla_2.AutoSize = True
Me._lbla_2.Cursor = System.Windows.Forms.Cursors.Default
Me.lbla.SetIndex(Me._lbla_2, CType(2, Short))
Me._lbla_2.Location = New System.Drawing.Point(295, 81)
Me._lbla_2.Name = "_lbla_2"
Me._lbla_2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._lbla_2.Size = New System.Drawing.Size(15, 16)
Me._lbla_2.TabIndex = 22
Me._lbla_2.Text = "2"
'
'_lbla_1
'
Me._lbla_1.AutoSize = True
Me._lbla_1.Cursor = System.Windows.Forms.Cursors.Default
Me.lbla.SetIndex(Me._lbla_1, CType(1, Short))
Me._lbla_1.Location = New System.Drawing.Point(295, 49)
Me._lbla_1.Name = "_lbla_1"
Me._lbla_1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._lbla_1.Size = New System.Drawing.Size(15, 16)
Me._lbla_1.TabIndex = 21
Me._lbla_1.Text = "1"
'
'Label7
'
Me.Label7.AutoSize = True
Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
Me.Label7.Location = New System.Drawing.Point(299, 24)
Me.Label7.Name = "Label7"
Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label7.Size = New System.Drawing.Size(131, 16)
Me.Label7.TabIndex = 20
Me.Label7.Text = "Normed Axes Value "
'
'Label6
'
Me.Label6.AutoSize = True
Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
Me.Label6.Location = New System.Drawing.Point(56, 148)
Me.Label6.Name = "Label6"
Me.Label6.Size = New System.Drawing.Size(18, 16)
Me.Label6.TabIndex = 19
Me.Label6.Text = "R"
'
'Label5
'
Me.Label5.AutoSize = True
Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
Me.Label5.Location = New System.Drawing.Point(56, 116)
Me.Label5.Name = "Label5"
Me.Label5.Size = New System.Drawing.Size(16, 16)
Me.Label5.TabIndex = 18
Me.Label5.Text = "Z"
'
'Label4
'
Me.Label4.AutoSize = True
Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
Me.Label4.Location = New System.Drawing.Point(56, 84)
Me.Label4.Name = "Label4"
Me.Label4.Size = New System.Drawing.Size(17, 16)
Me.Label4.TabIndex = 17
Me.Label4.Text = "Y"
'
'Label3
'
Me.Label3.AutoSize = True
Me.Label3.Location = New System.Drawing.Point(56, 52)
Me.Label3.Name = "Label3"
Me.Label3.Size = New System.Drawing.Size(16, 16)
Me.Label3.TabIndex = 16
Me.Label3.Text = "X"
'
'Label2
'
Me.Label2.AutoSize = True
Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
Me.Label2.Location = New System.Drawing.Point(51, 24)
Me.Label2.Name = "Label2"
Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label2.Size = New System.Drawing.Size(88, 16)
Me.Label2.TabIndex = 15
Me.Label2.Text = "Joystick Input"
'
'_gauge_0
'
Me._gauge_0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me._gauge_0.Color = System.Drawing.Color.Yellow
Me._gauge_0.Location = New System.Drawing.Point(403, 222)
Me._gauge_0.Name = "_gauge_0"
Me._gauge_0.Size = New System.Drawing.Size(17, 25)
Me._gauge_0.TabIndex = 45
Me._gauge_0.Value = 0.0#
Me._gauge_0.Visible = False
'
'_gauge_1
'
Me._gauge_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me._gauge_1.Color = System.Drawing.Color.Yellow
Me._gauge_1.Location = New System.Drawing.Point(324, 48)
Me._gauge_1.Name = "_gauge_1"
Me._gauge_1.Size = New System.Drawing.Size(81, 17)
Me._gauge_1.TabIndex = 41
Me._gauge_1.Value = 0.0#
'
'txtadGain
'
Me.txtadGain.AutoIncrement = True
Me.txtadGain.DecimalPlaces = 1
Me.txtadGain.ForeColor = System.Drawing.SystemColors.WindowText
Me.txtadGain.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
Me.txtadGain.Location = New System.Drawing.Point(166, 223)
Me.txtadGain.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
Me.txtadGain.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
Me.txtadGain.Name = "txtadGain"
Me.txtadGain.Size = New System.Drawing.Size(71, 22)
Me.txtadGain.TabIndex = 5
Me.txtadGain.Value = New Decimal(New Integer() {1, 0, 0, 65536})
'
'txtWindow
'
Me.txtWindow.AutoIncrement = True
Me.txtWindow.DecimalPlaces = 1
Me.txtWindow.ForeColor = System.Drawing.SystemColors.WindowText
Me.txtWindow.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
Me.txtWindow.Location = New System.Drawing.Point(166, 195)
Me.txtWindow.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
Me.txtWindow.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
Me.txtWindow.Name = "txtWindow"
Me.txtWindow.Size = New System.Drawing.Size(71, 22)
Me.txtWindow.TabIndex = 4
Me.txtWindow.Value = New Decimal(New Integer() {1, 0, 0, 65536})
'
'txtDefR
'
Me.txtDefR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me.txtDefR.Location = New System.Drawing.Point(75, 144)
Me.txtDefR.Name = "txtDefR"
Me.txtDefR.Size = New System.Drawing.Size(41, 22)
Me.txtDefR.TabIndex = 28
'
'txtDefZ
'
Me.txtDefZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me.txtDefZ.Location = New System.Drawing.Point(75, 112)
Me.txtDefZ.Name = "txtDefZ"
Me.txtDefZ.Size = New System.Drawing.Size(41, 22)
Me.txtDefZ.TabIndex = 27
'
'txtDefY
'
Me.txtDefY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me.txtDefY.Location = New System.Drawing.Point(75, 80)
Me.txtDefY.Name = "txtDefY"
Me.txtDefY.Size = New System.Drawing.Size(41, 22)
Me.txtDefY.TabIndex = 26
'
'txtDefX
'
Me.txtDefX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
Me.txtDefX.Location = New System.Drawing.Point(75, 48)
Me.txtDefX.Name = "txtDefX"
Me.txtDefX.Size = New System.Drawing.Size(41, 22)
Me.txtDefX.TabIndex = 25
'
'FormJoy
'
Me.FormJoy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.FormJoy.BackColor = System.Drawing.SystemColors.Control
Me.FormJoy.Controls.Add(Me.lblMinAD)
Me.FormJoy.Controls.Add(Me.lblMaxAD)
Me.FormJoy.Controls.Add(Me.txtMinAD)
Me.FormJoy.Controls.Add(Me.txtMaxAD)
Me.FormJoy.Controls.Add(Me.txtAdGainZ)
Me.FormJoy.Controls.Add(Me.Label10)
Me.FormJoy.Controls.Add(Me.cbRbrake)
Me.FormJoy.Controls.Add(Me.cbVelOverride)
Me.FormJoy.Controls.Add(Me._gauge_0)
Me.FormJoy.Controls.Add(Me._gauge_1)
Me.FormJoy.Controls.Add(Me.txtadGain)
Me.FormJoy.Controls.Add(Me.txtWindow)
Me.FormJoy.Controls.Add(Me.txtDefR)
Me.FormJoy.Controls.Add(Me.txtDefZ)
Me.FormJoy.Controls.Add(Me.txtDefY)
Me.FormJoy.Controls.Add(Me.txtDefX)
Me.FormJoy.Controls.Add(Me.cmbR)
Me.FormJoy.Controls.Add(Me.cmbZ)
Me.FormJoy.Controls.Add(Me.cmbY)
Me.FormJoy.Controls.Add(Me.cmbX)
Me.FormJoy.Controls.Add(Me._gauge_4)
Me.FormJoy.Controls.Add(Me._gauge_3)
Me.FormJoy.Controls.Add(Me._gauge_2)
Me.FormJoy.Controls.Add(Me.Label17)
Me.FormJoy.Controls.Add(Me.Label11)
Me.FormJoy.Controls.Add(Me._lbla_0)
Me.FormJoy.Controls.Add(Me.Label9)
Me.FormJoy.Controls.Add(Me.Label8)
Me.FormJoy.Controls.Add(Me.Label1)
Me.FormJoy.Controls.Add(Me._lbla_4)
Me.FormJoy.Controls.Add(Me._lbla_3)
Me.FormJoy.Controls.Add(Me._lbla_2)
Me.FormJoy.Controls.Add(Me._lbla_1)
Me.FormJoy.Controls.Add(Me.Label7)
Me.FormJoy.Controls.Add(Me.Label6)
Me.FormJoy.Controls.Add(Me.Label5)
Me.FormJoy.Controls.Add(Me.Label4)
Me.FormJoy.Controls.Add(Me.Label3)
Me.FormJoy.Controls.Add(Me.Label2)
Me.FormJoy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.FormJoy.Location = New System.Drawing.Point(6, 21)
Me.FormJoy.Name = "FormJoy"
Me.FormJoy.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.FormJoy.Size = New System.Drawing.Size(538, 284)
Me.FormJoy.TabIndex = 33
Me.FormJoy.TabStop = False
Me.FormJoy.Text = "Adjustment"
'
'lblMinAD
'
Me.lblMinAD.AutoSize = True
Me.lblMinAD.Cursor = System.Windows.Forms.Cursors.Default
Me.lblMinAD.Location = New System.Drawing.Point(262, 197)
Me.lblMinAD.Name = "lblMinAD"
Me.lblMinAD.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblMinAD.Size = New System.Drawing.Size(52, 16)
Me.lblMinAD.TabIndex = 84
Me.lblMinAD.Text = "AD-Min"
Me.lblMinAD.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'lblMaxAD
'
Me.lblMaxAD.AutoSize = True
Me.lblMaxAD.Cursor = System.Windows.Forms.Cursors.Default
Me.lblMaxAD.Location = New System.Drawing.Point(262, 225)
Me.lblMaxAD.Name = "lblMaxAD"
Me.lblMaxAD.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.lblMaxAD.Size = New System.Drawing.Size(56, 16)
Me.lblMaxAD.TabIndex = 83
Me.lblMaxAD.Text = "AD-Max"
Me.lblMaxAD.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'txtMinAD
'
Me.txtMinAD.ForeColor = System.Drawing.Color.Red
Me.txtMinAD.Increment = New Decimal(New Integer() {1, 0, 0, 0})
Me.txtMinAD.Location = New System.Drawing.Point(324, 195)
Me.txtMinAD.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
Me.txtMinAD.Minimum = New Decimal(New Integer() {7, 0, 0, 0})
Me.txtMinAD.Name = "txtMinAD"
Me.txtMinAD.Size = New System.Drawing.Size(71, 22)
Me.txtMinAD.TabIndex = 82
Me.txtMinAD.Value = New Decimal(New Integer() {0, 0, 0, 0})
'
'txtMaxAD
'
Me.txtMaxAD.ForeColor = System.Drawing.Color.Red
Me.txtMaxAD.Increment = New Decimal(New Integer() {1, 0, 0, 0})
Me.txtMaxAD.Location = New System.Drawing.Point(324, 223)
Me.txtMaxAD.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
Me.txtMaxAD.Minimum = New Decimal(New Integer() {7, 0, 0, 0})
Me.txtMaxAD.Name = "txtMaxAD"
Me.txtMaxAD.Size = New System.Drawing.Size(71, 22)
Me.txtMaxAD.TabIndex = 81
Me.txtMaxAD.Value = New Decimal(New Integer() {0, 0, 0, 0})
'
'txtAdGainZ
'
Me.txtAdGainZ.AutoIncrement = True
Me.txtAdGainZ.DecimalPlaces = 1
Me.txtAdGainZ.ForeColor = System.Drawing.SystemColors.WindowText
Me.txtAdGainZ.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
Me.txtAdGainZ.Location = New System.Drawing.Point(166, 251)
Me.txtAdGainZ.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
Me.txtAdGainZ.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
Me.txtAdGainZ.Name = "txtAdGainZ"
Me.txtAdGainZ.Size = New System.Drawing.Size(71, 22)
Me.txtAdGainZ.TabIndex = 79
Me.txtAdGainZ.Value = New Decimal(New Integer() {1, 0, 0, 65536})
'
'Label10
'
Me.Label10.AutoSize = True
Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
Me.Label10.Location = New System.Drawing.Point(61, 253)
Me.Label10.Name = "Label10"
Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Label10.Size = New System.Drawing.Size(99, 16)
Me.Label10.TabIndex = 80
Me.Label10.Text = "AD-Gain Z-Axis"
Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
'
'cbRbrake
'
Me.cbRbrake.Appearance = System.Windows.Forms.Appearance.Button
Me.cbRbrake.Location = New System.Drawing.Point(424, 192)
Me.cbRbrake.Name = "cbRbrake"
Me.cbRbrake.Size = New System.Drawing.Size(108, 26)
Me.cbRbrake.TabIndex = 78
Me.cbRbrake.Text = "R Clamp"
Me.cbRbrake.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
Me.cbRbrake.Visible = False
'
'cbVelOverride
'
Me.cbVelOverride.AutoSize = True
Me.cbVelOverride.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
Me.cbVelOverride.Location = New System.Drawing.Point(261, 252)
Me.cbVelOverride.Name = "cbVelOverride"
Me.cbVelOverride.Size = New System.Drawing.Size(170, 20)
Me.cbVelOverride.TabIndex = 77
Me.cbVelOverride.Text = "Velocity Override Active"
Me.cbVelOverride.UseVisualStyleBackColor = True
'
'cmbR
'
Me.cmbR.BackColor = System.Drawing.SystemColors.Window
Me.cmbR.Cursor = System.Windows.Forms.Cursors.Default
Me.cmbR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
Me.cmbR.Location = New System.Drawing.Point(166, 143)
Me.cmbR.Name = "cmbR"
Me.cmbR.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.cmbR.Size = New System.Drawing.Size(71, 24)
Me.cmbR.TabIndex = 3
'
'Frame4
'
Me.Frame4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.Frame4.BackColor = System.Drawing.SystemColors.Control
Me.Frame4.Controls.Add(Me.txtKey_SmartPad)
Me.Frame4.Controls.Add(Me.lblSmartPadCon)
Me.Frame4.Controls.Add(Me.ButtonOutputItem1)
Me.Frame4.Controls.Add(Me.LabelInputItem4)
Me.Frame4.Controls.Add(Me.chkSoftware)
Me.Frame4.Controls.Add(Me.LabelInputItem3)
Me.Frame4.Controls.Add(Me.LabelInputItem2)
Me.Frame4.Controls.Add(Me.LabelInputItem1)
Me.Frame4.Controls.Add(Me.txtKey_8)
Me.Frame4.Controls.Add(Me.txtKey_7)
Me.Frame4.Controls.Add(Me.txtKey_6)
Me.Frame4.Controls.Add(Me.txtKey_5)
Me.Frame4.Controls.Add(Me.txtKey_4)
Me.Frame4.Controls.Add(Me.txtKey_3)
Me.Frame4.Controls.Add(Me.txtKey_2)
Me.Frame4.Controls.Add(Me.txtKey_1)
Me.Frame4.Controls.Add(Me.Label30)
Me.Frame4.Controls.Add(Me.Label29)
Me.Frame4.Controls.Add(Me.Label28)
Me.Frame4.Controls.Add(Me.Label27)
Me.Frame4.Controls.Add(Me.Label23)
Me.Frame4.Controls.Add(Me.Label26)
Me.Frame4.Controls.Add(Me.Label25)
Me.Frame4.Controls.Add(Me.Label24)
Me.Frame4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Frame4.Location = New System.Drawing.Point(6, 311)
Me.Frame4.Name = "Frame4"
Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.Frame4.Size = New System.Drawing.Size(538, 189)
Me.Frame4.TabIndex = 74
Me.Frame4.TabStop = False
Me.Frame4.Text = "I/O"
'
'txtKey_SmartPad
'
Me.txtKey_SmartPad.BackColor = System.Drawing.Color.Lime
Me.txtKey_SmartPad.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_SmartPad.InvertedLogic = False
Me.txtKey_SmartPad.InvertedLogicOutput = False
Me.txtKey_SmartPad.Location = New System.Drawing.Point(178, 157)
Me.txtKey_SmartPad.Name = "txtKey_SmartPad"
Me.txtKey_SmartPad.Size = New System.Drawing.Size(17, 22)
Me.txtKey_SmartPad.TabIndex = 79
Me.txtKey_SmartPad.Text = "1"
Me.txtKey_SmartPad.Value = CType(1, Short)
Me.txtKey_SmartPad.ValueOutput = CType(0, Short)
'
'lblSmartPadCon
'
Me.lblSmartPadCon.AutoSize = True
Me.lblSmartPadCon.Location = New System.Drawing.Point(25, 163)
Me.lblSmartPadCon.Name = "lblSmartPadCon"
Me.lblSmartPadCon.Size = New System.Drawing.Size(134, 16)
Me.lblSmartPadCon.TabIndex = 78
Me.lblSmartPadCon.Text = "SmartPad connected"
'
'ButtonOutputItem1
'
Me.ButtonOutputItem1.Enabled = False
Me.ButtonOutputItem1.ItemKey = "TERMINAL OUT 1"
Me.ButtonOutputItem1.Location = New System.Drawing.Point(15, 21)
Me.ButtonOutputItem1.Name = "ButtonOutputItem1"
Me.ButtonOutputItem1.Size = New System.Drawing.Size(220, 26)
Me.ButtonOutputItem1.TabIndex = 77
'
'LabelInputItem4
'
Me.LabelInputItem4.Enabled = False
Me.LabelInputItem4.ItemKey = "TERMINAL INPUT 3"
Me.LabelInputItem4.Location = New System.Drawing.Point(302, 117)
Me.LabelInputItem4.Name = "LabelInputItem4"
Me.LabelInputItem4.Size = New System.Drawing.Size(177, 26)
Me.LabelInputItem4.TabIndex = 72
'
'chkSoftware
'
Me.chkSoftware.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
Me.chkSoftware.AutoSize = True
Me.chkSoftware.Location = New System.Drawing.Point(365, 163)
Me.chkSoftware.Name = "chkSoftware"
Me.chkSoftware.Size = New System.Drawing.Size(167, 20)
Me.chkSoftware.TabIndex = 76
Me.chkSoftware.Text = "Control outputs by CMM"
Me.chkSoftware.UseVisualStyleBackColor = False
'
'LabelInputItem3
'
Me.LabelInputItem3.Enabled = False
Me.LabelInputItem3.ItemKey = "TERMINAL INPUT 2"
Me.LabelInputItem3.Location = New System.Drawing.Point(302, 85)
Me.LabelInputItem3.Name = "LabelInputItem3"
Me.LabelInputItem3.Size = New System.Drawing.Size(177, 26)
Me.LabelInputItem3.TabIndex = 71
'
'LabelInputItem2
'
Me.LabelInputItem2.Enabled = False
Me.LabelInputItem2.ItemKey = "TERMINAL INPUT 1"
Me.LabelInputItem2.Location = New System.Drawing.Point(302, 53)
Me.LabelInputItem2.Name = "LabelInputItem2"
Me.LabelInputItem2.Size = New System.Drawing.Size(177, 26)
Me.LabelInputItem2.TabIndex = 70
'
'LabelInputItem1
'
Me.LabelInputItem1.Enabled = False
Me.LabelInputItem1.ItemKey = "SLOW/FAST"
Me.LabelInputItem1.Location = New System.Drawing.Point(298, 21)
Me.LabelInputItem1.Name = "LabelInputItem1"
Me.LabelInputItem1.Size = New System.Drawing.Size(148, 26)
Me.LabelInputItem1.TabIndex = 69
'
'txtKey_8
'
Me.txtKey_8.BackColor = System.Drawing.Color.Lime
Me.txtKey_8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_8.InvertedLogic = False
Me.txtKey_8.InvertedLogicOutput = False
Me.txtKey_8.Location = New System.Drawing.Point(478, 68)
Me.txtKey_8.Name = "txtKey_8"
Me.txtKey_8.Size = New System.Drawing.Size(17, 22)
Me.txtKey_8.TabIndex = 65
Me.txtKey_8.Text = "1"
Me.txtKey_8.Value = CType(1, Short)
Me.txtKey_8.ValueOutput = CType(0, Short)
Me.txtKey_8.Visible = False
'
'txtKey_7
'
Me.txtKey_7.BackColor = System.Drawing.Color.Lime
Me.txtKey_7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_7.InvertedLogic = False
Me.txtKey_7.InvertedLogicOutput = False
Me.txtKey_7.Location = New System.Drawing.Point(478, 44)
Me.txtKey_7.Name = "txtKey_7"
Me.txtKey_7.Size = New System.Drawing.Size(17, 22)
Me.txtKey_7.TabIndex = 63
Me.txtKey_7.Text = "1"
Me.txtKey_7.Value = CType(1, Short)
Me.txtKey_7.ValueOutput = CType(0, Short)
Me.txtKey_7.Visible = False
'
'txtKey_6
'
Me.txtKey_6.BackColor = System.Drawing.Color.Lime
Me.txtKey_6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_6.InvertedLogic = False
Me.txtKey_6.InvertedLogicOutput = False
Me.txtKey_6.Location = New System.Drawing.Point(286, 92)
Me.txtKey_6.Name = "txtKey_6"
Me.txtKey_6.Size = New System.Drawing.Size(17, 22)
Me.txtKey_6.TabIndex = 61
Me.txtKey_6.Text = "1"
Me.txtKey_6.Value = CType(1, Short)
Me.txtKey_6.ValueOutput = CType(0, Short)
Me.txtKey_6.Visible = False
'
'txtKey_5
'
Me.txtKey_5.BackColor = System.Drawing.Color.Lime
Me.txtKey_5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_5.InvertedLogic = False
Me.txtKey_5.InvertedLogicOutput = False
Me.txtKey_5.Location = New System.Drawing.Point(286, 68)
Me.txtKey_5.Name = "txtKey_5"
Me.txtKey_5.Size = New System.Drawing.Size(17, 22)
Me.txtKey_5.TabIndex = 59
Me.txtKey_5.Text = "1"
Me.txtKey_5.Value = CType(1, Short)
Me.txtKey_5.ValueOutput = CType(0, Short)
Me.txtKey_5.Visible = False
'
'txtKey_4
'
Me.txtKey_4.BackColor = System.Drawing.Color.Lime
Me.txtKey_4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_4.InvertedLogic = False
Me.txtKey_4.InvertedLogicOutput = False
Me.txtKey_4.Location = New System.Drawing.Point(286, 44)
Me.txtKey_4.Name = "txtKey_4"
Me.txtKey_4.Size = New System.Drawing.Size(17, 22)
Me.txtKey_4.TabIndex = 57
Me.txtKey_4.Text = "1"
Me.txtKey_4.Value = CType(1, Short)
Me.txtKey_4.ValueOutput = CType(0, Short)
Me.txtKey_4.Visible = False
'
'txtKey_3
'
Me.txtKey_3.BackColor = System.Drawing.Color.Lime
Me.txtKey_3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_3.InvertedLogic = False
Me.txtKey_3.InvertedLogicOutput = False
Me.txtKey_3.Location = New System.Drawing.Point(115, 92)
Me.txtKey_3.Name = "txtKey_3"
Me.txtKey_3.Size = New System.Drawing.Size(17, 22)
Me.txtKey_3.TabIndex = 55
Me.txtKey_3.Text = "1"
Me.txtKey_3.Value = CType(1, Short)
Me.txtKey_3.ValueOutput = CType(0, Short)
Me.txtKey_3.Visible = False
'
'txtKey_2
'
Me.txtKey_2.BackColor = System.Drawing.Color.Lime
Me.txtKey_2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_2.InvertedLogic = False
Me.txtKey_2.InvertedLogicOutput = False
Me.txtKey_2.Location = New System.Drawing.Point(115, 68)
Me.txtKey_2.Name = "txtKey_2"
Me.txtKey_2.Size = New System.Drawing.Size(17, 22)
Me.txtKey_2.TabIndex = 53
Me.txtKey_2.Text = "1"
Me.txtKey_2.Value = CType(1, Short)
Me.txtKey_2.ValueOutput = CType(0, Short)
Me.txtKey_2.Visible = False
'
'txtKey_1
'
Me.txtKey_1.BackColor = System.Drawing.Color.Lime
Me.txtKey_1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
Me.txtKey_1.InvertedLogic = False
Me.txtKey_1.InvertedLogicOutput = False
Me.txtKey_1.Location = New System.Drawing.Point(115, 44)
Me.txtKey_1.Name = "txtKey_1"
Me.txtKey_1.Size = New System.Drawing.Size(17, 22)
Me.txtKey_1.TabIndex = 51
Me.txtKey_1.Text = "1"
Me.txtKey_1.Value = CType(1, Short)
Me.txtKey_1.ValueOutput = CType(0, Short)
Me.txtKey_1.Visible = False
'
'Label30
'
Me.Label30.AutoSize = True
Me.Label30.Location = New System.Drawing.Point(381, 70)
Me.Label30.Name = "Label30"
Me.Label30.Size = New System.Drawing.Size(69, 16)
Me.Label30.TabIndex = 66
Me.Label30.Text = "Key 8  (22)"
Me.Label30.Visible = False
'
'Label29
'
Me.Label29.AutoSize = True
Me.Label29.Location = New System.Drawing.Point(381, 46)
Me.Label29.Name = "Label29"
Me.Label29.Size = New System.Drawing.Size(69, 16)
Me.Label29.TabIndex = 64
Me.Label29.Text = "Key 7  (17)"
Me.Label29.Visible = False
'
'Label28
'
Me.Label28.AutoSize = True
Me.Label28.Location = New System.Drawing.Point(189, 94)
Me.Label28.Name = "Label28"
Me.Label28.Size = New System.Drawing.Size(69, 16)
Me.Label28.TabIndex = 62
Me.Label28.Text = "Key 6  (15)"
Me.Label28.Visible = False
'
'Label27
'
Me.Label27.AutoSize = True
Me.Label27.Location = New System.Drawing.Point(189, 70)
Me.Label27.Name = "Label27"
Me.Label27.Size = New System.Drawing.Size(69, 16)
Me.Label27.TabIndex = 60
Me.Label27.Text = "Key 5  (16)"
Me.Label27.Visible = False
'
'Label23
'
Me.Label23.AutoSize = True
Me.Label23.Location = New System.Drawing.Point(186, 46)
Me.Label23.Name = "Label23"
Me.Label23.Size = New System.Drawing.Size(72, 16)
Me.Label23.TabIndex = 58
Me.Label23.Text = "Key 4  ( 12)"
Me.Label23.Visible = False
'
'Label26
'
Me.Label26.AutoSize = True
Me.Label26.Location = New System.Drawing.Point(25, 93)
Me.Label26.Name = "Label26"
Me.Label26.Size = New System.Drawing.Size(69, 16)
Me.Label26.TabIndex = 56
Me.Label26.Text = "Key 3  (10)"
Me.Label26.Visible = False
'
'Label25
'
Me.Label25.AutoSize = True
Me.Label25.Location = New System.Drawing.Point(25, 70)
Me.Label25.Name = "Label25"
Me.Label25.Size = New System.Drawing.Size(62, 16)
Me.Label25.TabIndex = 54
Me.Label25.Text = "Key 2  (6)"
Me.Label25.Visible = False
'
'Label24
'
Me.Label24.AutoSize = True
Me.Label24.Location = New System.Drawing.Point(25, 46)
Me.Label24.Name = "Label24"
Me.Label24.Size = New System.Drawing.Size(62, 16)
Me.Label24.TabIndex = 52
Me.Label24.Text = "Key 1  (5)"
Me.Label24.Visible = False
'
'WizzardJoystick
'
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
Me.Name = "WizzardJoystick"
Me.GroupBoxTitle.ResumeLayout(False)
CType(Me.lbla, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.txtadGain, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.txtWindow, System.ComponentModel.ISupportInitialize).EndInit()
Me.FormJoy.ResumeLayout(False)
Me.FormJoy.PerformLayout()
CType(Me.txtMinAD, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.txtMaxAD, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.txtAdGainZ, System.ComponentModel.ISupportInitialize).EndInit()
Me.Frame4.ResumeLayout(False)
Me.Frame4.PerformLayout()
Me.ResumeLayout(False)

End Sub
    Public WithEvents cmbZ As System.Windows.Forms.ComboBox
	Public WithEvents cmbY As System.Windows.Forms.ComboBox
	Public WithEvents cmbX As System.Windows.Forms.ComboBox
	Public WithEvents _gauge_4 As Vallerix.Cmm.Support.Forms.Colorful
	Public WithEvents _gauge_3 As Vallerix.Cmm.Support.Forms.Colorful
	Public WithEvents _gauge_2 As Vallerix.Cmm.Support.Forms.Colorful
	Public WithEvents Label17 As System.Windows.Forms.Label
	Public WithEvents Label11 As System.Windows.Forms.Label
	Public WithEvents _lbla_0 As System.Windows.Forms.Label
	Public WithEvents lbla As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents Label9 As System.Windows.Forms.Label
	Public WithEvents Label8 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents _lbla_4 As System.Windows.Forms.Label
	Public WithEvents _lbla_3 As System.Windows.Forms.Label
	Public WithEvents _lbla_2 As System.Windows.Forms.Label
	Public WithEvents _lbla_1 As System.Windows.Forms.Label
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents _gauge_0 As Vallerix.Cmm.Support.Forms.Colorful
	Public WithEvents _gauge_1 As Vallerix.Cmm.Support.Forms.Colorful
	Public WithEvents txtadGain As Vallerix.Cmm.Support.Forms.NumericUpDown
	Public WithEvents txtWindow As Vallerix.Cmm.Support.Forms.NumericUpDown
	Public WithEvents txtDefR As System.Windows.Forms.Label
	Public WithEvents txtDefZ As System.Windows.Forms.Label
	Public WithEvents txtDefY As System.Windows.Forms.Label
	Public WithEvents txtDefX As System.Windows.Forms.Label
	Public WithEvents FormJoy As System.Windows.Forms.GroupBox
   Public WithEvents cmbR As System.Windows.Forms.ComboBox
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
    Private WithEvents txtKey_8 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_7 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_6 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_5 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_4 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_3 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_2 As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents txtKey_1 As Vallerix.Cmm.Support.Forms.LabelInput
    Public WithEvents Label30 As System.Windows.Forms.Label
    Public WithEvents Label29 As System.Windows.Forms.Label
    Public WithEvents Label28 As System.Windows.Forms.Label
    Public WithEvents Label27 As System.Windows.Forms.Label
    Public WithEvents Label23 As System.Windows.Forms.Label
    Public WithEvents Label26 As System.Windows.Forms.Label
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents Label24 As System.Windows.Forms.Label
    Public WithEvents chkSoftware As System.Windows.Forms.CheckBox
    Friend WithEvents cbVelOverride As System.Windows.Forms.CheckBox
    Private WithEvents cbRbrake As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOutputItem1 As ButtonOutputItem
    Friend WithEvents LabelInputItem4 As LabelInputItem
    Friend WithEvents LabelInputItem3 As LabelInputItem
    Friend WithEvents LabelInputItem2 As LabelInputItem
    Friend WithEvents LabelInputItem1 As LabelInputItem
    Public WithEvents txtAdGainZ As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents txtKey_SmartPad As Vallerix.Cmm.Support.Forms.LabelInput
    Friend WithEvents lblSmartPadCon As System.Windows.Forms.Label
    Friend WithEvents txtMinAD As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents txtMaxAD As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents lblMinAD As System.Windows.Forms.Label
    Public WithEvents lblMaxAD As System.Windows.Forms.Label
#End Region
End Class
