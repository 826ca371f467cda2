<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzContent
    Inherits System.Windows.Forms.UserControl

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
        Me.GroupBoxTitle = New System.Windows.Forms.GroupBox()
        Me.gbMotorStatus = New System.Windows.Forms.GroupBox()
        Me.lMotorStatus = New System.Windows.Forms.Label()
        Me.gbMotorControls = New System.Windows.Forms.GroupBox()
        Me.ButtonStart = New System.Windows.Forms.Button()
        Me.ButtonKill = New System.Windows.Forms.Button()
        Me.cbEnable = New System.Windows.Forms.CheckBox()
        Me.wmcs = New Vallerix.Cmm.Support.Wizzard.WizzMoveCommonSettings()
        Me.wbs = New Vallerix.Cmm.Support.Wizzard.WizzBrakeSelection()
        Me.wtd = New Vallerix.Cmm.Support.Wizzard.WizzTwinDrive()
        Me.GroupBoxTitle.SuspendLayout
        Me.gbMotorStatus.SuspendLayout
        Me.gbMotorControls.SuspendLayout
        Me.SuspendLayout
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.gbMotorStatus)
        Me.GroupBoxTitle.Controls.Add(Me.wmcs)
        Me.GroupBoxTitle.Controls.Add(Me.wbs)
        Me.GroupBoxTitle.Controls.Add(Me.gbMotorControls)
        Me.GroupBoxTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.GroupBoxTitle.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxTitle.Name = "GroupBoxTitle"
        Me.GroupBoxTitle.Size = New System.Drawing.Size(550, 506)
        Me.GroupBoxTitle.TabIndex = 24
        Me.GroupBoxTitle.TabStop = false
        Me.GroupBoxTitle.Text = "Title"
        '
        'gbMotorStatus
        '
        Me.gbMotorStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.gbMotorStatus.Controls.Add(Me.lMotorStatus)
        Me.gbMotorStatus.Location = New System.Drawing.Point(3, 415)
        Me.gbMotorStatus.Name = "gbMotorStatus"
        Me.gbMotorStatus.Size = New System.Drawing.Size(274, 85)
        Me.gbMotorStatus.TabIndex = 76
        Me.gbMotorStatus.TabStop = false
        Me.gbMotorStatus.Text = "Motor status"
        '
        'lMotorStatus
        '
        Me.lMotorStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMotorStatus.Location = New System.Drawing.Point(3, 18)
        Me.lMotorStatus.Name = "lMotorStatus"
        Me.lMotorStatus.Size = New System.Drawing.Size(268, 64)
        Me.lMotorStatus.TabIndex = 0
        Me.lMotorStatus.Text = "OK"
        '
        'gbMotorControls
        '
        Me.gbMotorControls.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.gbMotorControls.Controls.Add(Me.ButtonStart)
        Me.gbMotorControls.Controls.Add(Me.ButtonKill)
        Me.gbMotorControls.Controls.Add(Me.cbEnable)
        Me.gbMotorControls.Controls.Add(Me.wtd)
        Me.gbMotorControls.Location = New System.Drawing.Point(283, 415)
        Me.gbMotorControls.Name = "gbMotorControls"
        Me.gbMotorControls.Size = New System.Drawing.Size(261, 85)
        Me.gbMotorControls.TabIndex = 78
        Me.gbMotorControls.TabStop = false
        Me.gbMotorControls.Text = "X1"
        '
        'ButtonStart
        '
        Me.ButtonStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonStart.Location = New System.Drawing.Point(176, 21)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.Size = New System.Drawing.Size(79, 41)
        Me.ButtonStart.TabIndex = 79
        Me.ButtonStart.Text = "Start"
        '
        'ButtonKill
        '
        Me.ButtonKill.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonKill.BackColor = System.Drawing.Color.Red
        Me.ButtonKill.Location = New System.Drawing.Point(91, 21)
        Me.ButtonKill.Name = "ButtonKill"
        Me.ButtonKill.Size = New System.Drawing.Size(79, 41)
        Me.ButtonKill.TabIndex = 79
        Me.ButtonKill.TabStop = false
        Me.ButtonKill.Text = "Kill"
        Me.ButtonKill.UseVisualStyleBackColor = false
        '
        'cbEnable
        '
        Me.cbEnable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cbEnable.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbEnable.Location = New System.Drawing.Point(6, 21)
        Me.cbEnable.Name = "cbEnable"
        Me.cbEnable.Size = New System.Drawing.Size(79, 41)
        Me.cbEnable.TabIndex = 69
        Me.cbEnable.Text = "Enable"
        Me.cbEnable.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'wmcs
        '
        Me.wmcs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.wmcs.Location = New System.Drawing.Point(331, 130)
        Me.wmcs.Name = "wmcs"
        Me.wmcs.Size = New System.Drawing.Size(213, 116)
        Me.wmcs.TabIndex = 75
        '
        'wbs
        '
        Me.wbs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.wbs.Location = New System.Drawing.Point(331, 252)
        Me.wbs.Name = "wbs"
        Me.wbs.Size = New System.Drawing.Size(213, 96)
        Me.wbs.TabIndex = 74
        '
        'wtd
        '
        Me.wtd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.wtd.AutoSize = true
        Me.wtd.Location = New System.Drawing.Point(130, 0)
        Me.wtd.Name = "wtd"
        Me.wtd.Size = New System.Drawing.Size(50, 20)
        Me.wtd.TabIndex = 77
        Me.wtd.TwinMotor = Vallerix.Cmm.Driver.Devices.CmcMotors.NONE
        '
        'WizzContent
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.GroupBoxTitle)
        Me.Name = "WizzContent"
        Me.Size = New System.Drawing.Size(550, 506)
        Me.GroupBoxTitle.ResumeLayout(false)
        Me.gbMotorStatus.ResumeLayout(false)
        Me.gbMotorControls.ResumeLayout(false)
        Me.gbMotorControls.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Protected WithEvents GroupBoxTitle As System.Windows.Forms.GroupBox
    Protected WithEvents wbs As WizzBrakeSelection
    Friend WithEvents wmcs As WizzMoveCommonSettings
    Friend WithEvents gbMotorStatus As System.Windows.Forms.GroupBox
    Protected WithEvents lMotorStatus As System.Windows.Forms.Label
    Protected WithEvents wtd As WizzTwinDrive
    Friend WithEvents gbMotorControls As System.Windows.Forms.GroupBox
    Private WithEvents cbEnable As System.Windows.Forms.CheckBox
    Private WithEvents ButtonKill As System.Windows.Forms.Button
    Private WithEvents ButtonStart As System.Windows.Forms.Button

End Class
