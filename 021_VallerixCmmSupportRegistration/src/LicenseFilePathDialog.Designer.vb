<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseFilePathDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lblLicMessage = New System.Windows.Forms.Label()
        Me.btnLicPath = New System.Windows.Forms.Button()
        Me.tbLicFile = New System.Windows.Forms.TextBox()
        Me.lblLicFile = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(266, 161)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'lblLicMessage
        '
        Me.lblLicMessage.AutoSize = True
        Me.lblLicMessage.Location = New System.Drawing.Point(21, 29)
        Me.lblLicMessage.Name = "lblLicMessage"
        Me.lblLicMessage.Size = New System.Drawing.Size(175, 13)
        Me.lblLicMessage.TabIndex = 1
        Me.lblLicMessage.Text = "Support.Tool License file not found!"
        '
        'btnLicPath
        '
        Me.btnLicPath.Location = New System.Drawing.Point(24, 112)
        Me.btnLicPath.Name = "btnLicPath"
        Me.btnLicPath.Size = New System.Drawing.Size(153, 23)
        Me.btnLicPath.TabIndex = 2
        Me.btnLicPath.Text = "Browse for license file"
        Me.btnLicPath.UseVisualStyleBackColor = True
        '
        'tbLicFile
        '
        Me.tbLicFile.Location = New System.Drawing.Point(24, 90)
        Me.tbLicFile.Name = "tbLicFile"
        Me.tbLicFile.Size = New System.Drawing.Size(388, 20)
        Me.tbLicFile.TabIndex = 3
        '
        'lblLicFile
        '
        Me.lblLicFile.AutoSize = True
        Me.lblLicFile.Location = New System.Drawing.Point(21, 72)
        Me.lblLicFile.Name = "lblLicFile"
        Me.lblLicFile.Size = New System.Drawing.Size(87, 13)
        Me.lblLicFile.TabIndex = 4
        Me.lblLicFile.Text = "License file path:"
        '
        'LicenseFilePathDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 202)
        Me.Controls.Add(Me.lblLicFile)
        Me.Controls.Add(Me.tbLicFile)
        Me.Controls.Add(Me.btnLicPath)
        Me.Controls.Add(Me.lblLicMessage)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenseFilePathDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "License file path"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lblLicMessage As System.Windows.Forms.Label
    Friend WithEvents btnLicPath As System.Windows.Forms.Button
    Friend WithEvents tbLicFile As System.Windows.Forms.TextBox
    Friend WithEvents lblLicFile As System.Windows.Forms.Label

End Class
