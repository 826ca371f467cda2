<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardIo8In8Out
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    'Kann mit dem Komponenten-Designer modifiziert werden. Mit dem Code-Editor nicht ändern.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdOut = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.LabelInputItem5 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem6 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem7 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem8 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem4 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem3 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem2 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.LabelInputItem1 = New Vallerix.Cmm.Support.Wizzard.LabelInputItem()
        Me.cmdOut2 = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ButtonOutputItem5 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem6 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem7 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem8 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem4 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem3 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem2 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.ButtonOutputItem1 = New Vallerix.Cmm.Support.Wizzard.ButtonOutputItem()
        Me.GroupBoxTitle.SuspendLayout()
        CType(Me.cmdOut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        CType(Me.cmdOut2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.GroupBox2)
        Me.GroupBoxTitle.Controls.Add(Me.Frame1)
        '
        'Frame1
        '
        Me.Frame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Frame1.Controls.Add(Me.LabelInputItem5)
        Me.Frame1.Controls.Add(Me.LabelInputItem6)
        Me.Frame1.Controls.Add(Me.LabelInputItem7)
        Me.Frame1.Controls.Add(Me.LabelInputItem8)
        Me.Frame1.Controls.Add(Me.LabelInputItem4)
        Me.Frame1.Controls.Add(Me.LabelInputItem3)
        Me.Frame1.Controls.Add(Me.LabelInputItem2)
        Me.Frame1.Controls.Add(Me.LabelInputItem1)
        Me.Frame1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.Location = New System.Drawing.Point(6, 21)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(538, 179)
        Me.Frame1.TabIndex = 2
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Input"
        '
        'LabelInputItem5
        '
        Me.LabelInputItem5.Enabled = False
        Me.LabelInputItem5.ItemKey = "IN 8"
        Me.LabelInputItem5.Location = New System.Drawing.Point(289, 123)
        Me.LabelInputItem5.Name = "LabelInputItem5"
        Me.LabelInputItem5.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem5.TabIndex = 25
        '
        'LabelInputItem6
        '
        Me.LabelInputItem6.Enabled = False
        Me.LabelInputItem6.ItemKey = "IN 7"
        Me.LabelInputItem6.Location = New System.Drawing.Point(289, 91)
        Me.LabelInputItem6.Name = "LabelInputItem6"
        Me.LabelInputItem6.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem6.TabIndex = 24
        '
        'LabelInputItem7
        '
        Me.LabelInputItem7.Enabled = False
        Me.LabelInputItem7.ItemKey = "IN 6"
        Me.LabelInputItem7.Location = New System.Drawing.Point(289, 59)
        Me.LabelInputItem7.Name = "LabelInputItem7"
        Me.LabelInputItem7.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem7.TabIndex = 23
        '
        'LabelInputItem8
        '
        Me.LabelInputItem8.Enabled = False
        Me.LabelInputItem8.ItemKey = "IN 5"
        Me.LabelInputItem8.Location = New System.Drawing.Point(289, 31)
        Me.LabelInputItem8.Name = "LabelInputItem8"
        Me.LabelInputItem8.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem8.TabIndex = 22
        '
        'LabelInputItem4
        '
        Me.LabelInputItem4.Enabled = False
        Me.LabelInputItem4.ItemKey = "IN 4"
        Me.LabelInputItem4.Location = New System.Drawing.Point(108, 123)
        Me.LabelInputItem4.Name = "LabelInputItem4"
        Me.LabelInputItem4.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem4.TabIndex = 21
        '
        'LabelInputItem3
        '
        Me.LabelInputItem3.Enabled = False
        Me.LabelInputItem3.ItemKey = "IN 3"
        Me.LabelInputItem3.Location = New System.Drawing.Point(108, 91)
        Me.LabelInputItem3.Name = "LabelInputItem3"
        Me.LabelInputItem3.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem3.TabIndex = 20
        '
        'LabelInputItem2
        '
        Me.LabelInputItem2.Enabled = False
        Me.LabelInputItem2.ItemKey = "IN 2"
        Me.LabelInputItem2.Location = New System.Drawing.Point(108, 59)
        Me.LabelInputItem2.Name = "LabelInputItem2"
        Me.LabelInputItem2.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem2.TabIndex = 19
        '
        'LabelInputItem1
        '
        Me.LabelInputItem1.Enabled = False
        Me.LabelInputItem1.ItemKey = "IN 1"
        Me.LabelInputItem1.Location = New System.Drawing.Point(108, 31)
        Me.LabelInputItem1.Name = "LabelInputItem1"
        Me.LabelInputItem1.Size = New System.Drawing.Size(175, 26)
        Me.LabelInputItem1.TabIndex = 18
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem5)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem6)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem7)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem8)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem4)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem3)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem2)
        Me.GroupBox2.Controls.Add(Me.ButtonOutputItem1)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(6, 206)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(538, 238)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Output"
        '
        'ButtonOutputItem5
        '
        Me.ButtonOutputItem5.Enabled = False
        Me.ButtonOutputItem5.ItemKey = "OUT 8"
        Me.ButtonOutputItem5.Location = New System.Drawing.Point(221, 144)
        Me.ButtonOutputItem5.Name = "ButtonOutputItem5"
        Me.ButtonOutputItem5.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem5.TabIndex = 49
        '
        'ButtonOutputItem6
        '
        Me.ButtonOutputItem6.Enabled = False
        Me.ButtonOutputItem6.ItemKey = "OUT 7"
        Me.ButtonOutputItem6.Location = New System.Drawing.Point(221, 112)
        Me.ButtonOutputItem6.Name = "ButtonOutputItem6"
        Me.ButtonOutputItem6.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem6.TabIndex = 48
        '
        'ButtonOutputItem7
        '
        Me.ButtonOutputItem7.Enabled = False
        Me.ButtonOutputItem7.ItemKey = "OUT 6"
        Me.ButtonOutputItem7.Location = New System.Drawing.Point(221, 80)
        Me.ButtonOutputItem7.Name = "ButtonOutputItem7"
        Me.ButtonOutputItem7.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem7.TabIndex = 47
        '
        'ButtonOutputItem8
        '
        Me.ButtonOutputItem8.Enabled = False
        Me.ButtonOutputItem8.ItemKey = "OUT 5"
        Me.ButtonOutputItem8.Location = New System.Drawing.Point(221, 48)
        Me.ButtonOutputItem8.Name = "ButtonOutputItem8"
        Me.ButtonOutputItem8.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem8.TabIndex = 46
        '
        'ButtonOutputItem4
        '
        Me.ButtonOutputItem4.Enabled = False
        Me.ButtonOutputItem4.ItemKey = "OUT 4"
        Me.ButtonOutputItem4.Location = New System.Drawing.Point(40, 144)
        Me.ButtonOutputItem4.Name = "ButtonOutputItem4"
        Me.ButtonOutputItem4.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem4.TabIndex = 45
        '
        'ButtonOutputItem3
        '
        Me.ButtonOutputItem3.Enabled = False
        Me.ButtonOutputItem3.ItemKey = "OUT 3"
        Me.ButtonOutputItem3.Location = New System.Drawing.Point(40, 112)
        Me.ButtonOutputItem3.Name = "ButtonOutputItem3"
        Me.ButtonOutputItem3.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem3.TabIndex = 44
        '
        'ButtonOutputItem2
        '
        Me.ButtonOutputItem2.Enabled = False
        Me.ButtonOutputItem2.ItemKey = "OUT 2"
        Me.ButtonOutputItem2.Location = New System.Drawing.Point(40, 80)
        Me.ButtonOutputItem2.Name = "ButtonOutputItem2"
        Me.ButtonOutputItem2.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem2.TabIndex = 43
        '
        'ButtonOutputItem1
        '
        Me.ButtonOutputItem1.Enabled = False
        Me.ButtonOutputItem1.ItemKey = "OUT 1"
        Me.ButtonOutputItem1.Location = New System.Drawing.Point(40, 48)
        Me.ButtonOutputItem1.Name = "ButtonOutputItem1"
        Me.ButtonOutputItem1.Size = New System.Drawing.Size(175, 26)
        Me.ButtonOutputItem1.TabIndex = 42
        '
        'WizzardIo8In8Out
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "WizzardIo8In8Out"
        Me.GroupBoxTitle.ResumeLayout(False)
        CType(Me.cmdOut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        CType(Me.cmdOut2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdOut As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdOut2 As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LabelInputItem2 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem1 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents ButtonOutputItem5 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem6 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem7 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem8 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem4 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem3 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem2 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents ButtonOutputItem1 As Vallerix.Cmm.Support.Wizzard.ButtonOutputItem
    Friend WithEvents LabelInputItem5 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem6 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem7 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem8 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem4 As Vallerix.Cmm.Support.Wizzard.LabelInputItem
    Friend WithEvents LabelInputItem3 As Vallerix.Cmm.Support.Wizzard.LabelInputItem

End Class
