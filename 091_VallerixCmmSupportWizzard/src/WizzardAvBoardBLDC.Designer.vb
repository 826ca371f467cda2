<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardAvBoardBLDC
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
        Me.nudEncoderResolution = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lEncoderResolution = New System.Windows.Forms.Label()
        Me.gbOutValues = New System.Windows.Forms.GroupBox()
        Me.dgvOut = New System.Windows.Forms.DataGridView()
        Me.lPwm = New System.Windows.Forms.Label()
        Me.nudPwm = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lTimeout = New System.Windows.Forms.Label()
        Me.nudTimeout = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.cbStart = New System.Windows.Forms.CheckBox()
        Me.lPolePairs = New System.Windows.Forms.Label()
        Me.nudPolePairs = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.bSelect = New System.Windows.Forms.Button()
        Me.GroupBoxTitle.SuspendLayout()
        CType(Me.nudEncoderResolution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOutValues.SuspendLayout()
        CType(Me.dgvOut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPwm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPolePairs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.lPolePairs)
        Me.GroupBoxTitle.Controls.Add(Me.nudPolePairs)
        Me.GroupBoxTitle.Controls.Add(Me.cbStart)
        Me.GroupBoxTitle.Controls.Add(Me.lTimeout)
        Me.GroupBoxTitle.Controls.Add(Me.nudTimeout)
        Me.GroupBoxTitle.Controls.Add(Me.lPwm)
        Me.GroupBoxTitle.Controls.Add(Me.nudPwm)
        Me.GroupBoxTitle.Controls.Add(Me.gbOutValues)
        Me.GroupBoxTitle.Controls.Add(Me.lEncoderResolution)
        Me.GroupBoxTitle.Controls.Add(Me.nudEncoderResolution)
        '
        'nudEncoderResolution
        '
        Me.nudEncoderResolution.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudEncoderResolution.Location = New System.Drawing.Point(191, 68)
        Me.nudEncoderResolution.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudEncoderResolution.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudEncoderResolution.Name = "nudEncoderResolution"
        Me.nudEncoderResolution.Size = New System.Drawing.Size(89, 22)
        Me.nudEncoderResolution.TabIndex = 1
        Me.nudEncoderResolution.Value = New Decimal(New Integer() {2000, 0, 0, 0})
        '
        'lEncoderResolution
        '
        Me.lEncoderResolution.AutoSize = True
        Me.lEncoderResolution.Location = New System.Drawing.Point(56, 70)
        Me.lEncoderResolution.Name = "lEncoderResolution"
        Me.lEncoderResolution.Size = New System.Drawing.Size(129, 16)
        Me.lEncoderResolution.TabIndex = 1
        Me.lEncoderResolution.Text = "Encoder Resolution:"
        '
        'gbOutValues
        '
        Me.gbOutValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOutValues.Controls.Add(Me.bSelect)
        Me.gbOutValues.Controls.Add(Me.dgvOut)
        Me.gbOutValues.Location = New System.Drawing.Point(6, 299)
        Me.gbOutValues.Name = "gbOutValues"
        Me.gbOutValues.Size = New System.Drawing.Size(538, 201)
        Me.gbOutValues.TabIndex = 2
        Me.gbOutValues.TabStop = False
        Me.gbOutValues.Text = "BLDC Initialization parameters"
        '
        'dgvOut
        '
        Me.dgvOut.AllowUserToAddRows = False
        Me.dgvOut.AllowUserToDeleteRows = False
        Me.dgvOut.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvOut.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOut.Location = New System.Drawing.Point(3, 18)
        Me.dgvOut.Name = "dgvOut"
        Me.dgvOut.Size = New System.Drawing.Size(532, 151)
        Me.dgvOut.TabIndex = 0
        Me.dgvOut.TabStop = False
        '
        'lPwm
        '
        Me.lPwm.AutoSize = True
        Me.lPwm.Location = New System.Drawing.Point(56, 98)
        Me.lPwm.Name = "lPwm"
        Me.lPwm.Size = New System.Drawing.Size(130, 16)
        Me.lPwm.TabIndex = 4
        Me.lPwm.Text = "PWM duty cycle [%]:"
        '
        'nudPwm
        '
        Me.nudPwm.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPwm.Location = New System.Drawing.Point(191, 96)
        Me.nudPwm.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudPwm.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudPwm.Name = "nudPwm"
        Me.nudPwm.Size = New System.Drawing.Size(89, 22)
        Me.nudPwm.TabIndex = 2
        Me.nudPwm.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'lTimeout
        '
        Me.lTimeout.AutoSize = True
        Me.lTimeout.Location = New System.Drawing.Point(96, 126)
        Me.lTimeout.Name = "lTimeout"
        Me.lTimeout.Size = New System.Drawing.Size(89, 16)
        Me.lTimeout.TabIndex = 6
        Me.lTimeout.Text = "Timeout [ms]:"
        '
        'nudTimeout
        '
        Me.nudTimeout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nudTimeout.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTimeout.Location = New System.Drawing.Point(191, 124)
        Me.nudTimeout.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.nudTimeout.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudTimeout.Name = "nudTimeout"
        Me.nudTimeout.Size = New System.Drawing.Size(89, 22)
        Me.nudTimeout.TabIndex = 3
        Me.nudTimeout.Value = New Decimal(New Integer() {3000, 0, 0, 0})
        '
        'cbStart
        '
        Me.cbStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbStart.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbStart.Location = New System.Drawing.Point(460, 254)
        Me.cbStart.Name = "cbStart"
        Me.cbStart.Size = New System.Drawing.Size(81, 39)
        Me.cbStart.TabIndex = 4
        Me.cbStart.Text = "Start"
        Me.cbStart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbStart.UseVisualStyleBackColor = True
        '
        'lPolePairs
        '
        Me.lPolePairs.AutoSize = True
        Me.lPolePairs.Location = New System.Drawing.Point(112, 42)
        Me.lPolePairs.Name = "lPolePairs"
        Me.lPolePairs.Size = New System.Drawing.Size(73, 16)
        Me.lPolePairs.TabIndex = 9
        Me.lPolePairs.Text = "Pole Pairs:"
        '
        'nudPolePairs
        '
        Me.nudPolePairs.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPolePairs.Location = New System.Drawing.Point(191, 40)
        Me.nudPolePairs.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nudPolePairs.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudPolePairs.Name = "nudPolePairs"
        Me.nudPolePairs.Size = New System.Drawing.Size(89, 22)
        Me.nudPolePairs.TabIndex = 0
        Me.nudPolePairs.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'bSelect
        '
        Me.bSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bSelect.Location = New System.Drawing.Point(460, 172)
        Me.bSelect.Name = "bSelect"
        Me.bSelect.Size = New System.Drawing.Size(75, 23)
        Me.bSelect.TabIndex = 1
        Me.bSelect.Text = "Select"
        Me.bSelect.UseVisualStyleBackColor = True
        '
        'WizzardAvBoardBLDC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "WizzardAvBoardBLDC"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        CType(Me.nudEncoderResolution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOutValues.ResumeLayout(False)
        CType(Me.dgvOut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPwm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPolePairs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lEncoderResolution As System.Windows.Forms.Label
    Friend WithEvents nudEncoderResolution As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents gbOutValues As System.Windows.Forms.GroupBox
    Friend WithEvents dgvOut As System.Windows.Forms.DataGridView
    Friend WithEvents lPwm As System.Windows.Forms.Label
    Friend WithEvents nudPwm As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents lTimeout As System.Windows.Forms.Label
    Friend WithEvents nudTimeout As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents cbStart As System.Windows.Forms.CheckBox
    Friend WithEvents lPolePairs As System.Windows.Forms.Label
    Friend WithEvents nudPolePairs As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents bSelect As System.Windows.Forms.Button

End Class
