<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolBoxChart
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ToolBoxChart))
        Me.TabControlCharts = New System.Windows.Forms.TabControl()
        Me.ToolStripContainerCharts = New System.Windows.Forms.ToolStripContainer()
        Me.tsControl = New Vallerix.Cmm.Support.Forms.ChartControlToolStrip()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbFft = New System.Windows.Forms.ToolStripButton()
        Me.tsbPSD = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripContainerCharts.ContentPanel.SuspendLayout()
        Me.ToolStripContainerCharts.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainerCharts.SuspendLayout()
        Me.tsControl.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlCharts
        '
        Me.TabControlCharts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlCharts.Location = New System.Drawing.Point(0, 0)
        Me.TabControlCharts.Name = "TabControlCharts"
        Me.TabControlCharts.SelectedIndex = 0
        Me.TabControlCharts.Size = New System.Drawing.Size(592, 341)
        Me.TabControlCharts.TabIndex = 0
        '
        'ToolStripContainerCharts
        '
        '
        'ToolStripContainerCharts.ContentPanel
        '
        Me.ToolStripContainerCharts.ContentPanel.Controls.Add(Me.TabControlCharts)
        Me.ToolStripContainerCharts.ContentPanel.Size = New System.Drawing.Size(592, 341)
        Me.ToolStripContainerCharts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainerCharts.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainerCharts.Name = "ToolStripContainerCharts"
        Me.ToolStripContainerCharts.Size = New System.Drawing.Size(592, 366)
        Me.ToolStripContainerCharts.TabIndex = 1
        Me.ToolStripContainerCharts.Text = "ToolStripContainer1"
        '
        'ToolStripContainerCharts.TopToolStripPanel
        '
        Me.ToolStripContainerCharts.TopToolStripPanel.Controls.Add(Me.tsControl)
        '
        'tsControl
        '
        Me.tsControl.Dock = System.Windows.Forms.DockStyle.None
        Me.tsControl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.tsbFft, Me.tsbPSD})
        Me.tsControl.Location = New System.Drawing.Point(3, 0)
        Me.tsControl.Name = "tsControl"
        Me.tsControl.Size = New System.Drawing.Size(396, 25)
        Me.tsControl.TabIndex = 0
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbFft
        '
        Me.tsbFft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbFft.Image = CType(resources.GetObject("tsbFft.Image"), System.Drawing.Image)
        Me.tsbFft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFft.Name = "tsbFft"
        Me.tsbFft.Size = New System.Drawing.Size(30, 22)
        Me.tsbFft.Text = "FFT"
        Me.tsbFft.ToolTipText = "Does FFT from selected series"
        '
        'tsbPSD
        '
        Me.tsbPSD.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbPSD.Image = CType(resources.GetObject("tsbFft.Image"), System.Drawing.Image)
        Me.tsbPSD.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPSD.Name = "tsbPSD"
        Me.tsbPSD.Size = New System.Drawing.Size(30, 22)
        Me.tsbPSD.Text = "PSD"
        Me.tsbPSD.ToolTipText = "Computes power spectral density from selected series"
        '
        'ToolBoxChart
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(592, 366)
        Me.Controls.Add(Me.ToolStripContainerCharts)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ToolBoxChart"
        Me.ToolStripContainerCharts.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainerCharts.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainerCharts.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainerCharts.ResumeLayout(False)
        Me.ToolStripContainerCharts.PerformLayout()
        Me.tsControl.ResumeLayout(False)
        Me.tsControl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControlCharts As System.Windows.Forms.TabControl
    Friend WithEvents ToolStripContainerCharts As System.Windows.Forms.ToolStripContainer
    Friend WithEvents tsControl As Vallerix.Cmm.Support.Forms.ChartControlToolStrip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbFft As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPSD As System.Windows.Forms.ToolStripButton
End Class
