<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LabelInputItem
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
        Me.lInput = New Vallerix.Cmm.Support.Forms.LabelInput()
        Me.lName = New System.Windows.Forms.Label()
        Me.cbInvert = New Vallerix.Cmm.Support.Forms.CheckBoxInvert()
        Me.SuspendLayout()
        '
        'lInput
        '
        Me.lInput.BackColor = System.Drawing.SystemColors.Control
        Me.lInput.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lInput.Dock = System.Windows.Forms.DockStyle.Left
        Me.lInput.InvertedLogic = False
        Me.lInput.InvertedLogicOutput = False
        Me.lInput.Location = New System.Drawing.Point(0, 0)
        Me.lInput.Name = "lInput"
        Me.lInput.Size = New System.Drawing.Size(17, 26)
        Me.lInput.TabIndex = 0
        Me.lInput.Text = "0"
        Me.lInput.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lInput.Value = CType(0, Short)
        Me.lInput.ValueOutput = CType(0, Short)
        '
        'lName
        '
        Me.lName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lName.Location = New System.Drawing.Point(17, 0)
        Me.lName.Name = "lName"
        Me.lName.Padding = New System.Windows.Forms.Padding(15, 0, 0, 0)
        Me.lName.Size = New System.Drawing.Size(83, 26)
        Me.lName.TabIndex = 1
        Me.lName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbInvert
        '
        Me.cbInvert.AutoSize = True
        Me.cbInvert.Dock = System.Windows.Forms.DockStyle.Left
        Me.cbInvert.InvertedLogicOutput = False
        Me.cbInvert.Location = New System.Drawing.Point(17, 0)
        Me.cbInvert.Name = "cbInvert"
        Me.cbInvert.Size = New System.Drawing.Size(15, 26)
        Me.cbInvert.TabIndex = 3
        Me.cbInvert.UseVisualStyleBackColor = True
        Me.cbInvert.ValueOutput = CType(0, Short)
        '
        'LabelInputItem
        '
        Me.Controls.Add(Me.cbInvert)
        Me.Controls.Add(Me.lName)
        Me.Controls.Add(Me.lInput)
        Me.Name = "LabelInputItem"
        Me.Size = New System.Drawing.Size(100, 26)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lInput As Vallerix.Cmm.Support.Forms.LabelInput
    Friend WithEvents lName As System.Windows.Forms.Label
    Friend WithEvents cbInvert As Vallerix.Cmm.Support.Forms.CheckBoxInvert

End Class
