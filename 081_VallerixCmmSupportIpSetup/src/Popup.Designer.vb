Partial Friend Class Popup
	Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Public WithEvents bExit As System.Windows.Forms.Button
    Public WithEvents Save As System.Windows.Forms.Button
    Public WithEvents netmask As System.Windows.Forms.TextBox
    Public WithEvents ipaddr As System.Windows.Forms.TextBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents port As System.Windows.Forms.TextBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.bExit = New System.Windows.Forms.Button()
        Me.Save = New System.Windows.Forms.Button()
        Me.netmask = New System.Windows.Forms.TextBox()
        Me.ipaddr = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.port = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'bExit
        '
        Me.bExit.BackColor = System.Drawing.SystemColors.Control
        Me.bExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.bExit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bExit.Location = New System.Drawing.Point(288, 105)
        Me.bExit.Name = "bExit"
        Me.bExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.bExit.Size = New System.Drawing.Size(105, 33)
        Me.bExit.TabIndex = 5
        Me.bExit.Text = "Cancel"
        Me.bExit.UseVisualStyleBackColor = False
        '
        'Save
        '
        Me.Save.BackColor = System.Drawing.SystemColors.Control
        Me.Save.Cursor = System.Windows.Forms.Cursors.Default
        Me.Save.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Save.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Save.Location = New System.Drawing.Point(288, 40)
        Me.Save.Name = "Save"
        Me.Save.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Save.Size = New System.Drawing.Size(105, 33)
        Me.Save.TabIndex = 4
        Me.Save.Text = "Store IP"
        Me.Save.UseVisualStyleBackColor = False
        '
        'netmask
        '
        Me.netmask.AcceptsReturn = True
        Me.netmask.BackColor = System.Drawing.SystemColors.Window
        Me.netmask.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.netmask.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.netmask.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.netmask.ForeColor = System.Drawing.SystemColors.WindowText
        Me.netmask.Location = New System.Drawing.Point(40, 79)
        Me.netmask.MaxLength = 0
        Me.netmask.Name = "netmask"
        Me.netmask.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.netmask.Size = New System.Drawing.Size(209, 20)
        Me.netmask.TabIndex = 2
        '
        'ipaddr
        '
        Me.ipaddr.AcceptsReturn = True
        Me.ipaddr.BackColor = System.Drawing.SystemColors.Window
        Me.ipaddr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ipaddr.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ipaddr.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ipaddr.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ipaddr.Location = New System.Drawing.Point(40, 40)
        Me.ipaddr.MaxLength = 0
        Me.ipaddr.Name = "ipaddr"
        Me.ipaddr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ipaddr.Size = New System.Drawing.Size(209, 20)
        Me.ipaddr.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label2.Location = New System.Drawing.Point(40, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(105, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Net Mask"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(40, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(105, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "IP Address"
        '
        'port
        '
        Me.port.AcceptsReturn = True
        Me.port.BackColor = System.Drawing.SystemColors.Window
        Me.port.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.port.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.port.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.port.ForeColor = System.Drawing.SystemColors.WindowText
        Me.port.Location = New System.Drawing.Point(37, 118)
        Me.port.MaxLength = 0
        Me.port.Name = "port"
        Me.port.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.port.Size = New System.Drawing.Size(209, 20)
        Me.port.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label3.Location = New System.Drawing.Point(37, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(105, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Port"
        '
        'Form2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(432, 161)
        Me.ControlBox = False
        Me.Controls.Add(Me.port)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.bExit)
        Me.Controls.Add(Me.Save)
        Me.Controls.Add(Me.netmask)
        Me.Controls.Add(Me.ipaddr)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(132, 215)
        Me.Name = "Form2"
        Me.Text = "UMAC/COM 100 IP Selector"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
