<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardIoOptional
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ' REMARK: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.LabelInputItem10 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem11 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem12 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem7 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem8 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem9 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem5 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem6 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.ButtonOutputItem4 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem3 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem2 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem1 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.GroupBoxTitle.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.Frame1)
        Me.GroupBoxTitle.Controls.Add(Me.Frame2)
        '
        'Frame2
        '
        Me.Frame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.LabelInputItem10)
        Me.Frame2.Controls.Add(Me.LabelInputItem11)
        Me.Frame2.Controls.Add(Me.LabelInputItem12)
        Me.Frame2.Controls.Add(Me.LabelInputItem7)
        Me.Frame2.Controls.Add(Me.LabelInputItem8)
        Me.Frame2.Controls.Add(Me.LabelInputItem9)
        Me.Frame2.Controls.Add(Me.LabelInputItem4)
        Me.Frame2.Controls.Add(Me.LabelInputItem5)
        Me.Frame2.Controls.Add(Me.LabelInputItem6)
        Me.Frame2.Controls.Add(Me.LabelInputItem3)
        Me.Frame2.Controls.Add(Me.LabelInputItem2)
        Me.Frame2.Controls.Add(Me.LabelInputItem1)
        Me.Frame2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.Location = New System.Drawing.Point(6, 21)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(538, 181)
        Me.Frame2.TabIndex = 71
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Inputs"
        '
        'LabelInputItem10
        '
        Me.LabelInputItem10.Enabled = False
        Me.LabelInputItem10.ItemKey = "Ref. Flag 4"
        Me.LabelInputItem10.Location = New System.Drawing.Point(363, 117)
        Me.LabelInputItem10.Name = "LabelInputItem10"
        Me.LabelInputItem10.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem10.TabIndex = 115
        '
        'LabelInputItem11
        '
        Me.LabelInputItem11.Enabled = False
        Me.LabelInputItem11.ItemKey = "Limit- 4"
        Me.LabelInputItem11.Location = New System.Drawing.Point(184, 117)
        Me.LabelInputItem11.Name = "LabelInputItem11"
        Me.LabelInputItem11.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem11.TabIndex = 114
        '
        'LabelInputItem12
        '
        Me.LabelInputItem12.Enabled = False
        Me.LabelInputItem12.ItemKey = "Limit+ 4"
        Me.LabelInputItem12.Location = New System.Drawing.Point(6, 117)
        Me.LabelInputItem12.Name = "LabelInputItem12"
        Me.LabelInputItem12.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem12.TabIndex = 113
        '
        'LabelInputItem7
        '
        Me.LabelInputItem7.Enabled = False
        Me.LabelInputItem7.ItemKey = "Ref. Flag 3"
        Me.LabelInputItem7.Location = New System.Drawing.Point(363, 85)
        Me.LabelInputItem7.Name = "LabelInputItem7"
        Me.LabelInputItem7.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem7.TabIndex = 112
        '
        'LabelInputItem8
        '
        Me.LabelInputItem8.Enabled = False
        Me.LabelInputItem8.ItemKey = "Limit- 3"
        Me.LabelInputItem8.Location = New System.Drawing.Point(184, 85)
        Me.LabelInputItem8.Name = "LabelInputItem8"
        Me.LabelInputItem8.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem8.TabIndex = 111
        '
        'LabelInputItem9
        '
        Me.LabelInputItem9.Enabled = False
        Me.LabelInputItem9.ItemKey = "Limit+ 3"
        Me.LabelInputItem9.Location = New System.Drawing.Point(6, 85)
        Me.LabelInputItem9.Name = "LabelInputItem9"
        Me.LabelInputItem9.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem9.TabIndex = 110
        '
        'LabelInputItem4
        '
        Me.LabelInputItem4.Enabled = False
        Me.LabelInputItem4.ItemKey = "Ref. Flag 2"
        Me.LabelInputItem4.Location = New System.Drawing.Point(363, 53)
        Me.LabelInputItem4.Name = "LabelInputItem4"
        Me.LabelInputItem4.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem4.TabIndex = 109
        '
        'LabelInputItem5
        '
        Me.LabelInputItem5.Enabled = False
        Me.LabelInputItem5.ItemKey = "Limit- 2"
        Me.LabelInputItem5.Location = New System.Drawing.Point(184, 53)
        Me.LabelInputItem5.Name = "LabelInputItem5"
        Me.LabelInputItem5.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem5.TabIndex = 108
        '
        'LabelInputItem6
        '
        Me.LabelInputItem6.Enabled = False
        Me.LabelInputItem6.ItemKey = "Limit+ 2"
        Me.LabelInputItem6.Location = New System.Drawing.Point(6, 53)
        Me.LabelInputItem6.Name = "LabelInputItem6"
        Me.LabelInputItem6.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem6.TabIndex = 107
        '
        'LabelInputItem3
        '
        Me.LabelInputItem3.Enabled = False
        Me.LabelInputItem3.ItemKey = "Ref. Flag 1"
        Me.LabelInputItem3.Location = New System.Drawing.Point(363, 21)
        Me.LabelInputItem3.Name = "LabelInputItem3"
        Me.LabelInputItem3.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem3.TabIndex = 106
        '
        'LabelInputItem2
        '
        Me.LabelInputItem2.Enabled = False
        Me.LabelInputItem2.ItemKey = "Limit- 1"
        Me.LabelInputItem2.Location = New System.Drawing.Point(184, 21)
        Me.LabelInputItem2.Name = "LabelInputItem2"
        Me.LabelInputItem2.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem2.TabIndex = 105
        '
        'LabelInputItem1
        '
        Me.LabelInputItem1.Enabled = False
        Me.LabelInputItem1.ItemKey = "Limit+ 1"
        Me.LabelInputItem1.Location = New System.Drawing.Point(6, 21)
        Me.LabelInputItem1.Name = "LabelInputItem1"
        Me.LabelInputItem1.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem1.TabIndex = 104
        '
        'Frame1
        '
        Me.Frame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.ButtonOutputItem4)
        Me.Frame1.Controls.Add(Me.ButtonOutputItem3)
        Me.Frame1.Controls.Add(Me.ButtonOutputItem2)
        Me.Frame1.Controls.Add(Me.ButtonOutputItem1)
        Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.Location = New System.Drawing.Point(6, 208)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(541, 236)
        Me.Frame1.TabIndex = 72
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Outputs"
        '
        'ButtonOutputItem4
        '
        Me.ButtonOutputItem4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputItem4.Enabled = False
        Me.ButtonOutputItem4.ItemKey = "OUTPUT 4"
        Me.ButtonOutputItem4.Location = New System.Drawing.Point(163, 152)
        Me.ButtonOutputItem4.Name = "ButtonOutputItem4"
        Me.ButtonOutputItem4.Size = New System.Drawing.Size(163, 29)
        Me.ButtonOutputItem4.TabIndex = 62
        '
        'ButtonOutputItem3
        '
        Me.ButtonOutputItem3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputItem3.Enabled = False
        Me.ButtonOutputItem3.ItemKey = "OUTPUT 3"
        Me.ButtonOutputItem3.Location = New System.Drawing.Point(163, 117)
        Me.ButtonOutputItem3.Name = "ButtonOutputItem3"
        Me.ButtonOutputItem3.Size = New System.Drawing.Size(163, 29)
        Me.ButtonOutputItem3.TabIndex = 61
        '
        'ButtonOutputItem2
        '
        Me.ButtonOutputItem2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputItem2.Enabled = False
        Me.ButtonOutputItem2.ItemKey = "OUTPUT 2"
        Me.ButtonOutputItem2.Location = New System.Drawing.Point(163, 82)
        Me.ButtonOutputItem2.Name = "ButtonOutputItem2"
        Me.ButtonOutputItem2.Size = New System.Drawing.Size(163, 29)
        Me.ButtonOutputItem2.TabIndex = 60
        '
        'ButtonOutputItem1
        '
        Me.ButtonOutputItem1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOutputItem1.Enabled = False
        Me.ButtonOutputItem1.ItemKey = "OUTPUT 1"
        Me.ButtonOutputItem1.Location = New System.Drawing.Point(163, 47)
        Me.ButtonOutputItem1.Name = "ButtonOutputItem1"
        Me.ButtonOutputItem1.Size = New System.Drawing.Size(163, 29)
        Me.ButtonOutputItem1.TabIndex = 59
        '
        'WizzardIoOptional
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardIoOptional"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.Frame2.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelInputItem10 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem11 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem12 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem7 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem8 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem9 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem4 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem5 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem6 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem3 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents ButtonOutputItem1 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem4 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem3 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem2 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
End Class
