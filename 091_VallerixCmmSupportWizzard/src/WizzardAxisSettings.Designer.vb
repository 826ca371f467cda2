<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardAxisSettings
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtRes = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.lblResolution = New System.Windows.Forms.Label
        Me.gbScale = New System.Windows.Forms.GroupBox
        Me.txtRes2 = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.lblResolution2 = New System.Windows.Forms.Label
        Me.lblResolutionInc = New System.Windows.Forms.Label
        Me.cbDeactivateEXEFAIL = New System.Windows.Forms.CheckBox
        Me.txtResR = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.cbDriveMode = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.nudFel = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.lCurrentLimit = New System.Windows.Forms.Label
        Me.nudCurrentLimit = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.gbLimits = New System.Windows.Forms.GroupBox
        Me.nudI2TNom = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.nudI2TMax = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.cbFeedbackType = New System.Windows.Forms.ComboBox
        Me.lFeedbackType = New System.Windows.Forms.Label
        Me.gbMotorStatusIO = New System.Windows.Forms.GroupBox
        Me.LabelInputItem2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem
        Me.LabelInputItem3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem
        Me.LabelInputItem5 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem
        Me.LabelInputItem1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem
        Me.LabelInputItem6 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem
        Me.ButtonOutputItem11 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
        Me.LabelInputItem4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem
        Me.ButtonOutputItem12 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
        Me.gbI2TProtection = New System.Windows.Forms.GroupBox
        Me.nudI2TTime = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.gbStepper = New System.Windows.Forms.GroupBox
        Me.nudStepperHoldCurrent = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.nudStepperMoveCurrent = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.lblHoldCurrent = New System.Windows.Forms.Label
        Me.lblMoveCurrent = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.cbTachoVoltage = New System.Windows.Forms.ComboBox
        Me.GroupBoxTitle.SuspendLayout()
        CType(Me.txtRes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbScale.SuspendLayout()
        CType(Me.txtRes2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtResR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudFel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrentLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbLimits.SuspendLayout()
        CType(Me.nudI2TNom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudI2TMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbMotorStatusIO.SuspendLayout()
        Me.gbI2TProtection.SuspendLayout()
        CType(Me.nudI2TTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbStepper.SuspendLayout()
        CType(Me.nudStepperHoldCurrent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStepperMoveCurrent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.cbTachoVoltage)
        Me.GroupBoxTitle.Controls.Add(Me.Label10)
        Me.GroupBoxTitle.Controls.Add(Me.gbI2TProtection)
        Me.GroupBoxTitle.Controls.Add(Me.gbMotorStatusIO)
        Me.GroupBoxTitle.Controls.Add(Me.cbFeedbackType)
        Me.GroupBoxTitle.Controls.Add(Me.lFeedbackType)
        Me.GroupBoxTitle.Controls.Add(Me.cbDriveMode)
        Me.GroupBoxTitle.Controls.Add(Me.Label5)
        Me.GroupBoxTitle.Controls.Add(Me.gbLimits)
        Me.GroupBoxTitle.Controls.Add(Me.gbStepper)
        Me.GroupBoxTitle.Controls.Add(Me.gbScale)
        '
        'txtRes
        '
        Me.txtRes.DecimalPlaces = 4
        Me.txtRes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRes.HasChangesColoring = True
        Me.txtRes.Increment = New Decimal(New Integer() {5, 0, 0, 327680})
        Me.txtRes.Location = New System.Drawing.Point(229, 22)
        Me.txtRes.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtRes.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtRes.Name = "txtRes"
        Me.txtRes.Size = New System.Drawing.Size(107, 22)
        Me.txtRes.TabIndex = 1
        Me.txtRes.Value = New Decimal(New Integer() {1, 0, 0, 262144})
        '
        'lblResolution
        '
        Me.lblResolution.AutoSize = True
        Me.lblResolution.Location = New System.Drawing.Point(91, 24)
        Me.lblResolution.Name = "lblResolution"
        Me.lblResolution.Size = New System.Drawing.Size(126, 16)
        Me.lblResolution.TabIndex = 9
        Me.lblResolution.Text = "Resolution [mm/cts]"
        '
        'gbScale
        '
        Me.gbScale.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbScale.Controls.Add(Me.txtRes2)
        Me.gbScale.Controls.Add(Me.lblResolution2)
        Me.gbScale.Controls.Add(Me.lblResolutionInc)
        Me.gbScale.Controls.Add(Me.cbDeactivateEXEFAIL)
        Me.gbScale.Controls.Add(Me.txtResR)
        Me.gbScale.Controls.Add(Me.txtRes)
        Me.gbScale.Controls.Add(Me.lblResolution)
        Me.gbScale.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbScale.Location = New System.Drawing.Point(6, 47)
        Me.gbScale.Name = "gbScale"
        Me.gbScale.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbScale.Size = New System.Drawing.Size(538, 82)
        Me.gbScale.TabIndex = 12
        Me.gbScale.TabStop = False
        Me.gbScale.Text = "Scale"
        '
        'txtRes2
        '
        Me.txtRes2.DecimalPlaces = 4
        Me.txtRes2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRes2.HasChangesColoring = True
        Me.txtRes2.Increment = New Decimal(New Integer() {5, 0, 0, 327680})
        Me.txtRes2.Location = New System.Drawing.Point(229, 50)
        Me.txtRes2.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtRes2.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtRes2.Name = "txtRes2"
        Me.txtRes2.Size = New System.Drawing.Size(107, 22)
        Me.txtRes2.TabIndex = 15
        Me.txtRes2.Value = New Decimal(New Integer() {1, 0, 0, 262144})
        '
        'lblResolution2
        '
        Me.lblResolution2.AutoSize = True
        Me.lblResolution2.Location = New System.Drawing.Point(28, 52)
        Me.lblResolution2.Name = "lblResolution2"
        Me.lblResolution2.Size = New System.Drawing.Size(189, 16)
        Me.lblResolution2.TabIndex = 14
        Me.lblResolution2.Text = "Resolution 2nd Scale [mm/cts]"
        '
        'lblResolutionInc
        '
        Me.lblResolutionInc.AutoSize = True
        Me.lblResolutionInc.Location = New System.Drawing.Point(346, 24)
        Me.lblResolutionInc.Name = "lblResolutionInc"
        Me.lblResolutionInc.Size = New System.Drawing.Size(65, 16)
        Me.lblResolutionInc.TabIndex = 12
        Me.lblResolutionInc.Text = "x [cts/rev]"
        Me.lblResolutionInc.Visible = False
        '
        'cbDeactivateEXEFAIL
        '
        Me.cbDeactivateEXEFAIL.AutoSize = True
        Me.cbDeactivateEXEFAIL.Location = New System.Drawing.Point(342, 24)
        Me.cbDeactivateEXEFAIL.Name = "cbDeactivateEXEFAIL"
        Me.cbDeactivateEXEFAIL.Size = New System.Drawing.Size(183, 20)
        Me.cbDeactivateEXEFAIL.TabIndex = 11
        Me.cbDeactivateEXEFAIL.Text = "Deactivate EXE-FAIL input"
        Me.cbDeactivateEXEFAIL.UseVisualStyleBackColor = True
        '
        'txtResR
        '
        Me.txtResR.AutoIncrement = True
        Me.txtResR.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResR.HasChangesColoring = True
        Me.txtResR.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtResR.Location = New System.Drawing.Point(229, 22)
        Me.txtResR.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.txtResR.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtResR.Name = "txtResR"
        Me.txtResR.Size = New System.Drawing.Size(107, 22)
        Me.txtResR.TabIndex = 0
        Me.txtResR.Value = New Decimal(New Integer() {2000, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(83, 23)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(134, 16)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Nominal Current [mA]"
        Me.ToolTip1.SetToolTip(Me.Label7, "Limit/starting level for I2T integration")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(108, 51)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(109, 16)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Max Current [mA]"
        Me.ToolTip1.SetToolTip(Me.Label8, "Maximal current to calculate the maximal I2T" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "area above the nominal current")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(121, 79)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(96, 16)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Max Time [ms]"
        Me.ToolTip1.SetToolTip(Me.Label9, "Maximal time to calculate the maximal I2T" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "area above the nominal current")
        '
        'cbDriveMode
        '
        Me.cbDriveMode.BackColor = System.Drawing.SystemColors.Window
        Me.cbDriveMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbDriveMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDriveMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDriveMode.Items.AddRange(New Object() {"Internal Drive", "External Drive"})
        Me.cbDriveMode.Location = New System.Drawing.Point(235, 17)
        Me.cbDriveMode.Name = "cbDriveMode"
        Me.cbDriveMode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbDriveMode.Size = New System.Drawing.Size(107, 24)
        Me.cbDriveMode.TabIndex = 25
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(145, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(78, 16)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Drive Mode"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(92, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(129, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Following error [mm]"
        '
        'nudFel
        '
        Me.nudFel.AutoIncrement = True
        Me.nudFel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudFel.HasChangesColoring = True
        Me.nudFel.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudFel.Location = New System.Drawing.Point(229, 21)
        Me.nudFel.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudFel.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudFel.Name = "nudFel"
        Me.nudFel.Size = New System.Drawing.Size(107, 22)
        Me.nudFel.TabIndex = 1
        Me.nudFel.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lCurrentLimit
        '
        Me.lCurrentLimit.AutoSize = True
        Me.lCurrentLimit.Location = New System.Drawing.Point(107, 51)
        Me.lCurrentLimit.Name = "lCurrentLimit"
        Me.lCurrentLimit.Size = New System.Drawing.Size(114, 16)
        Me.lCurrentLimit.TabIndex = 12
        Me.lCurrentLimit.Text = "Peak current [mA]"
        '
        'nudCurrentLimit
        '
        Me.nudCurrentLimit.AutoIncrement = True
        Me.nudCurrentLimit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudCurrentLimit.HasChangesColoring = True
        Me.nudCurrentLimit.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudCurrentLimit.Location = New System.Drawing.Point(229, 49)
        Me.nudCurrentLimit.Maximum = New Decimal(New Integer() {12000, 0, 0, 0})
        Me.nudCurrentLimit.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudCurrentLimit.Name = "nudCurrentLimit"
        Me.nudCurrentLimit.Size = New System.Drawing.Size(107, 22)
        Me.nudCurrentLimit.TabIndex = 2
        Me.nudCurrentLimit.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'gbLimits
        '
        Me.gbLimits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLimits.Controls.Add(Me.nudCurrentLimit)
        Me.gbLimits.Controls.Add(Me.lCurrentLimit)
        Me.gbLimits.Controls.Add(Me.nudFel)
        Me.gbLimits.Controls.Add(Me.Label4)
        Me.gbLimits.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbLimits.Location = New System.Drawing.Point(6, 133)
        Me.gbLimits.Name = "gbLimits"
        Me.gbLimits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbLimits.Size = New System.Drawing.Size(538, 78)
        Me.gbLimits.TabIndex = 24
        Me.gbLimits.TabStop = False
        Me.gbLimits.Text = "Limits"
        '
        'nudI2TNom
        '
        Me.nudI2TNom.AutoIncrement = True
        Me.nudI2TNom.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudI2TNom.HasChangesColoring = True
        Me.nudI2TNom.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudI2TNom.Location = New System.Drawing.Point(228, 21)
        Me.nudI2TNom.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudI2TNom.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudI2TNom.Name = "nudI2TNom"
        Me.nudI2TNom.Size = New System.Drawing.Size(107, 22)
        Me.nudI2TNom.TabIndex = 14
        Me.nudI2TNom.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudI2TMax
        '
        Me.nudI2TMax.AutoIncrement = True
        Me.nudI2TMax.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudI2TMax.HasChangesColoring = True
        Me.nudI2TMax.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudI2TMax.Location = New System.Drawing.Point(228, 49)
        Me.nudI2TMax.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudI2TMax.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudI2TMax.Name = "nudI2TMax"
        Me.nudI2TMax.Size = New System.Drawing.Size(107, 22)
        Me.nudI2TMax.TabIndex = 13
        Me.nudI2TMax.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cbFeedbackType
        '
        Me.cbFeedbackType.BackColor = System.Drawing.SystemColors.Window
        Me.cbFeedbackType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbFeedbackType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFeedbackType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFeedbackType.Items.AddRange(New Object() {"Tacho", "Encoder Estimation"})
        Me.cbFeedbackType.Location = New System.Drawing.Point(235, 366)
        Me.cbFeedbackType.Name = "cbFeedbackType"
        Me.cbFeedbackType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbFeedbackType.Size = New System.Drawing.Size(148, 24)
        Me.cbFeedbackType.TabIndex = 29
        Me.cbFeedbackType.Visible = False
        '
        'lFeedbackType
        '
        Me.lFeedbackType.AutoSize = True
        Me.lFeedbackType.BackColor = System.Drawing.SystemColors.Control
        Me.lFeedbackType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lFeedbackType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lFeedbackType.Location = New System.Drawing.Point(67, 369)
        Me.lFeedbackType.Name = "lFeedbackType"
        Me.lFeedbackType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lFeedbackType.Size = New System.Drawing.Size(156, 16)
        Me.lFeedbackType.TabIndex = 30
        Me.lFeedbackType.Text = "Velocity Feedback Type"
        Me.lFeedbackType.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lFeedbackType.Visible = False
        '
        'gbMotorStatusIO
        '
        Me.gbMotorStatusIO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMotorStatusIO.Controls.Add(Me.LabelInputItem2)
        Me.gbMotorStatusIO.Controls.Add(Me.LabelInputItem3)
        Me.gbMotorStatusIO.Controls.Add(Me.LabelInputItem5)
        Me.gbMotorStatusIO.Controls.Add(Me.LabelInputItem1)
        Me.gbMotorStatusIO.Controls.Add(Me.LabelInputItem6)
        Me.gbMotorStatusIO.Controls.Add(Me.ButtonOutputItem11)
        Me.gbMotorStatusIO.Controls.Add(Me.LabelInputItem4)
        Me.gbMotorStatusIO.Controls.Add(Me.ButtonOutputItem12)
        Me.gbMotorStatusIO.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbMotorStatusIO.Location = New System.Drawing.Point(6, 396)
        Me.gbMotorStatusIO.Name = "gbMotorStatusIO"
        Me.gbMotorStatusIO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbMotorStatusIO.Size = New System.Drawing.Size(538, 87)
        Me.gbMotorStatusIO.TabIndex = 25
        Me.gbMotorStatusIO.TabStop = False
        Me.gbMotorStatusIO.Text = "Motor Status"
        '
        'LabelInputItem2
        '
        Me.LabelInputItem2.Enabled = False
        Me.LabelInputItem2.ItemKey = "IO IN 2"
        Me.LabelInputItem2.Location = New System.Drawing.Point(168, 21)
        Me.LabelInputItem2.Name = "LabelInputItem2"
        Me.LabelInputItem2.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem2.TabIndex = 99
        '
        'LabelInputItem3
        '
        Me.LabelInputItem3.Enabled = False
        Me.LabelInputItem3.ItemKey = "IO IN 3"
        Me.LabelInputItem3.Location = New System.Drawing.Point(363, 21)
        Me.LabelInputItem3.Name = "LabelInputItem3"
        Me.LabelInputItem3.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem3.TabIndex = 98
        '
        'LabelInputItem5
        '
        Me.LabelInputItem5.Enabled = False
        Me.LabelInputItem5.ItemKey = "IO IN 5"
        Me.LabelInputItem5.Location = New System.Drawing.Point(168, 21)
        Me.LabelInputItem5.Name = "LabelInputItem5"
        Me.LabelInputItem5.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem5.TabIndex = 95
        '
        'LabelInputItem1
        '
        Me.LabelInputItem1.Enabled = False
        Me.LabelInputItem1.ItemKey = "IO IN 1"
        Me.LabelInputItem1.Location = New System.Drawing.Point(6, 21)
        Me.LabelInputItem1.Name = "LabelInputItem1"
        Me.LabelInputItem1.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem1.TabIndex = 97
        '
        'LabelInputItem6
        '
        Me.LabelInputItem6.Enabled = False
        Me.LabelInputItem6.ItemKey = "IO IN 6"
        Me.LabelInputItem6.Location = New System.Drawing.Point(363, 21)
        Me.LabelInputItem6.Name = "LabelInputItem6"
        Me.LabelInputItem6.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem6.TabIndex = 94
        '
        'ButtonOutputItem11
        '
        Me.ButtonOutputItem11.Enabled = False
        Me.ButtonOutputItem11.ItemKey = "BRAKE 11"
        Me.ButtonOutputItem11.Location = New System.Drawing.Point(168, 53)
        Me.ButtonOutputItem11.Name = "ButtonOutputItem11"
        Me.ButtonOutputItem11.Size = New System.Drawing.Size(125, 26)
        Me.ButtonOutputItem11.TabIndex = 96
        '
        'LabelInputItem4
        '
        Me.LabelInputItem4.Enabled = False
        Me.LabelInputItem4.ItemKey = "IO IN 4"
        Me.LabelInputItem4.Location = New System.Drawing.Point(6, 21)
        Me.LabelInputItem4.Name = "LabelInputItem4"
        Me.LabelInputItem4.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem4.TabIndex = 93
        '
        'ButtonOutputItem12
        '
        Me.ButtonOutputItem12.Enabled = False
        Me.ButtonOutputItem12.ItemKey = "BRAKE 12"
        Me.ButtonOutputItem12.Location = New System.Drawing.Point(168, 53)
        Me.ButtonOutputItem12.Name = "ButtonOutputItem12"
        Me.ButtonOutputItem12.Size = New System.Drawing.Size(125, 26)
        Me.ButtonOutputItem12.TabIndex = 43
        '
        'gbI2TProtection
        '
        Me.gbI2TProtection.Controls.Add(Me.Label9)
        Me.gbI2TProtection.Controls.Add(Me.nudI2TTime)
        Me.gbI2TProtection.Controls.Add(Me.Label7)
        Me.gbI2TProtection.Controls.Add(Me.nudI2TNom)
        Me.gbI2TProtection.Controls.Add(Me.Label8)
        Me.gbI2TProtection.Controls.Add(Me.nudI2TMax)
        Me.gbI2TProtection.Location = New System.Drawing.Point(6, 217)
        Me.gbI2TProtection.Name = "gbI2TProteciton"
        Me.gbI2TProtection.Size = New System.Drawing.Size(537, 109)
        Me.gbI2TProtection.TabIndex = 31
        Me.gbI2TProtection.TabStop = False
        Me.gbI2TProtection.Text = "I2T Protection"
        Me.gbI2TProtection.Visible = False
        '
        'nudI2TTime
        '
        Me.nudI2TTime.AutoIncrement = True
        Me.nudI2TTime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudI2TTime.HasChangesColoring = True
        Me.nudI2TTime.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudI2TTime.Location = New System.Drawing.Point(228, 77)
        Me.nudI2TTime.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudI2TTime.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudI2TTime.Name = "nudI2TTime"
        Me.nudI2TTime.Size = New System.Drawing.Size(107, 22)
        Me.nudI2TTime.TabIndex = 17
        Me.nudI2TTime.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'gbStepper
        '
        Me.gbStepper.Controls.Add(Me.nudStepperHoldCurrent)
        Me.gbStepper.Controls.Add(Me.nudStepperMoveCurrent)
        Me.gbStepper.Controls.Add(Me.lblHoldCurrent)
        Me.gbStepper.Controls.Add(Me.lblMoveCurrent)
        Me.gbStepper.Location = New System.Drawing.Point(6, 217)
        Me.gbStepper.Name = "gbStepper"
        Me.gbStepper.Size = New System.Drawing.Size(538, 86)
        Me.gbStepper.TabIndex = 19
        Me.gbStepper.TabStop = False
        Me.gbStepper.Text = "Stepper Settings"
        '
        'nudStepperHoldCurrent
        '
        Me.nudStepperHoldCurrent.AutoIncrement = True
        Me.nudStepperHoldCurrent.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudStepperHoldCurrent.HasChangesColoring = True
        Me.nudStepperHoldCurrent.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudStepperHoldCurrent.Location = New System.Drawing.Point(228, 53)
        Me.nudStepperHoldCurrent.Maximum = New Decimal(New Integer() {12000, 0, 0, 0})
        Me.nudStepperHoldCurrent.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudStepperHoldCurrent.Name = "nudStepperHoldCurrent"
        Me.nudStepperHoldCurrent.Size = New System.Drawing.Size(107, 22)
        Me.nudStepperHoldCurrent.TabIndex = 15
        Me.nudStepperHoldCurrent.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'nudStepperMoveCurrent
        '
        Me.nudStepperMoveCurrent.AutoIncrement = True
        Me.nudStepperMoveCurrent.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudStepperMoveCurrent.HasChangesColoring = True
        Me.nudStepperMoveCurrent.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudStepperMoveCurrent.Location = New System.Drawing.Point(228, 25)
        Me.nudStepperMoveCurrent.Maximum = New Decimal(New Integer() {12000, 0, 0, 0})
        Me.nudStepperMoveCurrent.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudStepperMoveCurrent.Name = "nudStepperMoveCurrent"
        Me.nudStepperMoveCurrent.Size = New System.Drawing.Size(107, 22)
        Me.nudStepperMoveCurrent.TabIndex = 13
        Me.nudStepperMoveCurrent.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lblHoldCurrent
        '
        Me.lblHoldCurrent.AutoSize = True
        Me.lblHoldCurrent.Location = New System.Drawing.Point(106, 55)
        Me.lblHoldCurrent.Name = "lblHoldCurrent"
        Me.lblHoldCurrent.Size = New System.Drawing.Size(111, 16)
        Me.lblHoldCurrent.TabIndex = 14
        Me.lblHoldCurrent.Text = "Hold current [mA]"
        '
        'lblMoveCurrent
        '
        Me.lblMoveCurrent.AutoSize = True
        Me.lblMoveCurrent.Location = New System.Drawing.Point(103, 27)
        Me.lblMoveCurrent.Name = "lblMoveCurrent"
        Me.lblMoveCurrent.Size = New System.Drawing.Size(116, 16)
        Me.lblMoveCurrent.TabIndex = 13
        Me.lblMoveCurrent.Text = "Move current [mA]"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(61, 339)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(162, 16)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Tachometer Input Voltage"
        '
        'cbTachoVoltage
        '
        Me.cbTachoVoltage.BackColor = System.Drawing.SystemColors.Window
        Me.cbTachoVoltage.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbTachoVoltage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTachoVoltage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbTachoVoltage.Items.AddRange(New Object() {"±22V", "±53V"})
        Me.cbTachoVoltage.Location = New System.Drawing.Point(235, 336)
        Me.cbTachoVoltage.Name = "cbTachoVoltage"
        Me.cbTachoVoltage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbTachoVoltage.Size = New System.Drawing.Size(148, 24)
        Me.cbTachoVoltage.TabIndex = 33
        '
        'WizzardAxisSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardAxisSettings"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        CType(Me.txtRes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbScale.ResumeLayout(False)
        Me.gbScale.PerformLayout()
        CType(Me.txtRes2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtResR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudFel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrentLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbLimits.ResumeLayout(False)
        Me.gbLimits.PerformLayout()
        CType(Me.nudI2TNom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudI2TMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbMotorStatusIO.ResumeLayout(False)
        Me.gbI2TProtection.ResumeLayout(False)
        Me.gbI2TProtection.PerformLayout()
        CType(Me.nudI2TTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbStepper.ResumeLayout(False)
        Me.gbStepper.PerformLayout()
        CType(Me.nudStepperHoldCurrent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStepperMoveCurrent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lblResolution As System.Windows.Forms.Label
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents gbScale As System.Windows.Forms.GroupBox
    Public WithEvents cbDriveMode As System.Windows.Forms.ComboBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents txtResR As Vallerix.Cmm.Support.Forms.NumericUpDown
    Private WithEvents gbLimits As System.Windows.Forms.GroupBox
    Private WithEvents nudCurrentLimit As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents lCurrentLimit As System.Windows.Forms.Label
    Private WithEvents nudFel As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents gbMotorStatusIO As System.Windows.Forms.GroupBox
    Public WithEvents cbFeedbackType As System.Windows.Forms.ComboBox
    Public WithEvents lFeedbackType As System.Windows.Forms.Label
    Friend WithEvents ButtonOutputItem12 As ButtonOutputItem
    Friend WithEvents LabelInputItem5 As LabelInputItem
    Friend WithEvents LabelInputItem6 As LabelInputItem
    Friend WithEvents LabelInputItem4 As LabelInputItem
    Friend WithEvents LabelInputItem2 As LabelInputItem
    Friend WithEvents LabelInputItem3 As LabelInputItem
    Friend WithEvents LabelInputItem1 As LabelInputItem
    Friend WithEvents ButtonOutputItem11 As ButtonOutputItem
    Private WithEvents nudI2TNom As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents nudI2TMax As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents gbI2TProtection As System.Windows.Forms.GroupBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents nudI2TTime As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents cbTachoVoltage As System.Windows.Forms.ComboBox
    Friend WithEvents cbDeactivateEXEFAIL As System.Windows.Forms.CheckBox
    Private WithEvents txtRes As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents gbStepper As System.Windows.Forms.GroupBox
    Public WithEvents lblHoldCurrent As System.Windows.Forms.Label
    Public WithEvents lblMoveCurrent As System.Windows.Forms.Label
    Private WithEvents nudStepperHoldCurrent As Vallerix.Cmm.Support.Forms.NumericUpDown
    Private WithEvents nudStepperMoveCurrent As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents lblResolutionInc As System.Windows.Forms.Label
    Public WithEvents lblResolution2 As System.Windows.Forms.Label
    Private WithEvents txtRes2 As Vallerix.Cmm.Support.Forms.NumericUpDown

End Class
