<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FirmwareManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.lblCPU = New System.Windows.Forms.Label
        Me.lblFWCurrent = New System.Windows.Forms.Label
        Me.lblCPUVersion = New System.Windows.Forms.Label
        Me.lblFWVersionCurrent = New System.Windows.Forms.Label
        Me.lblFWDesired = New System.Windows.Forms.Label
        Me.lblFWVersionDesired = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblWarning = New System.Windows.Forms.Label
        Me.rbRecommended = New System.Windows.Forms.RadioButton
        Me.rbNotRecommended = New System.Windows.Forms.RadioButton
        Me.gbOptions = New System.Windows.Forms.GroupBox
        Me.gbCurrent = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cbFWOptions = New System.Windows.Forms.ComboBox
        Me.lblRecommended = New System.Windows.Forms.Label
        Me.lblNotRecommended = New System.Windows.Forms.Label
        Me.gbOptions.SuspendLayout()
        Me.gbCurrent.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCPU
        '
        Me.lblCPU.AutoSize = True
        Me.lblCPU.Location = New System.Drawing.Point(14, 22)
        Me.lblCPU.Name = "lblCPU"
        Me.lblCPU.Size = New System.Drawing.Size(106, 13)
        Me.lblCPU.TabIndex = 0
        Me.lblCPU.Text = "Current CPU version:"
        '
        'lblFWCurrent
        '
        Me.lblFWCurrent.AutoSize = True
        Me.lblFWCurrent.Location = New System.Drawing.Point(14, 42)
        Me.lblFWCurrent.Name = "lblFWCurrent"
        Me.lblFWCurrent.Size = New System.Drawing.Size(101, 13)
        Me.lblFWCurrent.TabIndex = 1
        Me.lblFWCurrent.Text = "Current FW version:"
        '
        'lblCPUVersion
        '
        Me.lblCPUVersion.AutoSize = True
        Me.lblCPUVersion.Location = New System.Drawing.Point(135, 22)
        Me.lblCPUVersion.Name = "lblCPUVersion"
        Me.lblCPUVersion.Size = New System.Drawing.Size(31, 13)
        Me.lblCPUVersion.TabIndex = 2
        Me.lblCPUVersion.Text = "none"
        '
        'lblFWVersionCurrent
        '
        Me.lblFWVersionCurrent.AutoSize = True
        Me.lblFWVersionCurrent.Location = New System.Drawing.Point(135, 42)
        Me.lblFWVersionCurrent.Name = "lblFWVersionCurrent"
        Me.lblFWVersionCurrent.Size = New System.Drawing.Size(31, 13)
        Me.lblFWVersionCurrent.TabIndex = 3
        Me.lblFWVersionCurrent.Text = "none"
        '
        'lblFWDesired
        '
        Me.lblFWDesired.AutoSize = True
        Me.lblFWDesired.Location = New System.Drawing.Point(11, 42)
        Me.lblFWDesired.Name = "lblFWDesired"
        Me.lblFWDesired.Size = New System.Drawing.Size(135, 13)
        Me.lblFWDesired.TabIndex = 4
        Me.lblFWDesired.Text = "FW version of selected file:"
        '
        'lblFWVersionDesired
        '
        Me.lblFWVersionDesired.AutoSize = True
        Me.lblFWVersionDesired.Location = New System.Drawing.Point(157, 42)
        Me.lblFWVersionDesired.Name = "lblFWVersionDesired"
        Me.lblFWVersionDesired.Size = New System.Drawing.Size(31, 13)
        Me.lblFWVersionDesired.TabIndex = 5
        Me.lblFWVersionDesired.Text = "none"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(308, 284)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(399, 284)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(25, 99)
        Me.lblWarning.MaximumSize = New System.Drawing.Size(450, 80)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(450, 63)
        Me.lblWarning.TabIndex = 8
        Me.lblWarning.Text = "Warning:"
        '
        'rbRecommended
        '
        Me.rbRecommended.AutoSize = True
        Me.rbRecommended.Location = New System.Drawing.Point(26, 29)
        Me.rbRecommended.Name = "rbRecommended"
        Me.rbRecommended.Size = New System.Drawing.Size(133, 17)
        Me.rbRecommended.TabIndex = 10
        Me.rbRecommended.TabStop = True
        Me.rbRecommended.Text = "Download FW version "
        Me.rbRecommended.UseVisualStyleBackColor = True
        '
        'rbNotRecommended
        '
        Me.rbNotRecommended.AutoSize = True
        Me.rbNotRecommended.Location = New System.Drawing.Point(26, 52)
        Me.rbNotRecommended.Name = "rbNotRecommended"
        Me.rbNotRecommended.Size = New System.Drawing.Size(198, 17)
        Me.rbNotRecommended.TabIndex = 11
        Me.rbNotRecommended.TabStop = True
        Me.rbNotRecommended.Text = "Download originally selected FW file "
        Me.rbNotRecommended.UseVisualStyleBackColor = True
        '
        'gbOptions
        '
        Me.gbOptions.Controls.Add(Me.lblNotRecommended)
        Me.gbOptions.Controls.Add(Me.lblRecommended)
        Me.gbOptions.Controls.Add(Me.cbFWOptions)
        Me.gbOptions.Controls.Add(Me.rbRecommended)
        Me.gbOptions.Controls.Add(Me.rbNotRecommended)
        Me.gbOptions.Location = New System.Drawing.Point(22, 173)
        Me.gbOptions.Name = "gbOptions"
        Me.gbOptions.Size = New System.Drawing.Size(453, 92)
        Me.gbOptions.TabIndex = 12
        Me.gbOptions.TabStop = False
        Me.gbOptions.Text = "Options"
        '
        'gbCurrent
        '
        Me.gbCurrent.Controls.Add(Me.lblCPU)
        Me.gbCurrent.Controls.Add(Me.lblFWCurrent)
        Me.gbCurrent.Controls.Add(Me.lblCPUVersion)
        Me.gbCurrent.Controls.Add(Me.lblFWVersionCurrent)
        Me.gbCurrent.Location = New System.Drawing.Point(255, 12)
        Me.gbCurrent.Name = "gbCurrent"
        Me.gbCurrent.Size = New System.Drawing.Size(220, 70)
        Me.gbCurrent.TabIndex = 13
        Me.gbCurrent.TabStop = False
        Me.gbCurrent.Text = "Installed versions"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblFWDesired)
        Me.GroupBox1.Controls.Add(Me.lblFWVersionDesired)
        Me.GroupBox1.Location = New System.Drawing.Point(22, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(220, 70)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Selected for download"
        '
        'cbFWOptions
        '
        Me.cbFWOptions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFWOptions.FormattingEnabled = True
        Me.cbFWOptions.Location = New System.Drawing.Point(160, 28)
        Me.cbFWOptions.Name = "cbFWOptions"
        Me.cbFWOptions.Size = New System.Drawing.Size(121, 21)
        Me.cbFWOptions.TabIndex = 12
        '
        'lblRecommended
        '
        Me.lblRecommended.AutoSize = True
        Me.lblRecommended.Location = New System.Drawing.Point(302, 31)
        Me.lblRecommended.Name = "lblRecommended"
        Me.lblRecommended.Size = New System.Drawing.Size(80, 13)
        Me.lblRecommended.TabIndex = 13
        Me.lblRecommended.Text = "(recommended)"
        '
        'lblNotRecommended
        '
        Me.lblNotRecommended.AutoSize = True
        Me.lblNotRecommended.Location = New System.Drawing.Point(302, 54)
        Me.lblNotRecommended.Name = "lblNotRecommended"
        Me.lblNotRecommended.Size = New System.Drawing.Size(98, 13)
        Me.lblNotRecommended.TabIndex = 14
        Me.lblNotRecommended.Text = "(not recommended)"
        '
        'FirmwareManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(505, 329)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbCurrent)
        Me.Controls.Add(Me.gbOptions)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FirmwareManager"
        Me.Text = "FirmwareManager"
        Me.gbOptions.ResumeLayout(False)
        Me.gbOptions.PerformLayout()
        Me.gbCurrent.ResumeLayout(False)
        Me.gbCurrent.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCPU As System.Windows.Forms.Label
    Friend WithEvents lblFWCurrent As System.Windows.Forms.Label
    Friend WithEvents lblCPUVersion As System.Windows.Forms.Label
    Friend WithEvents lblFWVersionCurrent As System.Windows.Forms.Label
    Friend WithEvents lblFWDesired As System.Windows.Forms.Label
    Friend WithEvents lblFWVersionDesired As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents rbRecommended As System.Windows.Forms.RadioButton
    Friend WithEvents rbNotRecommended As System.Windows.Forms.RadioButton
    Friend WithEvents gbOptions As System.Windows.Forms.GroupBox
    Friend WithEvents gbCurrent As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbFWOptions As System.Windows.Forms.ComboBox
    Friend WithEvents lblNotRecommended As System.Windows.Forms.Label
    Friend WithEvents lblRecommended As System.Windows.Forms.Label
End Class
