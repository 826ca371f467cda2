<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ButtonOutputItem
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
        Me.bOutput = New Vallerix.Cmm.Support.Forms.CheckBoxOutput()
        Me.lName = New System.Windows.Forms.Label()
        Me.cbInvert = New Vallerix.Cmm.Support.Forms.CheckBoxInvert()
        Me.SuspendLayout()
        '
        'bOutput
        '
        Me.bOutput.Appearance = System.Windows.Forms.Appearance.Button
        Me.bOutput.BackColor = System.Drawing.SystemColors.Control
        Me.bOutput.Dock = System.Windows.Forms.DockStyle.Right
        Me.bOutput.InvertedLogicInput = False
        Me.bOutput.InvertedLogicOutput = False
        Me.bOutput.Location = New System.Drawing.Point(83, 0)
        Me.bOutput.Name = "bOutput"
        Me.bOutput.Size = New System.Drawing.Size(17, 26)
        Me.bOutput.TabIndex = 0
        Me.bOutput.Text = "0"
        Me.bOutput.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.bOutput.UseVisualStyleBackColor = False
        Me.bOutput.ValueInput = CType(0, Short)
        Me.bOutput.ValueOutput = CType(0, Short)
        '
        'lName
        '
        Me.lName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lName.Location = New System.Drawing.Point(0, 0)
        Me.lName.Name = "lName"
        Me.lName.Padding = New System.Windows.Forms.Padding(0, 0, 15, 0)
        Me.lName.Size = New System.Drawing.Size(83, 26)
        Me.lName.TabIndex = 1
        Me.lName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbInvert
        '
        Me.cbInvert.AutoSize = True
        Me.cbInvert.Dock = System.Windows.Forms.DockStyle.Right
        Me.cbInvert.InvertedLogicOutput = False
        Me.cbInvert.Location = New System.Drawing.Point(68, 0)
        Me.cbInvert.Name = "cbInvert"
        Me.cbInvert.Size = New System.Drawing.Size(15, 26)
        Me.cbInvert.TabIndex = 3
        Me.cbInvert.UseVisualStyleBackColor = True
        Me.cbInvert.ValueOutput = CType(0, Short)
        '
        'ButtonOutputItem
        '
        Me.Controls.Add(Me.cbInvert)
        Me.Controls.Add(Me.lName)
        Me.Controls.Add(Me.bOutput)
        Me.Name = "ButtonOutputItem"
        Me.Size = New System.Drawing.Size(100, 26)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bOutput As Vallerix.Cmm.Support.Forms.CheckBoxOutput
    Friend WithEvents lName As System.Windows.Forms.Label
    Friend WithEvents cbInvert As Vallerix.Cmm.Support.Forms.CheckBoxInvert

End Class
