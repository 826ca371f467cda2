<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizzardTwinDriverProbeCalc
    Inherits WizzContent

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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbUseCalc As System.Windows.Forms.CheckBox
    Friend WithEvents nudDisY1X As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudDisY1Y2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pbTwinDriveProbeCalcPicture As System.Windows.Forms.PictureBox

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbUseCalc = New System.Windows.Forms.CheckBox()
        Me.nudDisY1X = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nudDisY1Y2 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pbTwinDriveProbeCalcPicture = New System.Windows.Forms.PictureBox()
        Me.GroupBoxTitle.SuspendLayout()
        CType(Me.nudDisY1X, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDisY1Y2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTwinDriveProbeCalcPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.pbTwinDriveProbeCalcPicture)
        Me.GroupBoxTitle.Controls.Add(Me.cbUseCalc)
        Me.GroupBoxTitle.Controls.Add(Me.Label1)
        Me.GroupBoxTitle.Controls.Add(Me.Label4)
        Me.GroupBoxTitle.Controls.Add(Me.nudDisY1Y2)
        Me.GroupBoxTitle.Controls.Add(Me.nudDisY1X)
        Me.GroupBoxTitle.Controls.Add(Me.Label2)
        Me.GroupBoxTitle.Controls.Add(Me.Label3)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 75)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(239, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Distance Y1 scale to X scale zero mark"
        '
        'cbUseCalc
        '
        Me.cbUseCalc.AutoSize = True
        Me.cbUseCalc.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbUseCalc.Location = New System.Drawing.Point(66, 21)
        Me.cbUseCalc.Name = "cbUseCalc"
        Me.cbUseCalc.Size = New System.Drawing.Size(227, 20)
        Me.cbUseCalc.TabIndex = 1
        Me.cbUseCalc.Text = "Use Twin Drive Probe Calculation"
        Me.cbUseCalc.UseVisualStyleBackColor = True
        '
        'nudDisY1X
        '
        Me.nudDisY1X.Location = New System.Drawing.Point(277, 73)
        Me.nudDisY1X.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.nudDisY1X.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.nudDisY1X.Name = "nudDisY1X"
        Me.nudDisY1X.Size = New System.Drawing.Size(97, 22)
        Me.nudDisY1X.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(380, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "[mm]"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(380, 103)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "[mm]"
        '
        'nudDisY1Y2
        '
        Me.nudDisY1Y2.Location = New System.Drawing.Point(277, 101)
        Me.nudDisY1Y2.Maximum = New Decimal(New Integer() {-727379968, 232, 0, 0})
        Me.nudDisY1Y2.Minimum = New Decimal(New Integer() {-727379968, 232, 0, -2147483648})
        Me.nudDisY1Y2.Name = "nudDisY1Y2"
        Me.nudDisY1Y2.Size = New System.Drawing.Size(97, 22)
        Me.nudDisY1Y2.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(92, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(179, 16)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Distance between Y1 and Y2"
        '
        'pbTwinDriveProbeCalcPicture
        '
        Me.pbTwinDriveProbeCalcPicture.Location = New System.Drawing.Point(84, 181)
        Me.pbTwinDriveProbeCalcPicture.Name = "pbTwinDriveProbeCalcPicture"
        Me.pbTwinDriveProbeCalcPicture.Size = New System.Drawing.Size(374, 288)
        Me.pbTwinDriveProbeCalcPicture.TabIndex = 11
        Me.pbTwinDriveProbeCalcPicture.TabStop = False
        '
        'WizzardTwinDriverProbeCalc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "WizzardTwinDriverProbeCalc"
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.GroupBoxTitle.PerformLayout()
        CType(Me.nudDisY1X, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDisY1Y2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTwinDriveProbeCalcPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
