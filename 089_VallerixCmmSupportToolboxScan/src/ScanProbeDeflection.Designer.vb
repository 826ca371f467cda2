<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScanProbeDeflection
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
        Me.gbDeflection = New System.Windows.Forms.GroupBox
        Me.pbDeflection = New System.Windows.Forms.ProgressBar
        Me.lDeflection = New System.Windows.Forms.Label
        Me.gbDeflection.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbDeflection
        '
        Me.gbDeflection.Controls.Add(Me.pbDeflection)
        Me.gbDeflection.Controls.Add(Me.lDeflection)
        Me.gbDeflection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbDeflection.Location = New System.Drawing.Point(0, 0)
        Me.gbDeflection.Name = "gbDeflection"
        Me.gbDeflection.Size = New System.Drawing.Size(538, 48)
        Me.gbDeflection.TabIndex = 102
        Me.gbDeflection.TabStop = False
        Me.gbDeflection.Text = "Actual probe deflection vector [mm]"
        '
        'pbDeflection
        '
        Me.pbDeflection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbDeflection.Location = New System.Drawing.Point(3, 16)
        Me.pbDeflection.Name = "pbDeflection"
        Me.pbDeflection.Size = New System.Drawing.Size(532, 13)
        Me.pbDeflection.TabIndex = 1
        '
        'lDeflection
        '
        Me.lDeflection.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lDeflection.Location = New System.Drawing.Point(3, 29)
        Me.lDeflection.Name = "lDeflection"
        Me.lDeflection.Size = New System.Drawing.Size(532, 16)
        Me.lDeflection.TabIndex = 0
        Me.lDeflection.Text = "0"
        Me.lDeflection.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ScanProbeDeflection
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.gbDeflection)
        Me.Name = "ScanProbeDeflection"
        Me.Size = New System.Drawing.Size(538, 48)
        Me.gbDeflection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbDeflection As System.Windows.Forms.GroupBox
    Friend WithEvents pbDeflection As System.Windows.Forms.ProgressBar
    Friend WithEvents lDeflection As System.Windows.Forms.Label

End Class
