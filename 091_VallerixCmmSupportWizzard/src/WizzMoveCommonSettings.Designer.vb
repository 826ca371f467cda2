<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzMoveCommonSettings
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
        Me.gbMoveCommonSettings = New System.Windows.Forms.GroupBox()
        Me.nupRecurrences = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.nupEndDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nupHalfwayDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nupStartDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.gbMoveCommonSettings.SuspendLayout()
        CType(Me.nupRecurrences, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupEndDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupHalfwayDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nupStartDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbMoveCommonSettings
        '
        Me.gbMoveCommonSettings.Controls.Add(Me.nupRecurrences)
        Me.gbMoveCommonSettings.Controls.Add(Me.Label7)
        Me.gbMoveCommonSettings.Controls.Add(Me.Label5)
        Me.gbMoveCommonSettings.Controls.Add(Me.nupEndDelay)
        Me.gbMoveCommonSettings.Controls.Add(Me.Label4)
        Me.gbMoveCommonSettings.Controls.Add(Me.nupHalfwayDelay)
        Me.gbMoveCommonSettings.Controls.Add(Me.Label3)
        Me.gbMoveCommonSettings.Controls.Add(Me.nupStartDelay)
        Me.gbMoveCommonSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbMoveCommonSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.gbMoveCommonSettings.Location = New System.Drawing.Point(0, 0)
        Me.gbMoveCommonSettings.Name = "gbMoveCommonSettings"
        Me.gbMoveCommonSettings.Size = New System.Drawing.Size(213, 116)
        Me.gbMoveCommonSettings.TabIndex = 1
        Me.gbMoveCommonSettings.TabStop = False
        Me.gbMoveCommonSettings.Text = "Move Common Settings"
        '
        'nupRecurrences
        '
        Me.nupRecurrences.ForeColor = System.Drawing.SystemColors.WindowText
        Me.nupRecurrences.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupRecurrences.Location = New System.Drawing.Point(142, 90)
        Me.nupRecurrences.Maximum = New Decimal(New Integer() {32000, 0, 0, 0})
        Me.nupRecurrences.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupRecurrences.Name = "nupRecurrences"
        Me.nupRecurrences.Size = New System.Drawing.Size(62, 22)
        Me.nupRecurrences.TabIndex = 90
        Me.nupRecurrences.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(51, 92)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(85, 16)
        Me.Label7.TabIndex = 91
        Me.Label7.Text = "Recurrences"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(36, 69)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 16)
        Me.Label5.TabIndex = 89
        Me.Label5.Text = "End Delay [ms]"
        '
        'nupEndDelay
        '
        Me.nupEndDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupEndDelay.Location = New System.Drawing.Point(142, 67)
        Me.nupEndDelay.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupEndDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nupEndDelay.Name = "nupEndDelay"
        Me.nupEndDelay.Size = New System.Drawing.Size(62, 22)
        Me.nupEndDelay.TabIndex = 88
        Me.nupEndDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(127, 16)
        Me.Label4.TabIndex = 87
        Me.Label4.Text = "Half way Delay [ms]"
        '
        'nupHalfwayDelay
        '
        Me.nupHalfwayDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupHalfwayDelay.Location = New System.Drawing.Point(142, 44)
        Me.nupHalfwayDelay.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupHalfwayDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nupHalfwayDelay.Name = "nupHalfwayDelay"
        Me.nupHalfwayDelay.Size = New System.Drawing.Size(62, 22)
        Me.nupHalfwayDelay.TabIndex = 86
        Me.nupHalfwayDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(33, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 16)
        Me.Label3.TabIndex = 85
        Me.Label3.Text = "Start Delay [ms]"
        '
        'nupStartDelay
        '
        Me.nupStartDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nupStartDelay.Location = New System.Drawing.Point(142, 21)
        Me.nupStartDelay.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nupStartDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nupStartDelay.Name = "nupStartDelay"
        Me.nupStartDelay.Size = New System.Drawing.Size(62, 22)
        Me.nupStartDelay.TabIndex = 84
        Me.nupStartDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'WizzMoveCommonSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.gbMoveCommonSettings)
        Me.Name = "WizzMoveCommonSettings"
        Me.Size = New System.Drawing.Size(213, 116)
        Me.gbMoveCommonSettings.ResumeLayout(False)
        Me.gbMoveCommonSettings.PerformLayout()
        CType(Me.nupRecurrences, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupEndDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupHalfwayDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nupStartDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMoveCommonSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nupEndDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nupHalfwayDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nupStartDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents nupRecurrences As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label7 As System.Windows.Forms.Label

End Class
