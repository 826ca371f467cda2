<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IpSetupGui
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents grid As System.Windows.Forms.ListBox
    Public WithEvents bExit As System.Windows.Forms.Button
    Public WithEvents Scan As System.Windows.Forms.Button
    Public WithEvents status As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IpSetupGui))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grid = New System.Windows.Forms.ListBox()
        Me.bExit = New System.Windows.Forms.Button()
        Me.Scan = New System.Windows.Forms.Button()
        Me.status = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'grid
        '
        Me.grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grid.BackColor = System.Drawing.Color.White
        Me.grid.Cursor = System.Windows.Forms.Cursors.Default
        Me.grid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grid.ItemHeight = 14
        Me.grid.Location = New System.Drawing.Point(20, 32)
        Me.grid.Name = "grid"
        Me.grid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grid.Size = New System.Drawing.Size(397, 256)
        Me.grid.TabIndex = 3
        '
        'bExit
        '
        Me.bExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bExit.BackColor = System.Drawing.SystemColors.Control
        Me.bExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.bExit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.bExit.Location = New System.Drawing.Point(432, 296)
        Me.bExit.Name = "bExit"
        Me.bExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.bExit.Size = New System.Drawing.Size(94, 33)
        Me.bExit.TabIndex = 1
        Me.bExit.Text = "Exit"
        Me.bExit.UseVisualStyleBackColor = False
        '
        'Scan
        '
        Me.Scan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Scan.BackColor = System.Drawing.SystemColors.Control
        Me.Scan.Cursor = System.Windows.Forms.Cursors.Default
        Me.Scan.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Scan.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Scan.Location = New System.Drawing.Point(432, 32)
        Me.Scan.Name = "Scan"
        Me.Scan.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Scan.Size = New System.Drawing.Size(94, 33)
        Me.Scan.TabIndex = 0
        Me.Scan.Text = "Scan"
        Me.Scan.UseVisualStyleBackColor = False
        '
        'status
        '
        Me.status.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.status.BackColor = System.Drawing.SystemColors.Window
        Me.status.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.status.Cursor = System.Windows.Forms.Cursors.Default
        Me.status.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.status.ForeColor = System.Drawing.SystemColors.WindowText
        Me.status.Location = New System.Drawing.Point(20, 304)
        Me.status.Name = "status"
        Me.status.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.status.Size = New System.Drawing.Size(397, 25)
        Me.status.TabIndex = 2
        '
        'IpSetupGui
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(538, 347)
        Me.Controls.Add(Me.grid)
        Me.Controls.Add(Me.bExit)
        Me.Controls.Add(Me.Scan)
        Me.Controls.Add(Me.status)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Name = "Form1"
        Me.ResumeLayout(False)

    End Sub
End Class
