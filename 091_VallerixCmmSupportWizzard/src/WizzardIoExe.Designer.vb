<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardIoExe
    Inherits WizzContent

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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame5 = New System.Windows.Forms.GroupBox()
        Me.liReadLimitP4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liExeFail4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimitP3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liExeFail3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimitP2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liExeFail2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimitP1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liReadLimit1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.liExeFail1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.gbABCsignals = New System.Windows.Forms.GroupBox()
        Me.LabelInputItem3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem5 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem6 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem7 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem8 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem9 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem10 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem11 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem12 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.GroupBoxTitle.SuspendLayout()
        Me.Frame5.SuspendLayout()
        Me.gbABCsignals.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.Frame5)
        '
        'Frame5
        '
        Me.Frame5.BackColor = System.Drawing.SystemColors.Control
        Me.Frame5.Controls.Add(Me.liReadLimitP4)
        Me.Frame5.Controls.Add(Me.liReadLimit4)
        Me.Frame5.Controls.Add(Me.liExeFail4)
        Me.Frame5.Controls.Add(Me.liReadLimitP3)
        Me.Frame5.Controls.Add(Me.liReadLimit3)
        Me.Frame5.Controls.Add(Me.liExeFail3)
        Me.Frame5.Controls.Add(Me.liReadLimitP2)
        Me.Frame5.Controls.Add(Me.liReadLimit2)
        Me.Frame5.Controls.Add(Me.liExeFail2)
        Me.Frame5.Controls.Add(Me.liReadLimitP1)
        Me.Frame5.Controls.Add(Me.liReadLimit1)
        Me.Frame5.Controls.Add(Me.liExeFail1)
        Me.Frame5.Controls.Add(Me.gbABCsignals)
        Me.Frame5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Frame5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame5.Location = New System.Drawing.Point(3, 18)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(544, 429)
        Me.Frame5.TabIndex = 74
        Me.Frame5.TabStop = False
        Me.Frame5.Text = "Input"
        '
        'liReadLimitP4
        '
        Me.liReadLimitP4.Enabled = False
        Me.liReadLimitP4.ItemKey = "Readhead LimitP 4"
        Me.liReadLimitP4.Location = New System.Drawing.Point(185, 126)
        Me.liReadLimitP4.Name = "liReadLimitP4"
        Me.liReadLimitP4.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimitP4.TabIndex = 101
        '
        'liReadLimit4
        '
        Me.liReadLimit4.Enabled = False
        Me.liReadLimit4.ItemKey = "Readhead Limit 4"
        Me.liReadLimit4.Location = New System.Drawing.Point(6, 126)
        Me.liReadLimit4.Name = "liReadLimit4"
        Me.liReadLimit4.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimit4.TabIndex = 100
        '
        'liExeFail4
        '
        Me.liExeFail4.Enabled = False
        Me.liExeFail4.ItemKey = "EXE FAIL 4"
        Me.liExeFail4.Location = New System.Drawing.Point(365, 126)
        Me.liExeFail4.Name = "liExeFail4"
        Me.liExeFail4.Size = New System.Drawing.Size(173, 26)
        Me.liExeFail4.TabIndex = 99
        '
        'liReadLimitP3
        '
        Me.liReadLimitP3.Enabled = False
        Me.liReadLimitP3.ItemKey = "Readhead LimitP 3"
        Me.liReadLimitP3.Location = New System.Drawing.Point(185, 94)
        Me.liReadLimitP3.Name = "liReadLimitP3"
        Me.liReadLimitP3.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimitP3.TabIndex = 97
        '
        'liReadLimit3
        '
        Me.liReadLimit3.Enabled = False
        Me.liReadLimit3.ItemKey = "Readhead Limit 3"
        Me.liReadLimit3.Location = New System.Drawing.Point(6, 94)
        Me.liReadLimit3.Name = "liReadLimit3"
        Me.liReadLimit3.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimit3.TabIndex = 96
        '
        'liExeFail3
        '
        Me.liExeFail3.Enabled = False
        Me.liExeFail3.ItemKey = "EXE FAIL 3"
        Me.liExeFail3.Location = New System.Drawing.Point(365, 94)
        Me.liExeFail3.Name = "liExeFail3"
        Me.liExeFail3.Size = New System.Drawing.Size(173, 26)
        Me.liExeFail3.TabIndex = 95
        '
        'liReadLimitP2
        '
        Me.liReadLimitP2.Enabled = False
        Me.liReadLimitP2.ItemKey = "Readhead LimitP 2"
        Me.liReadLimitP2.Location = New System.Drawing.Point(185, 62)
        Me.liReadLimitP2.Name = "liReadLimitP2"
        Me.liReadLimitP2.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimitP2.TabIndex = 93
        '
        'liReadLimit2
        '
        Me.liReadLimit2.Enabled = False
        Me.liReadLimit2.ItemKey = "Readhead Limit 2"
        Me.liReadLimit2.Location = New System.Drawing.Point(6, 62)
        Me.liReadLimit2.Name = "liReadLimit2"
        Me.liReadLimit2.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimit2.TabIndex = 92
        '
        'liExeFail2
        '
        Me.liExeFail2.Enabled = False
        Me.liExeFail2.ItemKey = "EXE FAIL 2"
        Me.liExeFail2.Location = New System.Drawing.Point(365, 62)
        Me.liExeFail2.Name = "liExeFail2"
        Me.liExeFail2.Size = New System.Drawing.Size(173, 26)
        Me.liExeFail2.TabIndex = 91
        '
        'liReadLimitP1
        '
        Me.liReadLimitP1.Enabled = False
        Me.liReadLimitP1.ItemKey = "Readhead LimitP 1"
        Me.liReadLimitP1.Location = New System.Drawing.Point(185, 30)
        Me.liReadLimitP1.Name = "liReadLimitP1"
        Me.liReadLimitP1.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimitP1.TabIndex = 89
        '
        'liReadLimit1
        '
        Me.liReadLimit1.Enabled = False
        Me.liReadLimit1.ItemKey = "Readhead Limit 1"
        Me.liReadLimit1.Location = New System.Drawing.Point(6, 30)
        Me.liReadLimit1.Name = "liReadLimit1"
        Me.liReadLimit1.Size = New System.Drawing.Size(173, 26)
        Me.liReadLimit1.TabIndex = 88
        '
        'liExeFail1
        '
        Me.liExeFail1.Enabled = False
        Me.liExeFail1.ItemKey = "EXE FAIL 1"
        Me.liExeFail1.Location = New System.Drawing.Point(365, 30)
        Me.liExeFail1.Name = "liExeFail1"
        Me.liExeFail1.Size = New System.Drawing.Size(173, 26)
        Me.liExeFail1.TabIndex = 87
        '
        'gbABCsignals
        '
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem10)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem11)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem12)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem7)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem8)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem9)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem4)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem5)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem6)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem3)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem2)
        Me.gbABCsignals.Controls.Add(Me.LabelInputItem1)
        Me.gbABCsignals.Location = New System.Drawing.Point(6, 175)
        Me.gbABCsignals.Name = "gbABCsignals"
        Me.gbABCsignals.Size = New System.Drawing.Size(532, 185)
        Me.gbABCsignals.TabIndex = 59
        Me.gbABCsignals.TabStop = False
        Me.gbABCsignals.Text = "ABC channel signals"
        '
        'LabelInputItem3
        '
        Me.LabelInputItem3.Enabled = False
        Me.LabelInputItem3.ItemKey = "Ref. Mark 1"
        Me.LabelInputItem3.Location = New System.Drawing.Point(357, 34)
        Me.LabelInputItem3.Name = "LabelInputItem3"
        Me.LabelInputItem3.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem3.TabIndex = 91
        '
        'LabelInputItem2
        '
        Me.LabelInputItem2.Enabled = False
        Me.LabelInputItem2.ItemKey = "INPUT B 1"
        Me.LabelInputItem2.Location = New System.Drawing.Point(182, 34)
        Me.LabelInputItem2.Name = "LabelInputItem2"
        Me.LabelInputItem2.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem2.TabIndex = 90
        '
        'LabelInputItem1
        '
        Me.LabelInputItem1.Enabled = False
        Me.LabelInputItem1.ItemKey = "INPUT A 1"
        Me.LabelInputItem1.Location = New System.Drawing.Point(6, 34)
        Me.LabelInputItem1.Name = "LabelInputItem1"
        Me.LabelInputItem1.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem1.TabIndex = 89
        '
        'LabelInputItem4
        '
        Me.LabelInputItem4.Enabled = False
        Me.LabelInputItem4.ItemKey = "Ref. Mark 2"
        Me.LabelInputItem4.Location = New System.Drawing.Point(357, 66)
        Me.LabelInputItem4.Name = "LabelInputItem4"
        Me.LabelInputItem4.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem4.TabIndex = 94
        '
        'LabelInputItem5
        '
        Me.LabelInputItem5.Enabled = False
        Me.LabelInputItem5.ItemKey = "INPUT B 2"
        Me.LabelInputItem5.Location = New System.Drawing.Point(182, 66)
        Me.LabelInputItem5.Name = "LabelInputItem5"
        Me.LabelInputItem5.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem5.TabIndex = 93
        '
        'LabelInputItem6
        '
        Me.LabelInputItem6.Enabled = False
        Me.LabelInputItem6.ItemKey = "INPUT A 2"
        Me.LabelInputItem6.Location = New System.Drawing.Point(6, 66)
        Me.LabelInputItem6.Name = "LabelInputItem6"
        Me.LabelInputItem6.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem6.TabIndex = 92
        '
        'LabelInputItem7
        '
        Me.LabelInputItem7.Enabled = False
        Me.LabelInputItem7.ItemKey = "Ref. Mark 3"
        Me.LabelInputItem7.Location = New System.Drawing.Point(357, 98)
        Me.LabelInputItem7.Name = "LabelInputItem7"
        Me.LabelInputItem7.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem7.TabIndex = 97
        '
        'LabelInputItem8
        '
        Me.LabelInputItem8.Enabled = False
        Me.LabelInputItem8.ItemKey = "INPUT B 3"
        Me.LabelInputItem8.Location = New System.Drawing.Point(182, 98)
        Me.LabelInputItem8.Name = "LabelInputItem8"
        Me.LabelInputItem8.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem8.TabIndex = 96
        '
        'LabelInputItem9
        '
        Me.LabelInputItem9.Enabled = False
        Me.LabelInputItem9.ItemKey = "INPUT A 3"
        Me.LabelInputItem9.Location = New System.Drawing.Point(6, 98)
        Me.LabelInputItem9.Name = "LabelInputItem9"
        Me.LabelInputItem9.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem9.TabIndex = 95
        '
        'LabelInputItem10
        '
        Me.LabelInputItem10.Enabled = False
        Me.LabelInputItem10.ItemKey = "Ref. Mark 4"
        Me.LabelInputItem10.Location = New System.Drawing.Point(357, 130)
        Me.LabelInputItem10.Name = "LabelInputItem10"
        Me.LabelInputItem10.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem10.TabIndex = 100
        '
        'LabelInputItem11
        '
        Me.LabelInputItem11.Enabled = False
        Me.LabelInputItem11.ItemKey = "INPUT B 4"
        Me.LabelInputItem11.Location = New System.Drawing.Point(182, 130)
        Me.LabelInputItem11.Name = "LabelInputItem11"
        Me.LabelInputItem11.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem11.TabIndex = 99
        '
        'LabelInputItem12
        '
        Me.LabelInputItem12.Enabled = False
        Me.LabelInputItem12.ItemKey = "INPUT A 4"
        Me.LabelInputItem12.Location = New System.Drawing.Point(6, 130)
        Me.LabelInputItem12.Name = "LabelInputItem12"
        Me.LabelInputItem12.Size = New System.Drawing.Size(169, 26)
        Me.LabelInputItem12.TabIndex = 98
        '
        'WizzardIoExe
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardIoExe"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.Frame5.ResumeLayout(False)
        Me.gbABCsignals.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Frame5 As System.Windows.Forms.GroupBox
    Friend WithEvents gbABCsignals As System.Windows.Forms.GroupBox
    Friend WithEvents liExeFail1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimitP1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimit1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimitP4 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimit4 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liExeFail4 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimitP3 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimit3 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liExeFail3 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimitP2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liReadLimit2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents liExeFail2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem3 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem10 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem11 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem12 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem7 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem8 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem9 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem4 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem5 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem6 As Vallerix.Cmm.Support.Wizzard.LabelInputItem

End Class
