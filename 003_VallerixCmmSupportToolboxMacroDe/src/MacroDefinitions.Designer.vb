<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MacroDefinitions
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MacroDefinitions))
        Me.lbMacros = New Forms.ListBox
        Me.bLoad = New System.Windows.Forms.Button
        Me.bClear = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'lbMacros
        '
        Me.lbMacros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lbMacros.BackColor = System.Drawing.Color.White
        Me.lbMacros.BottomIndex = 0
        Me.lbMacros.Location = New System.Drawing.Point(12, 12)
        Me.lbMacros.Name = "lbMacros"
        Me.lbMacros.SelectedIndex = -1
        Me.lbMacros.SelectedIndex2 = -1
        Me.lbMacros.SelectedIndex2Visible = True
        Me.lbMacros.SelectedIndexVisible = True
        Me.lbMacros.Size = New System.Drawing.Size(260, 209)
        Me.lbMacros.TabIndex = 0
        Me.lbMacros.TopIndex = 0
        '
        'bLoad
        '
        Me.bLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bLoad.Location = New System.Drawing.Point(197, 227)
        Me.bLoad.Name = "bLoad"
        Me.bLoad.Size = New System.Drawing.Size(75, 23)
        Me.bLoad.TabIndex = 1
        Me.bLoad.Text = "Load..."
        Me.bLoad.UseVisualStyleBackColor = True
        '
        'bClear
        '
        Me.bClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bClear.Location = New System.Drawing.Point(12, 227)
        Me.bClear.Name = "bClear"
        Me.bClear.Size = New System.Drawing.Size(75, 23)
        Me.bClear.TabIndex = 2
        Me.bClear.Text = "Clear list"
        Me.bClear.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'MacroDefinitions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.bClear)
        Me.Controls.Add(Me.bLoad)
        Me.Controls.Add(Me.lbMacros)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MacroDefinitions"
        Me.Text = "MacroDefinitions"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbMacros As Forms.ListBox
    Friend WithEvents bLoad As System.Windows.Forms.Button
    Friend WithEvents bClear As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
