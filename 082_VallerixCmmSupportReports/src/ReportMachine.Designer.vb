<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportMachine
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ldata = New System.Windows.Forms.Label
        Me.ButtonStart = New System.Windows.Forms.Button
        Me.GroupBoxTitle.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.ldata)
        Me.GroupBoxTitle.Controls.Add(Me.ButtonStart)
        Me.GroupBoxTitle.Controls.SetChildIndex(Me.ButtonStart, 0)
        Me.GroupBoxTitle.Controls.SetChildIndex(Me.ldata, 0)
        '
        'ldata
        '
        Me.ldata.AutoSize = True
        Me.ldata.Location = New System.Drawing.Point(83, 18)
        Me.ldata.Name = "ldata"
        Me.ldata.Size = New System.Drawing.Size(0, 16)
        Me.ldata.TabIndex = 9
        '
        'ButtonStart
        '
        Me.ButtonStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonStart.Location = New System.Drawing.Point(461, 380)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.Size = New System.Drawing.Size(83, 41)
        Me.ButtonStart.TabIndex = 8
        Me.ButtonStart.Text = "Refresh"
        '
        'ReportMachine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "ReportMachine"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ldata As System.Windows.Forms.Label
    Private WithEvents ButtonStart As System.Windows.Forms.Button
End Class
