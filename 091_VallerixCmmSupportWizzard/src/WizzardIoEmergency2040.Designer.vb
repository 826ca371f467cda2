<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardIoEmergency2040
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbOutputWpc2040 = New System.Windows.Forms.GroupBox()
        Me.bOutBrake2 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.bOutBrake1 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.bOutAir = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.bOutEnableEmergStop2 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.lInputEmergRelais = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputPowerRelais = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputEmergPower = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.bOutOverride = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lInputAirSensor = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputLimitSwitchZ = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputLimitSwitchY = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputLimitSwitchX = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputEmergExt = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputEmergIn2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.lInputEmergIn1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.GroupBoxTitle.SuspendLayout()
        Me.gbOutputWpc2040.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.GroupBox2)
        Me.GroupBoxTitle.Controls.Add(Me.GroupBox1)
        Me.GroupBoxTitle.Controls.Add(Me.gbOutputWpc2040)
        '
        'gbOutputWpc2040
        '
        Me.gbOutputWpc2040.BackColor = System.Drawing.SystemColors.Control
        Me.gbOutputWpc2040.Controls.Add(Me.bOutBrake2)
        Me.gbOutputWpc2040.Controls.Add(Me.bOutBrake1)
        Me.gbOutputWpc2040.Controls.Add(Me.bOutAir)
        Me.gbOutputWpc2040.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbOutputWpc2040.Location = New System.Drawing.Point(370, 21)
        Me.gbOutputWpc2040.Name = "gbOutputWpc2040"
        Me.gbOutputWpc2040.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.gbOutputWpc2040.Size = New System.Drawing.Size(174, 423)
        Me.gbOutputWpc2040.TabIndex = 48
        Me.gbOutputWpc2040.TabStop = False
        Me.gbOutputWpc2040.Text = "Outputs"
        '
        'bOutBrake2
        '
        Me.bOutBrake2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOutBrake2.Enabled = False
        Me.bOutBrake2.ItemKey = "BRAKE 2"
        Me.bOutBrake2.Location = New System.Drawing.Point(6, 107)
        Me.bOutBrake2.Name = "bOutBrake2"
        Me.bOutBrake2.Size = New System.Drawing.Size(162, 29)
        Me.bOutBrake2.TabIndex = 59
        '
        'bOutBrake1
        '
        Me.bOutBrake1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOutBrake1.Enabled = False
        Me.bOutBrake1.ItemKey = "BRAKE 1"
        Me.bOutBrake1.Location = New System.Drawing.Point(6, 72)
        Me.bOutBrake1.Name = "bOutBrake1"
        Me.bOutBrake1.Size = New System.Drawing.Size(162, 29)
        Me.bOutBrake1.TabIndex = 58
        '
        'bOutAir
        '
        Me.bOutAir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOutAir.Enabled = False
        Me.bOutAir.ItemKey = "AIR VALVE"
        Me.bOutAir.Location = New System.Drawing.Point(6, 37)
        Me.bOutAir.Name = "bOutAir"
        Me.bOutAir.Size = New System.Drawing.Size(162, 29)
        Me.bOutAir.TabIndex = 57
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.bOutEnableEmergStop2)
        Me.GroupBox1.Controls.Add(Me.lInputEmergRelais)
        Me.GroupBox1.Controls.Add(Me.lInputPowerRelais)
        Me.GroupBox1.Controls.Add(Me.lInputEmergPower)
        Me.GroupBox1.Controls.Add(Me.bOutOverride)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(6, 21)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(175, 423)
        Me.GroupBox1.TabIndex = 72
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Internal I/O"
        '
        'bOutEnableEmergStop2
        '
        Me.bOutEnableEmergStop2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOutEnableEmergStop2.Enabled = False
        Me.bOutEnableEmergStop2.ItemKey = "ENABLE EMERGSTOP 2"
        Me.bOutEnableEmergStop2.Location = New System.Drawing.Point(6, 45)
        Me.bOutEnableEmergStop2.Name = "bOutEnableEmergStop2"
        Me.bOutEnableEmergStop2.Size = New System.Drawing.Size(163, 29)
        Me.bOutEnableEmergStop2.TabIndex = 62
        '
        'lInputEmergRelais
        '
        Me.lInputEmergRelais.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputEmergRelais.Enabled = False
        Me.lInputEmergRelais.ItemKey = "EMERG RELAIS"
        Me.lInputEmergRelais.Location = New System.Drawing.Point(6, 379)
        Me.lInputEmergRelais.Name = "lInputEmergRelais"
        Me.lInputEmergRelais.Size = New System.Drawing.Size(163, 26)
        Me.lInputEmergRelais.TabIndex = 61
        '
        'lInputPowerRelais
        '
        Me.lInputPowerRelais.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputPowerRelais.Enabled = False
        Me.lInputPowerRelais.ItemKey = "POWER RELAIS"
        Me.lInputPowerRelais.Location = New System.Drawing.Point(6, 352)
        Me.lInputPowerRelais.Name = "lInputPowerRelais"
        Me.lInputPowerRelais.Size = New System.Drawing.Size(163, 26)
        Me.lInputPowerRelais.TabIndex = 60
        '
        'lInputEmergPower
        '
        Me.lInputEmergPower.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputEmergPower.Enabled = False
        Me.lInputEmergPower.ItemKey = "EMERG POWER"
        Me.lInputEmergPower.Location = New System.Drawing.Point(6, 311)
        Me.lInputEmergPower.Name = "lInputEmergPower"
        Me.lInputEmergPower.Size = New System.Drawing.Size(163, 26)
        Me.lInputEmergPower.TabIndex = 59
        '
        'bOutOverride
        '
        Me.bOutOverride.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bOutOverride.Enabled = False
        Me.bOutOverride.ItemKey = "OVERRIDE"
        Me.bOutOverride.Location = New System.Drawing.Point(6, 182)
        Me.bOutOverride.Name = "bOutOverride"
        Me.bOutOverride.Size = New System.Drawing.Size(163, 29)
        Me.bOutOverride.TabIndex = 58
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.lInputAirSensor)
        Me.GroupBox2.Controls.Add(Me.lInputLimitSwitchZ)
        Me.GroupBox2.Controls.Add(Me.lInputLimitSwitchY)
        Me.GroupBox2.Controls.Add(Me.lInputLimitSwitchX)
        Me.GroupBox2.Controls.Add(Me.lInputEmergExt)
        Me.GroupBox2.Controls.Add(Me.lInputEmergIn2)
        Me.GroupBox2.Controls.Add(Me.lInputEmergIn1)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(187, 21)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox2.Size = New System.Drawing.Size(177, 423)
        Me.GroupBox2.TabIndex = 73
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Inputs"
        '
        'lInputAirSensor
        '
        Me.lInputAirSensor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputAirSensor.Enabled = False
        Me.lInputAirSensor.ItemKey = "AIR SENSOR"
        Me.lInputAirSensor.Location = New System.Drawing.Point(6, 264)
        Me.lInputAirSensor.Name = "lInputAirSensor"
        Me.lInputAirSensor.Size = New System.Drawing.Size(165, 26)
        Me.lInputAirSensor.TabIndex = 37
        '
        'lInputLimitSwitchZ
        '
        Me.lInputLimitSwitchZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputLimitSwitchZ.Enabled = False
        Me.lInputLimitSwitchZ.ItemKey = "EMERG SWITCH Z"
        Me.lInputLimitSwitchZ.Location = New System.Drawing.Point(6, 212)
        Me.lInputLimitSwitchZ.Name = "lInputLimitSwitchZ"
        Me.lInputLimitSwitchZ.Size = New System.Drawing.Size(165, 26)
        Me.lInputLimitSwitchZ.TabIndex = 36
        '
        'lInputLimitSwitchY
        '
        Me.lInputLimitSwitchY.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputLimitSwitchY.Enabled = False
        Me.lInputLimitSwitchY.ItemKey = "EMERG SWITCH Y"
        Me.lInputLimitSwitchY.Location = New System.Drawing.Point(6, 184)
        Me.lInputLimitSwitchY.Name = "lInputLimitSwitchY"
        Me.lInputLimitSwitchY.Size = New System.Drawing.Size(165, 26)
        Me.lInputLimitSwitchY.TabIndex = 35
        '
        'lInputLimitSwitchX
        '
        Me.lInputLimitSwitchX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputLimitSwitchX.Enabled = False
        Me.lInputLimitSwitchX.ItemKey = "EMERG SWITCH X"
        Me.lInputLimitSwitchX.Location = New System.Drawing.Point(6, 157)
        Me.lInputLimitSwitchX.Name = "lInputLimitSwitchX"
        Me.lInputLimitSwitchX.Size = New System.Drawing.Size(165, 26)
        Me.lInputLimitSwitchX.TabIndex = 34
        '
        'lInputEmergExt
        '
        Me.lInputEmergExt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputEmergExt.Enabled = False
        Me.lInputEmergExt.ItemKey = "EMERG EXT"
        Me.lInputEmergExt.Location = New System.Drawing.Point(6, 97)
        Me.lInputEmergExt.Name = "lInputEmergExt"
        Me.lInputEmergExt.Size = New System.Drawing.Size(165, 26)
        Me.lInputEmergExt.TabIndex = 33
        '
        'lInputEmergIn2
        '
        Me.lInputEmergIn2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputEmergIn2.Enabled = False
        Me.lInputEmergIn2.ItemKey = "EMERGSTOP 2"
        Me.lInputEmergIn2.Location = New System.Drawing.Point(6, 48)
        Me.lInputEmergIn2.Name = "lInputEmergIn2"
        Me.lInputEmergIn2.Size = New System.Drawing.Size(165, 26)
        Me.lInputEmergIn2.TabIndex = 32
        '
        'lInputEmergIn1
        '
        Me.lInputEmergIn1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lInputEmergIn1.Enabled = False
        Me.lInputEmergIn1.ItemKey = "EMERG IN 1"
        Me.lInputEmergIn1.Location = New System.Drawing.Point(6, 21)
        Me.lInputEmergIn1.Name = "lInputEmergIn1"
        Me.lInputEmergIn1.Size = New System.Drawing.Size(165, 26)
        Me.lInputEmergIn1.TabIndex = 31
        '
        'WizzardIoEmergency2040
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardIoEmergency2040"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.gbOutputWpc2040.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents gbOutputWpc2040 As System.Windows.Forms.GroupBox
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents bOutAir As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents bOutBrake2 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents bOutBrake1 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents bOutOverride As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents lInputEmergIn1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputLimitSwitchX As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputEmergExt As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputEmergIn2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputAirSensor As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputLimitSwitchZ As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputLimitSwitchY As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputEmergRelais As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputPowerRelais As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents lInputEmergPower As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents bOutEnableEmergStop2 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem

End Class
