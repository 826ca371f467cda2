<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportFinish
    Inherits Vallerix.Cmm.Support.Reports.RepContent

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
        Me.components = New System.ComponentModel.Container()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblProg = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBoxTitle.SuspendLayout
        Me.SuspendLayout
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.Label2)
        Me.GroupBoxTitle.Controls.Add(Me.Label1)
        Me.GroupBoxTitle.Controls.Add(Me.ProgressBar)
        Me.GroupBoxTitle.Controls.Add(Me.cmdCreate)
        Me.GroupBoxTitle.Controls.Add(Me.lblProg)
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Location = New System.Drawing.Point(58, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(209, 25)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Save and Finish"
        '
        'lblProg
        '
        Me.lblProg.BackColor = System.Drawing.SystemColors.Control
        Me.lblProg.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProg.Location = New System.Drawing.Point(84, 308)
        Me.lblProg.Name = "lblProg"
        Me.lblProg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProg.Size = New System.Drawing.Size(329, 23)
        Me.lblProg.TabIndex = 8
        Me.lblProg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(58, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(385, 73)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "This is the end of the report tests. You can create a report in HTML format press"& _ 
    "ing the CREATE button and when you are finish click Finish to close the window."
        '
        'cmdCreate
        '
        Me.cmdCreate.AutoSize = true
        Me.cmdCreate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCreate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCreate.Location = New System.Drawing.Point(203, 190)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCreate.Size = New System.Drawing.Size(81, 33)
        Me.cmdCreate.TabIndex = 1
        Me.cmdCreate.Text = "Create "
        Me.cmdCreate.UseVisualStyleBackColor = false
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(84, 270)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(329, 25)
        Me.ProgressBar.TabIndex = 7
        Me.ProgressBar.Visible = false
        '
        'ReportFinish
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "ReportFinish"
        Me.GroupBoxTitle.ResumeLayout(false)
        Me.GroupBoxTitle.PerformLayout
        Me.ResumeLayout(false)

End Sub

    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents lblProg As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cmdCreate As System.Windows.Forms.Button
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
