<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardHardwareLimits
    Inherits WizzContent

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
        Me.gbExeInputs = New System.Windows.Forms.GroupBox()
        Me.liReadLimitP4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimitP3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimitP2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimitP1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.LabelInputItem10 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem11 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem12 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem7 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem8 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem9 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem5 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem6 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.gbLimitConfigurations = New System.Windows.Forms.GroupBox()
        Me.LcNone = New System.Windows.Forms.RadioButton()
        Me.LcExeLimit = New System.Windows.Forms.RadioButton()
        Me.LcHomeFlag = New System.Windows.Forms.RadioButton()
        Me.LcInverted = New System.Windows.Forms.RadioButton()
        Me.LcStandard = New System.Windows.Forms.RadioButton()
        Me.gbLimitInputs = New System.Windows.Forms.GroupBox()
        Me.tLimitsWarningDisabled = New System.Windows.Forms.CheckBox()
        Me.cbLimitBackMove = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bActivateLimits = New System.Windows.Forms.Button()
        Me.cbZn = New System.Windows.Forms.ComboBox()
        Me.cbZp = New System.Windows.Forms.ComboBox()
        Me.cbYn = New System.Windows.Forms.ComboBox()
        Me.cbYp = New System.Windows.Forms.ComboBox()
        Me.cbXn = New System.Windows.Forms.ComboBox()
        Me.cbXp = New System.Windows.Forms.ComboBox()
        Me.GroupBoxTitle.SuspendLayout()
        Me.gbExeInputs.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.gbLimitConfigurations.SuspendLayout()
        Me.gbLimitInputs.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.gbExeInputs)
        Me.GroupBoxTitle.Controls.Add(Me.Frame2)
        Me.GroupBoxTitle.Controls.Add(Me.gbLimitInputs)
        Me.GroupBoxTitle.Controls.Add(Me.gbLimitConfigurations)
        '
        'gbExeInputs
        '
        Me.gbExeInputs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbExeInputs.BackColor = System.Drawing.SystemColors.Control
        Me.gbExeInputs.Controls.Add(Me.liReadLimitP4)
        Me.gbExeInputs.Controls.Add(Me.liReadLimit4)
        Me.gbExeInputs.Controls.Add(Me.liReadLimitP3)
        Me.gbExeInputs.Controls.Add(Me.liReadLimit3)
        Me.gbExeInputs.Controls.Add(Me.liReadLimitP2)
        Me.gbExeInputs.Controls.Add(Me.liReadLimit2)
        Me.gbExeInputs.Controls.Add(Me.liReadLimitP1)
        Me.gbExeInputs.Controls.Add(Me.liReadLimit1)
        Me.gbExeInputs.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbExeInputs.Location = New System.Drawing.Point(340, 21)
        Me.gbExeInputs.Name = "gbExeInputs"
        Me.gbExeInputs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbExeInputs.Size = New System.Drawing.Size(204, 271)
        Me.gbExeInputs.TabIndex = 73
        Me.gbExeInputs.TabStop = False
        Me.gbExeInputs.Text = "Exe Input"
        '
        'liReadLimitP4
        '
        Me.liReadLimitP4.Enabled = False
        Me.liReadLimitP4.ItemKey = "READHEAD LIMITP 4"
        Me.liReadLimitP4.Location = New System.Drawing.Point(6, 237)
        Me.liReadLimitP4.Name = "liReadLimitP4"
        Me.liReadLimitP4.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimitP4.TabIndex = 109
        '
        'liReadLimit4
        '
        Me.liReadLimit4.Enabled = False
        Me.liReadLimit4.ItemKey = "READHEAD LIMIT 4"
        Me.liReadLimit4.Location = New System.Drawing.Point(6, 113)
        Me.liReadLimit4.Name = "liReadLimit4"
        Me.liReadLimit4.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimit4.TabIndex = 108
        '
        'liReadLimitP3
        '
        Me.liReadLimitP3.Enabled = False
        Me.liReadLimitP3.ItemKey = "READHEAD LIMITP 3"
        Me.liReadLimitP3.Location = New System.Drawing.Point(6, 206)
        Me.liReadLimitP3.Name = "liReadLimitP3"
        Me.liReadLimitP3.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimitP3.TabIndex = 107
        '
        'liReadLimit3
        '
        Me.liReadLimit3.Enabled = False
        Me.liReadLimit3.ItemKey = "READHEAD LIMIT 3"
        Me.liReadLimit3.Location = New System.Drawing.Point(6, 82)
        Me.liReadLimit3.Name = "liReadLimit3"
        Me.liReadLimit3.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimit3.TabIndex = 106
        '
        'liReadLimitP2
        '
        Me.liReadLimitP2.Enabled = False
        Me.liReadLimitP2.ItemKey = "READHEAD LIMITP 2"
        Me.liReadLimitP2.Location = New System.Drawing.Point(6, 175)
        Me.liReadLimitP2.Name = "liReadLimitP2"
        Me.liReadLimitP2.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimitP2.TabIndex = 105
        '
        'liReadLimit2
        '
        Me.liReadLimit2.Enabled = False
        Me.liReadLimit2.ItemKey = "READHEAD LIMIT 2"
        Me.liReadLimit2.Location = New System.Drawing.Point(6, 51)
        Me.liReadLimit2.Name = "liReadLimit2"
        Me.liReadLimit2.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimit2.TabIndex = 104
        '
        'liReadLimitP1
        '
        Me.liReadLimitP1.Enabled = False
        Me.liReadLimitP1.ItemKey = "READHEAD LIMITP 1"
        Me.liReadLimitP1.Location = New System.Drawing.Point(6, 144)
        Me.liReadLimitP1.Name = "liReadLimitP1"
        Me.liReadLimitP1.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimitP1.TabIndex = 103
        '
        'liReadLimit1
        '
        Me.liReadLimit1.Enabled = False
        Me.liReadLimit1.ItemKey = "READHEAD LIMIT 1"
        Me.liReadLimit1.Location = New System.Drawing.Point(6, 21)
        Me.liReadLimit1.Name = "liReadLimit1"
        Me.liReadLimit1.Size = New System.Drawing.Size(192, 26)
        Me.liReadLimit1.TabIndex = 102
        '
        'Frame2
        '
        Me.Frame2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.LabelInputItem10)
        Me.Frame2.Controls.Add(Me.LabelInputItem11)
        Me.Frame2.Controls.Add(Me.LabelInputItem12)
        Me.Frame2.Controls.Add(Me.LabelInputItem7)
        Me.Frame2.Controls.Add(Me.LabelInputItem8)
        Me.Frame2.Controls.Add(Me.LabelInputItem9)
        Me.Frame2.Controls.Add(Me.LabelInputItem4)
        Me.Frame2.Controls.Add(Me.LabelInputItem5)
        Me.Frame2.Controls.Add(Me.LabelInputItem6)
        Me.Frame2.Controls.Add(Me.LabelInputItem3)
        Me.Frame2.Controls.Add(Me.LabelInputItem2)
        Me.Frame2.Controls.Add(Me.LabelInputItem1)
        Me.Frame2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.Location = New System.Drawing.Point(6, 298)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(538, 146)
        Me.Frame2.TabIndex = 72
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Optional Input"
        '
        'LabelInputItem10
        '
        Me.LabelInputItem10.Enabled = False
        Me.LabelInputItem10.ItemKey = "REF. FLAG 4"
        Me.LabelInputItem10.Location = New System.Drawing.Point(363, 117)
        Me.LabelInputItem10.Name = "LabelInputItem10"
        Me.LabelInputItem10.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem10.TabIndex = 103
        '
        'LabelInputItem11
        '
        Me.LabelInputItem11.Enabled = False
        Me.LabelInputItem11.ItemKey = "LIMIT- 4"
        Me.LabelInputItem11.Location = New System.Drawing.Point(184, 117)
        Me.LabelInputItem11.Name = "LabelInputItem11"
        Me.LabelInputItem11.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem11.TabIndex = 102
        '
        'LabelInputItem12
        '
        Me.LabelInputItem12.Enabled = False
        Me.LabelInputItem12.ItemKey = "LIMIT+ 4"
        Me.LabelInputItem12.Location = New System.Drawing.Point(6, 117)
        Me.LabelInputItem12.Name = "LabelInputItem12"
        Me.LabelInputItem12.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem12.TabIndex = 101
        '
        'LabelInputItem7
        '
        Me.LabelInputItem7.Enabled = False
        Me.LabelInputItem7.ItemKey = "REF. FLAG 3"
        Me.LabelInputItem7.Location = New System.Drawing.Point(363, 85)
        Me.LabelInputItem7.Name = "LabelInputItem7"
        Me.LabelInputItem7.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem7.TabIndex = 100
        '
        'LabelInputItem8
        '
        Me.LabelInputItem8.Enabled = False
        Me.LabelInputItem8.ItemKey = "LIMIT- 3"
        Me.LabelInputItem8.Location = New System.Drawing.Point(184, 85)
        Me.LabelInputItem8.Name = "LabelInputItem8"
        Me.LabelInputItem8.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem8.TabIndex = 99
        '
        'LabelInputItem9
        '
        Me.LabelInputItem9.Enabled = False
        Me.LabelInputItem9.ItemKey = "LIMIT+ 3"
        Me.LabelInputItem9.Location = New System.Drawing.Point(6, 85)
        Me.LabelInputItem9.Name = "LabelInputItem9"
        Me.LabelInputItem9.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem9.TabIndex = 98
        '
        'LabelInputItem4
        '
        Me.LabelInputItem4.Enabled = False
        Me.LabelInputItem4.ItemKey = "REF. FLAG 2"
        Me.LabelInputItem4.Location = New System.Drawing.Point(363, 53)
        Me.LabelInputItem4.Name = "LabelInputItem4"
        Me.LabelInputItem4.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem4.TabIndex = 97
        '
        'LabelInputItem5
        '
        Me.LabelInputItem5.Enabled = False
        Me.LabelInputItem5.ItemKey = "LIMIT- 2"
        Me.LabelInputItem5.Location = New System.Drawing.Point(184, 53)
        Me.LabelInputItem5.Name = "LabelInputItem5"
        Me.LabelInputItem5.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem5.TabIndex = 96
        '
        'LabelInputItem6
        '
        Me.LabelInputItem6.Enabled = False
        Me.LabelInputItem6.ItemKey = "LIMIT+ 2"
        Me.LabelInputItem6.Location = New System.Drawing.Point(6, 53)
        Me.LabelInputItem6.Name = "LabelInputItem6"
        Me.LabelInputItem6.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem6.TabIndex = 95
        '
        'LabelInputItem3
        '
        Me.LabelInputItem3.Enabled = False
        Me.LabelInputItem3.ItemKey = "REF. FLAG 1"
        Me.LabelInputItem3.Location = New System.Drawing.Point(363, 21)
        Me.LabelInputItem3.Name = "LabelInputItem3"
        Me.LabelInputItem3.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem3.TabIndex = 94
        '
        'LabelInputItem2
        '
        Me.LabelInputItem2.Enabled = False
        Me.LabelInputItem2.ItemKey = "LIMIT- 1"
        Me.LabelInputItem2.Location = New System.Drawing.Point(184, 21)
        Me.LabelInputItem2.Name = "LabelInputItem2"
        Me.LabelInputItem2.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem2.TabIndex = 93
        '
        'LabelInputItem1
        '
        Me.LabelInputItem1.Enabled = False
        Me.LabelInputItem1.ItemKey = "LIMIT+ 1"
        Me.LabelInputItem1.Location = New System.Drawing.Point(6, 21)
        Me.LabelInputItem1.Name = "LabelInputItem1"
        Me.LabelInputItem1.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem1.TabIndex = 92
        '
        'gbLimitConfigurations
        '
        Me.gbLimitConfigurations.Controls.Add(Me.LcNone)
        Me.gbLimitConfigurations.Controls.Add(Me.LcExeLimit)
        Me.gbLimitConfigurations.Controls.Add(Me.LcHomeFlag)
        Me.gbLimitConfigurations.Controls.Add(Me.LcInverted)
        Me.gbLimitConfigurations.Controls.Add(Me.LcStandard)
        Me.gbLimitConfigurations.Location = New System.Drawing.Point(6, 21)
        Me.gbLimitConfigurations.Name = "gbLimitConfigurations"
        Me.gbLimitConfigurations.Size = New System.Drawing.Size(323, 271)
        Me.gbLimitConfigurations.TabIndex = 57
        Me.gbLimitConfigurations.TabStop = False
        Me.gbLimitConfigurations.Text = "Limit configurations"
        '
        'LcNone
        '
        Me.LcNone.AutoSize = True
        Me.LcNone.Location = New System.Drawing.Point(95, 25)
        Me.LcNone.Name = "LcNone"
        Me.LcNone.Size = New System.Drawing.Size(51, 17)
        Me.LcNone.TabIndex = 4
        Me.LcNone.TabStop = True
        Me.LcNone.Text = "None"
        Me.LcNone.UseVisualStyleBackColor = True
        '
        'LcExeLimit
        '
        Me.LcExeLimit.AutoSize = True
        Me.LcExeLimit.Enabled = False
        Me.LcExeLimit.Location = New System.Drawing.Point(95, 105)
        Me.LcExeLimit.Name = "LcExeLimit"
        Me.LcExeLimit.Size = New System.Drawing.Size(99, 17)
        Me.LcExeLimit.TabIndex = 3
        Me.LcExeLimit.TabStop = True
        Me.LcExeLimit.Text = "Readhead Limit"
        Me.LcExeLimit.UseVisualStyleBackColor = True
        '
        'LcHomeFlag
        '
        Me.LcHomeFlag.AutoSize = True
        Me.LcHomeFlag.Location = New System.Drawing.Point(95, 85)
        Me.LcHomeFlag.Name = "LcHomeFlag"
        Me.LcHomeFlag.Size = New System.Drawing.Size(98, 17)
        Me.LcHomeFlag.TabIndex = 2
        Me.LcHomeFlag.TabStop = True
        Me.LcHomeFlag.Text = "Reference Flag"
        Me.LcHomeFlag.UseVisualStyleBackColor = True
        '
        'LcInverted
        '
        Me.LcInverted.AutoSize = True
        Me.LcInverted.Location = New System.Drawing.Point(95, 65)
        Me.LcInverted.Name = "LcInverted"
        Me.LcInverted.Size = New System.Drawing.Size(64, 17)
        Me.LcInverted.TabIndex = 1
        Me.LcInverted.TabStop = True
        Me.LcInverted.Text = "Inverted"
        Me.LcInverted.UseVisualStyleBackColor = True
        '
        'LcStandard
        '
        Me.LcStandard.AutoSize = True
        Me.LcStandard.Location = New System.Drawing.Point(95, 45)
        Me.LcStandard.Name = "LcStandard"
        Me.LcStandard.Size = New System.Drawing.Size(68, 17)
        Me.LcStandard.TabIndex = 0
        Me.LcStandard.TabStop = True
        Me.LcStandard.Text = "Standard"
        Me.LcStandard.UseVisualStyleBackColor = True
        '
        'gbLimitInputs
        '
        Me.gbLimitInputs.Controls.Add(Me.tLimitsWarningDisabled)
        Me.gbLimitInputs.Controls.Add(Me.cbLimitBackMove)
        Me.gbLimitInputs.Controls.Add(Me.Label6)
        Me.gbLimitInputs.Controls.Add(Me.Label5)
        Me.gbLimitInputs.Controls.Add(Me.Label4)
        Me.gbLimitInputs.Controls.Add(Me.Label3)
        Me.gbLimitInputs.Controls.Add(Me.Label2)
        Me.gbLimitInputs.Controls.Add(Me.Label1)
        Me.gbLimitInputs.Controls.Add(Me.bActivateLimits)
        Me.gbLimitInputs.Controls.Add(Me.cbZn)
        Me.gbLimitInputs.Controls.Add(Me.cbZp)
        Me.gbLimitInputs.Controls.Add(Me.cbYn)
        Me.gbLimitInputs.Controls.Add(Me.cbYp)
        Me.gbLimitInputs.Controls.Add(Me.cbXn)
        Me.gbLimitInputs.Controls.Add(Me.cbXp)
        Me.gbLimitInputs.Location = New System.Drawing.Point(6, 21)
        Me.gbLimitInputs.Name = "gbLimitInputs"
        Me.gbLimitInputs.Size = New System.Drawing.Size(323, 271)
        Me.gbLimitInputs.TabIndex = 58
        Me.gbLimitInputs.TabStop = False
        Me.gbLimitInputs.Text = "Limit inputs"
        '
        'tLimitsWarningDisabled
        '
        Me.tLimitsWarningDisabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tLimitsWarningDisabled.Location = New System.Drawing.Point(134, 235)
        Me.tLimitsWarningDisabled.Name = "tLimitsWarningDisabled"
        Me.tLimitsWarningDisabled.Size = New System.Drawing.Size(181, 20)
        Me.tLimitsWarningDisabled.TabIndex = 70
        Me.tLimitsWarningDisabled.Text = "Limits warning disabled"
        '
        'cbLimitBackMove
        '
        Me.cbLimitBackMove.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbLimitBackMove.Location = New System.Drawing.Point(134, 211)
        Me.cbLimitBackMove.Name = "cbLimitBackMove"
        Me.cbLimitBackMove.Size = New System.Drawing.Size(181, 20)
        Me.cbLimitBackMove.TabIndex = 64
        Me.cbLimitBackMove.Text = "Enable backmove on limit"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(40, 171)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(20, 16)
        Me.Label6.TabIndex = 63
        Me.Label6.Text = "Z-"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(40, 141)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(23, 16)
        Me.Label5.TabIndex = 62
        Me.Label5.Text = "Z+"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(40, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 16)
        Me.Label4.TabIndex = 61
        Me.Label4.Text = "Y-"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 81)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(24, 16)
        Me.Label3.TabIndex = 60
        Me.Label3.Text = "Y+"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(40, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 16)
        Me.Label2.TabIndex = 59
        Me.Label2.Text = "X-"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(23, 16)
        Me.Label1.TabIndex = 58
        Me.Label1.Text = "X+"
        '
        'bActivateLimits
        '
        Me.bActivateLimits.Location = New System.Drawing.Point(6, 235)
        Me.bActivateLimits.Name = "bActivateLimits"
        Me.bActivateLimits.Size = New System.Drawing.Size(108, 26)
        Me.bActivateLimits.TabIndex = 57
        Me.bActivateLimits.Text = "Activate Limits"
        Me.bActivateLimits.Visible = False
        '
        'cbZn
        '
        Me.cbZn.FormattingEnabled = True
        Me.cbZn.Location = New System.Drawing.Point(95, 168)
        Me.cbZn.Name = "cbZn"
        Me.cbZn.Size = New System.Drawing.Size(222, 24)
        Me.cbZn.TabIndex = 5
        '
        'cbZp
        '
        Me.cbZp.FormattingEnabled = True
        Me.cbZp.Location = New System.Drawing.Point(95, 138)
        Me.cbZp.Name = "cbZp"
        Me.cbZp.Size = New System.Drawing.Size(222, 24)
        Me.cbZp.TabIndex = 4
        '
        'cbYn
        '
        Me.cbYn.FormattingEnabled = True
        Me.cbYn.Location = New System.Drawing.Point(95, 108)
        Me.cbYn.Name = "cbYn"
        Me.cbYn.Size = New System.Drawing.Size(222, 24)
        Me.cbYn.TabIndex = 3
        '
        'cbYp
        '
        Me.cbYp.FormattingEnabled = True
        Me.cbYp.Location = New System.Drawing.Point(95, 78)
        Me.cbYp.Name = "cbYp"
        Me.cbYp.Size = New System.Drawing.Size(222, 24)
        Me.cbYp.TabIndex = 2
        '
        'cbXn
        '
        Me.cbXn.FormattingEnabled = True
        Me.cbXn.Location = New System.Drawing.Point(95, 48)
        Me.cbXn.Name = "cbXn"
        Me.cbXn.Size = New System.Drawing.Size(222, 24)
        Me.cbXn.TabIndex = 1
        '
        'cbXp
        '
        Me.cbXp.FormattingEnabled = True
        Me.cbXp.Location = New System.Drawing.Point(95, 18)
        Me.cbXp.Name = "cbXp"
        Me.cbXp.Size = New System.Drawing.Size(222, 24)
        Me.cbXp.TabIndex = 0
        '
        'WizzardHardwareLimits
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardHardwareLimits"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.gbExeInputs.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.gbLimitConfigurations.ResumeLayout(False)
        Me.gbLimitConfigurations.PerformLayout()
        Me.gbLimitInputs.ResumeLayout(False)
        Me.gbLimitInputs.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbLimitConfigurations As System.Windows.Forms.GroupBox
    Friend WithEvents LcExeLimit As System.Windows.Forms.RadioButton
    Friend WithEvents LcHomeFlag As System.Windows.Forms.RadioButton
    Friend WithEvents LcInverted As System.Windows.Forms.RadioButton
    Friend WithEvents LcStandard As System.Windows.Forms.RadioButton
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents gbExeInputs As System.Windows.Forms.GroupBox
    Friend WithEvents LcNone As System.Windows.Forms.RadioButton
    Friend WithEvents gbLimitInputs As System.Windows.Forms.GroupBox
    Friend WithEvents cbZn As System.Windows.Forms.ComboBox
    Friend WithEvents cbZp As System.Windows.Forms.ComboBox
    Friend WithEvents cbYn As System.Windows.Forms.ComboBox
    Friend WithEvents cbYp As System.Windows.Forms.ComboBox
    Friend WithEvents cbXn As System.Windows.Forms.ComboBox
    Friend WithEvents cbXp As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents liReadLimitP4 As LabelInputItem
    Friend WithEvents liReadLimit4 As LabelInputItem
    Friend WithEvents liReadLimitP3 As LabelInputItem
    Friend WithEvents liReadLimit3 As LabelInputItem
    Friend WithEvents liReadLimitP2 As LabelInputItem
    Friend WithEvents liReadLimit2 As LabelInputItem
    Friend WithEvents liReadLimitP1 As LabelInputItem
    Friend WithEvents liReadLimit1 As LabelInputItem
    Friend WithEvents LabelInputItem3 As LabelInputItem
    Friend WithEvents LabelInputItem2 As LabelInputItem
    Friend WithEvents LabelInputItem1 As LabelInputItem
    Friend WithEvents LabelInputItem10 As LabelInputItem
    Friend WithEvents LabelInputItem11 As LabelInputItem
    Friend WithEvents LabelInputItem12 As LabelInputItem
    Friend WithEvents LabelInputItem7 As LabelInputItem
    Friend WithEvents LabelInputItem8 As LabelInputItem
    Friend WithEvents LabelInputItem9 As LabelInputItem
    Friend WithEvents LabelInputItem4 As LabelInputItem
    Friend WithEvents LabelInputItem5 As LabelInputItem
    Friend WithEvents LabelInputItem6 As LabelInputItem
    Friend WithEvents cbLimitBackMove As System.Windows.Forms.CheckBox
    Private WithEvents bActivateLimits As System.Windows.Forms.Button
    Friend WithEvents tLimitsWarningDisabled As System.Windows.Forms.CheckBox
End Class
