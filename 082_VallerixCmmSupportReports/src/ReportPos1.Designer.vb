<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportPos1
    Inherits Vallerix.Cmm.Support.Reports.RepContent

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControlTrajectory = New System.Windows.Forms.TabControl()
        Me.TabPageRamp = New System.Windows.Forms.TabPage()
        Me.GroupBoxTitle.SuspendLayout()
        Me.TabControlTrajectory.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.TabControlTrajectory)
        Me.GroupBoxTitle.Controls.SetChildIndex(Me.TabControlTrajectory, 0)
        '
        'TabControlTrajectory
        '
        Me.TabControlTrajectory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlTrajectory.Controls.Add(Me.TabPageRamp)
        Me.TabControlTrajectory.Location = New System.Drawing.Point(331, 16)
        Me.TabControlTrajectory.Name = "TabControlTrajectory"
        Me.TabControlTrajectory.SelectedIndex = 0
        Me.TabControlTrajectory.Size = New System.Drawing.Size(213, 128)
        Me.TabControlTrajectory.TabIndex = 6
        '
        'TabPageRamp
        '
        Me.TabPageRamp.Location = New System.Drawing.Point(4, 25)
        Me.TabPageRamp.Name = "TabPageRamp"
        Me.TabPageRamp.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageRamp.Size = New System.Drawing.Size(205, 99)
        Me.TabPageRamp.TabIndex = 1
        Me.TabPageRamp.Text = "Positioning"
        Me.TabPageRamp.UseVisualStyleBackColor = True
        '
        'ReportPos1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "ReportPos1"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.TabControlTrajectory.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabControlTrajectory As System.Windows.Forms.TabControl
    Friend WithEvents TabPageRamp As System.Windows.Forms.TabPage

End Class
