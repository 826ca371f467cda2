<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TemperatureSensors
  Inherits Vallerix.Cmm.Support.Services.ServiceUI

  ''' <summary> 
  ''' Clean up any resources being used.
  ''' </summary>
  ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso (components IsNot Nothing) Then
        components.Dispose()
      End If

    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code"

  ''' <summary> 
  ''' Required method for Designer support - do not modify 
  ''' the contents of this method with the code editor.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TemperatureSensors))
    Me.gbHardwareMonitor = New System.Windows.Forms.GroupBox()
    Me.lErrors = New System.Windows.Forms.Label()
    Me.lTemperatures = New System.Windows.Forms.Label()
    Me.tps = New Vallerix.Cmm.Support.Toolbox.Plot.ToolBoxPlotStatus()
    Me.lNames = New System.Windows.Forms.Label()
    Me.gbHardwareMonitor.SuspendLayout()
    Me.SuspendLayout()
    '
    'gbHardwareMonitor
    '
    Me.gbHardwareMonitor.Controls.Add(Me.lErrors)
    Me.gbHardwareMonitor.Controls.Add(Me.lTemperatures)
    Me.gbHardwareMonitor.Controls.Add(Me.tps)
    Me.gbHardwareMonitor.Controls.Add(Me.lNames)
    Me.gbHardwareMonitor.Dock = System.Windows.Forms.DockStyle.Fill
    Me.gbHardwareMonitor.Location = New System.Drawing.Point(0, 0)
    Me.gbHardwareMonitor.Name = "gbHardwareMonitor"
    Me.gbHardwareMonitor.Size = New System.Drawing.Size(414, 526)
    Me.gbHardwareMonitor.TabIndex = 15
    Me.gbHardwareMonitor.TabStop = False
    '
    'lErrors
    '
    Me.lErrors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lErrors.Location = New System.Drawing.Point(292, 37)
    Me.lErrors.Name = "lErrors"
    Me.lErrors.Size = New System.Drawing.Size(77, 470)
    Me.lErrors.TabIndex = 18
    Me.lErrors.Text = "Error code" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "0"
    '
    'lTemperatures
    '
    Me.lTemperatures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lTemperatures.Location = New System.Drawing.Point(209, 37)
    Me.lTemperatures.Name = "lTemperatures"
    Me.lTemperatures.Size = New System.Drawing.Size(77, 470)
    Me.lTemperatures.TabIndex = 17
    Me.lTemperatures.Text = "Temp [°C]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "0.00"
    '
    'tps
    '
    Me.tps.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tps.Location = New System.Drawing.Point(381, 12)
    Me.tps.Name = "tps"
    Me.tps.Size = New System.Drawing.Size(27, 41)
    Me.tps.TabIndex = 16
    '
    'lNames
    '
    Me.lNames.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lNames.Location = New System.Drawing.Point(35, 37)
    Me.lNames.Name = "lNames"
    Me.lNames.Size = New System.Drawing.Size(168, 470)
    Me.lNames.TabIndex = 0
    Me.lNames.Text = resources.GetString("lNames.Text")
    '
    'TemperatureSensors
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(414, 526)
    Me.Controls.Add(Me.gbHardwareMonitor)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
    Me.Location = New System.Drawing.Point(649, 277)
    Me.Name = "TemperatureSensors"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.gbHardwareMonitor.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents gbHardwareMonitor As System.Windows.Forms.GroupBox
  Friend WithEvents lNames As System.Windows.Forms.Label
  Friend WithEvents tps As Vallerix.Cmm.Support.Toolbox.Plot.ToolBoxPlotStatus
  Friend WithEvents lTemperatures As System.Windows.Forms.Label
  Friend WithEvents lErrors As System.Windows.Forms.Label

#End Region

End Class
