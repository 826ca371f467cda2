<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolBoxPlotStatus
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
      SyncLock _state_lock
        If Disposing Then
          If Not (components Is Nothing) Then
            components.Dispose()
          End If
          If _instances IsNot Nothing Then
            _instances.Remove(Me)
            If _instances.Count = 0 AndAlso _pollthread IsNot Nothing Then
              _pollstop = True
              If (_pollthread.IsAlive AndAlso Not _pollthread.Join(1000)) Then
                _pollthread.Abort()
              End If
              _pollthread = Nothing
            End If
          End If
        End If
        MyBase.Dispose(Disposing)
      End SyncLock
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.pb = New System.Windows.Forms.ProgressBar
      Me.lGatherTime = New System.Windows.Forms.Label
      Me.bStart = New System.Windows.Forms.Button
      Me.gbStatus = New System.Windows.Forms.GroupBox
      Me.lProgress = New System.Windows.Forms.Label
      Me.gbStatus.SuspendLayout()
      Me.SuspendLayout()
      '
      'pb
      '
      Me.pb.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.pb.Location = New System.Drawing.Point(6, 70)
      Me.pb.Name = "pb"
      Me.pb.Size = New System.Drawing.Size(218, 10)
      Me.pb.TabIndex = 65
      Me.pb.Visible = False
      '
      'lGatherTime
      '
      Me.lGatherTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lGatherTime.Location = New System.Drawing.Point(230, 48)
      Me.lGatherTime.Name = "lGatherTime"
      Me.lGatherTime.Size = New System.Drawing.Size(75, 13)
      Me.lGatherTime.TabIndex = 63
      Me.lGatherTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'bStart
      '
      Me.bStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.bStart.Location = New System.Drawing.Point(230, 64)
      Me.bStart.Name = "bStart"
      Me.bStart.Size = New System.Drawing.Size(75, 23)
      Me.bStart.TabIndex = 64
      Me.bStart.Text = "Start"
      Me.bStart.UseVisualStyleBackColor = True
      '
      'gbStatus
      '
      Me.gbStatus.Controls.Add(Me.lProgress)
      Me.gbStatus.Controls.Add(Me.bStart)
      Me.gbStatus.Controls.Add(Me.pb)
      Me.gbStatus.Controls.Add(Me.lGatherTime)
      Me.gbStatus.Dock = System.Windows.Forms.DockStyle.Fill
      Me.gbStatus.Location = New System.Drawing.Point(0, 0)
      Me.gbStatus.Name = "gbStatus"
      Me.gbStatus.Size = New System.Drawing.Size(311, 95)
      Me.gbStatus.TabIndex = 66
      Me.gbStatus.TabStop = False
      '
      'lProgress
      '
      Me.lProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lProgress.Location = New System.Drawing.Point(6, 54)
      Me.lProgress.Name = "lProgress"
      Me.lProgress.Size = New System.Drawing.Size(218, 13)
      Me.lProgress.TabIndex = 66
      Me.lProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'ToolBoxPlotStatus
      '
      Me.Controls.Add(Me.gbStatus)
      Me.Name = "ToolBoxPlotStatus"
      Me.Size = New System.Drawing.Size(311, 95)
      Me.gbStatus.ResumeLayout(False)
      Me.ResumeLayout(False)

  End Sub
  Friend WithEvents pb As System.Windows.Forms.ProgressBar
  Friend WithEvents lGatherTime As System.Windows.Forms.Label
  Public WithEvents bStart As System.Windows.Forms.Button
  Friend WithEvents gbStatus As System.Windows.Forms.GroupBox
  Friend WithEvents lProgress As System.Windows.Forms.Label

End Class
