<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardFrequencySetup
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    'Das Bearbeiten ist mit dem Komponenten-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbVelocityLoop = New System.Windows.Forms.ComboBox()
        Me.cbCurrentLoop = New System.Windows.Forms.ComboBox()
        Me.cbPwm = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LabelServoInterrupt = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LabelServoClock = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LabelPhaseClock = New System.Windows.Forms.Label()
        Me.LabelMaxPwm = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbRti = New System.Windows.Forms.ComboBox()
        Me.lError = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.gbFrequencies = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbPositionLoop = New System.Windows.Forms.ComboBox()
        Me.GroupBoxTitle.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbFrequencies.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.gbFrequencies)
        Me.GroupBoxTitle.Controls.Add(Me.Label7)
        Me.GroupBoxTitle.Controls.Add(Me.lError)
        Me.GroupBoxTitle.Controls.Add(Me.GroupBox1)
        '
        'cbVelocityLoop
        '
        Me.cbVelocityLoop.FormattingEnabled = True
        Me.cbVelocityLoop.Location = New System.Drawing.Point(217, 81)
        Me.cbVelocityLoop.Name = "cbVelocityLoop"
        Me.cbVelocityLoop.Size = New System.Drawing.Size(184, 24)
        Me.cbVelocityLoop.TabIndex = 68
        '
        'cbCurrentLoop
        '
        Me.cbCurrentLoop.FormattingEnabled = True
        Me.cbCurrentLoop.Location = New System.Drawing.Point(217, 51)
        Me.cbCurrentLoop.Name = "cbCurrentLoop"
        Me.cbCurrentLoop.Size = New System.Drawing.Size(184, 24)
        Me.cbCurrentLoop.TabIndex = 67
        '
        'cbPwm
        '
        Me.cbPwm.FormattingEnabled = True
        Me.cbPwm.Location = New System.Drawing.Point(217, 21)
        Me.cbPwm.Name = "cbPwm"
        Me.cbPwm.Size = New System.Drawing.Size(184, 24)
        Me.cbPwm.TabIndex = 66
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(121, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 16)
        Me.Label2.TabIndex = 65
        Me.Label2.Text = "Velocity Loop"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(127, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 16)
        Me.Label3.TabIndex = 64
        Me.Label3.Text = "Current Loop"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(170, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 16)
        Me.Label4.TabIndex = 63
        Me.Label4.Text = "PWM"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(50, 109)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(131, 16)
        Me.Label10.TabIndex = 62
        Me.Label10.Text = "Servo Interrupt Time:"
        Me.Label10.Visible = False
        '
        'LabelServoInterrupt
        '
        Me.LabelServoInterrupt.AutoSize = True
        Me.LabelServoInterrupt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelServoInterrupt.Location = New System.Drawing.Point(187, 109)
        Me.LabelServoInterrupt.Name = "LabelServoInterrupt"
        Me.LabelServoInterrupt.Size = New System.Drawing.Size(41, 16)
        Me.LabelServoInterrupt.TabIndex = 61
        Me.LabelServoInterrupt.Text = "msec"
        Me.LabelServoInterrupt.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(30, 79)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(151, 16)
        Me.Label11.TabIndex = 60
        Me.Label11.Text = "Servo Clock Frequency:"
        '
        'LabelServoClock
        '
        Me.LabelServoClock.AutoSize = True
        Me.LabelServoClock.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelServoClock.Location = New System.Drawing.Point(187, 79)
        Me.LabelServoClock.Name = "LabelServoClock"
        Me.LabelServoClock.Size = New System.Drawing.Size(31, 16)
        Me.LabelServoClock.TabIndex = 59
        Me.LabelServoClock.Text = "kHz"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(27, 55)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(154, 16)
        Me.Label8.TabIndex = 58
        Me.Label8.Text = "Phase Clock Frequency:"
        '
        'LabelPhaseClock
        '
        Me.LabelPhaseClock.AutoSize = True
        Me.LabelPhaseClock.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPhaseClock.Location = New System.Drawing.Point(187, 55)
        Me.LabelPhaseClock.Name = "LabelPhaseClock"
        Me.LabelPhaseClock.Size = New System.Drawing.Size(31, 16)
        Me.LabelPhaseClock.TabIndex = 57
        Me.LabelPhaseClock.Text = "kHz"
        '
        'LabelMaxPwm
        '
        Me.LabelMaxPwm.AutoSize = True
        Me.LabelMaxPwm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMaxPwm.Location = New System.Drawing.Point(187, 31)
        Me.LabelMaxPwm.Name = "LabelMaxPwm"
        Me.LabelMaxPwm.Size = New System.Drawing.Size(31, 16)
        Me.LabelMaxPwm.TabIndex = 26
        Me.LabelMaxPwm.Text = "kHz"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(70, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 16)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "PWM Frequency:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.LabelMaxPwm)
        Me.GroupBox1.Controls.Add(Me.LabelPhaseClock)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.LabelServoClock)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.LabelServoInterrupt)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 292)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(538, 152)
        Me.GroupBox1.TabIndex = 69
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Actual values"
        Me.GroupBox1.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(89, 144)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(122, 16)
        Me.Label5.TabIndex = 70
        Me.Label5.Text = "Real-Time Interrupt"
        '
        'cbRti
        '
        Me.cbRti.FormattingEnabled = True
        Me.cbRti.Location = New System.Drawing.Point(217, 141)
        Me.cbRti.Name = "cbRti"
        Me.cbRti.Size = New System.Drawing.Size(184, 24)
        Me.cbRti.TabIndex = 71
        '
        'lError
        '
        Me.lError.AutoSize = True
        Me.lError.Location = New System.Drawing.Point(220, 236)
        Me.lError.Name = "lError"
        Me.lError.Size = New System.Drawing.Size(131, 16)
        Me.lError.TabIndex = 72
        Me.lError.Text = "Phase clock missing"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(126, 236)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(91, 16)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Global Status:"
        '
        'gbFrequencies
        '
        Me.gbFrequencies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbFrequencies.Controls.Add(Me.Label6)
        Me.gbFrequencies.Controls.Add(Me.cbPositionLoop)
        Me.gbFrequencies.Controls.Add(Me.Label4)
        Me.gbFrequencies.Controls.Add(Me.Label3)
        Me.gbFrequencies.Controls.Add(Me.Label2)
        Me.gbFrequencies.Controls.Add(Me.cbRti)
        Me.gbFrequencies.Controls.Add(Me.cbPwm)
        Me.gbFrequencies.Controls.Add(Me.Label5)
        Me.gbFrequencies.Controls.Add(Me.cbCurrentLoop)
        Me.gbFrequencies.Controls.Add(Me.cbVelocityLoop)
        Me.gbFrequencies.Location = New System.Drawing.Point(6, 21)
        Me.gbFrequencies.Name = "gbFrequencies"
        Me.gbFrequencies.Size = New System.Drawing.Size(538, 201)
        Me.gbFrequencies.TabIndex = 74
        Me.gbFrequencies.TabStop = False
        Me.gbFrequencies.Text = "Frequencies"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(121, 114)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 16)
        Me.Label6.TabIndex = 72
        Me.Label6.Text = "Position Loop"
        '
        'cbPositionLoop
        '
        Me.cbPositionLoop.FormattingEnabled = True
        Me.cbPositionLoop.Location = New System.Drawing.Point(217, 111)
        Me.cbPositionLoop.Name = "cbPositionLoop"
        Me.cbPositionLoop.Size = New System.Drawing.Size(184, 24)
        Me.cbPositionLoop.TabIndex = 73
        '
        'WizzardFrequencySetup
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardFrequencySetup"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbFrequencies.ResumeLayout(False)
        Me.gbFrequencies.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbVelocityLoop As System.Windows.Forms.ComboBox
    Friend WithEvents cbCurrentLoop As System.Windows.Forms.ComboBox
    Friend WithEvents cbPwm As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LabelMaxPwm As System.Windows.Forms.Label
    Public WithEvents LabelPhaseClock As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents LabelServoClock As System.Windows.Forms.Label
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents LabelServoInterrupt As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbRti As System.Windows.Forms.ComboBox
    Friend WithEvents lError As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents gbFrequencies As System.Windows.Forms.GroupBox
    Public WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbPositionLoop As System.Windows.Forms.ComboBox

End Class
