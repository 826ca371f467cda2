<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form ueberschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.LabelBytesReceived = New System.Windows.Forms.Label()
        Me.tbText = New System.Windows.Forms.TextBox()
        Me.CheckBoxEnabled = New System.Windows.Forms.CheckBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.tbPort = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbBufferSize = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'LabelBytesReceived
        '
        Me.LabelBytesReceived.Location = New System.Drawing.Point(12, 9)
        Me.LabelBytesReceived.Name = "LabelBytesReceived"
        Me.LabelBytesReceived.Size = New System.Drawing.Size(131, 26)
        Me.LabelBytesReceived.TabIndex = 0
        Me.LabelBytesReceived.Text = "LabelBytesReceived"
        Me.LabelBytesReceived.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbText
        '
        Me.tbText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbText.Location = New System.Drawing.Point(15, 38)
        Me.tbText.Multiline = True
        Me.tbText.Name = "tbText"
        Me.tbText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbText.Size = New System.Drawing.Size(616, 219)
        Me.tbText.TabIndex = 0
        Me.tbText.WordWrap = False
        '
        'CheckBoxEnabled
        '
        Me.CheckBoxEnabled.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxEnabled.Location = New System.Drawing.Point(152, 9)
        Me.CheckBoxEnabled.Name = "CheckBoxEnabled"
        Me.CheckBoxEnabled.Size = New System.Drawing.Size(75, 23)
        Me.CheckBoxEnabled.TabIndex = 2
        Me.CheckBoxEnabled.Text = "Start"
        Me.CheckBoxEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxEnabled.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Enabled = False
        Me.ButtonSave.Location = New System.Drawing.Point(233, 9)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSave.TabIndex = 3
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'tbPort
        '
        Me.tbPort.Location = New System.Drawing.Point(360, 11)
        Me.tbPort.Name = "tbPort"
        Me.tbPort.Size = New System.Drawing.Size(101, 20)
        Me.tbPort.TabIndex = 4
        Me.tbPort.Text = "11000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(325, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Port:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(467, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "buffer size:"
        '
        'tbBufferSize
        '
        Me.tbBufferSize.Location = New System.Drawing.Point(531, 11)
        Me.tbBufferSize.Name = "tbBufferSize"
        Me.tbBufferSize.Size = New System.Drawing.Size(101, 20)
        Me.tbBufferSize.TabIndex = 6
        Me.tbBufferSize.Text = "100000"
        '
        'Main
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(643, 269)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbBufferSize)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbPort)
        Me.Controls.Add(Me.tbText)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.CheckBoxEnabled)
        Me.Controls.Add(Me.LabelBytesReceived)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = My.Resources.Resources.Vallerix_Diagnostics_TraceViewer
        Me.Name = "Main"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelBytesReceived As System.Windows.Forms.Label
    Friend WithEvents CheckBoxEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents tbText As System.Windows.Forms.TextBox
    Friend WithEvents tbPort As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbBufferSize As System.Windows.Forms.TextBox

End Class
