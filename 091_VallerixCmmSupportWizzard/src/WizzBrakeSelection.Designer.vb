<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzBrakeSelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbBrake = New System.Windows.Forms.GroupBox()
        Me.cbInvert = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbBrakeSelection = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nupBrakeDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.gbBrake.SuspendLayout()
        CType(Me.nupBrakeDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbBrake
        '
        Me.gbBrake.Controls.Add(Me.Label3)
        Me.gbBrake.Controls.Add(Me.nupBrakeDelay)
        Me.gbBrake.Controls.Add(Me.cbInvert)
        Me.gbBrake.Controls.Add(Me.Label1)
        Me.gbBrake.Controls.Add(Me.cbBrakeSelection)
        Me.gbBrake.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbBrake.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.gbBrake.Location = New System.Drawing.Point(0, 0)
        Me.gbBrake.Name = "gbBrake"
        Me.gbBrake.Size = New System.Drawing.Size(213, 96)
        Me.gbBrake.TabIndex = 0
        Me.gbBrake.TabStop = False
        Me.gbBrake.Text = "Brake"
        '
        'cbInvert
        '
        Me.cbInvert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbInvert.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbInvert.Location = New System.Drawing.Point(6, 44)
        Me.cbInvert.Name = "cbInvert"
        Me.cbInvert.Size = New System.Drawing.Size(201, 17)
        Me.cbInvert.TabIndex = 2
        Me.cbInvert.Text = "Invert"
        Me.cbInvert.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbInvert.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Output"
        '
        'cbBrakeSelection
        '
        Me.cbBrakeSelection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbBrakeSelection.FormattingEnabled = True
        Me.cbBrakeSelection.Location = New System.Drawing.Point(70, 17)
        Me.cbBrakeSelection.Name = "cbBrakeSelection"
        Me.cbBrakeSelection.Size = New System.Drawing.Size(137, 24)
        Me.cbBrakeSelection.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(126, 16)
        Me.Label3.TabIndex = 87
        Me.Label3.Text = "ON/OFF Delay [ms]"
        '
        'nupBrakeDelay
        '
        Me.nupBrakeDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupBrakeDelay.Location = New System.Drawing.Point(145, 67)
        Me.nupBrakeDelay.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupBrakeDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nupBrakeDelay.Name = "nupBrakeDelay"
        Me.nupBrakeDelay.Size = New System.Drawing.Size(62, 22)
        Me.nupBrakeDelay.TabIndex = 86
        Me.nupBrakeDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'WizzBrakeSelection
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.gbBrake)
        Me.Name = "WizzBrakeSelection"
        Me.Size = New System.Drawing.Size(213, 96)
        Me.gbBrake.ResumeLayout(False)
        Me.gbBrake.PerformLayout()
        CType(Me.nupBrakeDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbBrake As System.Windows.Forms.GroupBox
    Friend WithEvents cbInvert As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbBrakeSelection As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nupBrakeDelay As Vallerix.Cmm.Support.Forms.NumericUpDown

End Class
