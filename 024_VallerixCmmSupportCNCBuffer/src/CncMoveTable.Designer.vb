<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CncMoveTable
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents ButtonTeach As System.Windows.Forms.Button
    Public WithEvents ButtonStart As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonTeach = New System.Windows.Forms.Button
        Me.ButtonStart = New System.Windows.Forms.Button
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.CheckBoxSendCont = New System.Windows.Forms.CheckBox
        Me.NumericUpDownNRepeats = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.lMode = New System.Windows.Forms.Label
        Me.bStop = New System.Windows.Forms.Button
        Me.bAddProbePoints = New System.Windows.Forms.Button
        Me.bCNCmode = New System.Windows.Forms.Button
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownNRepeats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonTeach
        '
        Me.ButtonTeach.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonTeach.AutoSize = True
        Me.ButtonTeach.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonTeach.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonTeach.Location = New System.Drawing.Point(7, 331)
        Me.ButtonTeach.Name = "ButtonTeach"
        Me.ButtonTeach.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonTeach.Size = New System.Drawing.Size(132, 26)
        Me.ButtonTeach.TabIndex = 7
        Me.ButtonTeach.Text = "Add actual position"
        Me.ButtonTeach.UseVisualStyleBackColor = False
        '
        'ButtonStart
        '
        Me.ButtonStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonStart.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonStart.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonStart.Location = New System.Drawing.Point(925, 329)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonStart.Size = New System.Drawing.Size(94, 26)
        Me.ButtonStart.TabIndex = 2
        Me.ButtonStart.Text = "START moves"
        Me.ButtonStart.UseVisualStyleBackColor = False
        '
        'DataGridView1
        '
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(1026, 323)
        Me.DataGridView1.TabIndex = 0
        '
        'CheckBoxSendCont
        '
        Me.CheckBoxSendCont.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxSendCont.AutoSize = True
        Me.CheckBoxSendCont.Location = New System.Drawing.Point(833, 337)
        Me.CheckBoxSendCont.Name = "CheckBoxSendCont"
        Me.CheckBoxSendCont.Size = New System.Drawing.Size(86, 17)
        Me.CheckBoxSendCont.TabIndex = 11
        Me.CheckBoxSendCont.Text = "Continuously"
        Me.CheckBoxSendCont.UseVisualStyleBackColor = True
        '
        'NumericUpDownNRepeats
        '
        Me.NumericUpDownNRepeats.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownNRepeats.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownNRepeats.Location = New System.Drawing.Point(774, 336)
        Me.NumericUpDownNRepeats.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownNRepeats.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NumericUpDownNRepeats.Name = "NumericUpDownNRepeats"
        Me.NumericUpDownNRepeats.Size = New System.Drawing.Size(53, 20)
        Me.NumericUpDownNRepeats.TabIndex = 12
        Me.NumericUpDownNRepeats.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(674, 338)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Number of repeats"
        '
        'lMode
        '
        Me.lMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lMode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lMode.Location = New System.Drawing.Point(283, 331)
        Me.lMode.Name = "lMode"
        Me.lMode.Size = New System.Drawing.Size(193, 24)
        Me.lMode.TabIndex = 83
        Me.lMode.Tag = "Home:   "
        Me.lMode.Text = "mode"
        Me.lMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bStop
        '
        Me.bStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bStop.BackColor = System.Drawing.SystemColors.Control
        Me.bStop.Cursor = System.Windows.Forms.Cursors.Default
        Me.bStop.Location = New System.Drawing.Point(585, 332)
        Me.bStop.Name = "bStop"
        Me.bStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.bStop.Size = New System.Drawing.Size(83, 24)
        Me.bStop.TabIndex = 84
        Me.bStop.Text = "Stop"
        Me.bStop.UseVisualStyleBackColor = False
        '
        'bAddProbePoints
        '
        Me.bAddProbePoints.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bAddProbePoints.AutoSize = True
        Me.bAddProbePoints.BackColor = System.Drawing.SystemColors.Control
        Me.bAddProbePoints.Cursor = System.Windows.Forms.Cursors.Default
        Me.bAddProbePoints.Location = New System.Drawing.Point(145, 331)
        Me.bAddProbePoints.Name = "bAddProbePoints"
        Me.bAddProbePoints.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.bAddProbePoints.Size = New System.Drawing.Size(132, 26)
        Me.bAddProbePoints.TabIndex = 86
        Me.bAddProbePoints.Text = "Add probe points"
        Me.bAddProbePoints.UseVisualStyleBackColor = False
        Me.bAddProbePoints.Visible = False
        '
        'bCNCmode
        '
        Me.bCNCmode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCNCmode.BackColor = System.Drawing.SystemColors.Control
        Me.bCNCmode.Cursor = System.Windows.Forms.Cursors.Default
        Me.bCNCmode.Location = New System.Drawing.Point(482, 332)
        Me.bCNCmode.Name = "bCNCmode"
        Me.bCNCmode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.bCNCmode.Size = New System.Drawing.Size(97, 24)
        Me.bCNCmode.TabIndex = 87
        Me.bCNCmode.Text = "CNC mode"
        Me.bCNCmode.UseVisualStyleBackColor = False
        '
        'CncMoveTable
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1026, 365)
        Me.Controls.Add(Me.bCNCmode)
        Me.Controls.Add(Me.bAddProbePoints)
        Me.Controls.Add(Me.bStop)
        Me.Controls.Add(Me.lMode)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericUpDownNRepeats)
        Me.Controls.Add(Me.CheckBoxSendCont)
        Me.Controls.Add(Me.ButtonTeach)
        Me.Controls.Add(Me.ButtonStart)
        Me.Controls.Add(Me.DataGridView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "CncMoveTable"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "CMM"
        Me.Text = "CNC-Move Table"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownNRepeats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents CheckBoxSendCont As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDownNRepeats As Vallerix.Cmm.Support.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lMode As System.Windows.Forms.Label
    Public WithEvents bStop As System.Windows.Forms.Button
    Public WithEvents bAddProbePoints As System.Windows.Forms.Button
    Public WithEvents bCNCmode As System.Windows.Forms.Button

End Class
