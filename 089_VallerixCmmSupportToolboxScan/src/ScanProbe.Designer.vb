<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScanProbe
    Inherits Vallerix.Cmm.Support.Wizzard.WizzContent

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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbCalibrationMatrix = New System.Windows.Forms.GroupBox()
        Me.tg3 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lg3 = New System.Windows.Forms.Label()
        Me.bLoadCalibrationMatrix = New System.Windows.Forms.Button()
        Me.tg2 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lg2 = New System.Windows.Forms.Label()
        Me.tg1 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lg1 = New System.Windows.Forms.Label()
        Me.tb3 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lb3 = New System.Windows.Forms.Label()
        Me.tb2 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lb2 = New System.Windows.Forms.Label()
        Me.tb1 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lb1 = New System.Windows.Forms.Label()
        Me.ta3 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.la3 = New System.Windows.Forms.Label()
        Me.ta2 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.la2 = New System.Windows.Forms.Label()
        Me.ta1 = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.la1 = New System.Windows.Forms.Label()
        Me.bHomeProbe = New System.Windows.Forms.Button()
        Me.gbRotation = New System.Windows.Forms.GroupBox()
        Me.tRotZ = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lz = New System.Windows.Forms.Label()
        Me.tRotY = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.ly = New System.Windows.Forms.Label()
        Me.tRotX = New Vallerix.Cmm.Support.Forms.NumericUpDown()
        Me.lx = New System.Windows.Forms.Label()
        Me.gbOffset = New System.Windows.Forms.GroupBox()
        Me.toz = New System.Windows.Forms.Label()
        Me.loz = New System.Windows.Forms.Label()
        Me.toy = New System.Windows.Forms.Label()
        Me.loy = New System.Windows.Forms.Label()
        Me.tox = New System.Windows.Forms.Label()
        Me.lox = New System.Windows.Forms.Label()
        Me.uDeflection = New ScanProbeDeflection()
        Me.GroupBoxTitle.SuspendLayout()
        Me.gbCalibrationMatrix.SuspendLayout()
        CType(Me.tg3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tg2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tg1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tb3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tb2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tb1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ta3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ta2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ta1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRotation.SuspendLayout()
        CType(Me.tRotZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tRotY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tRotX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOffset.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxTitle
        '
        Me.GroupBoxTitle.Controls.Add(Me.uDeflection)
        Me.GroupBoxTitle.Controls.Add(Me.gbOffset)
        Me.GroupBoxTitle.Controls.Add(Me.gbRotation)
        Me.GroupBoxTitle.Controls.Add(Me.gbCalibrationMatrix)
        Me.GroupBoxTitle.Size = New System.Drawing.Size(550, 510)
        '
        'gbCalibrationMatrix
        '
        Me.gbCalibrationMatrix.Controls.Add(Me.tg3)
        Me.gbCalibrationMatrix.Controls.Add(Me.lg3)
        Me.gbCalibrationMatrix.Controls.Add(Me.bLoadCalibrationMatrix)
        Me.gbCalibrationMatrix.Controls.Add(Me.tg2)
        Me.gbCalibrationMatrix.Controls.Add(Me.lg2)
        Me.gbCalibrationMatrix.Controls.Add(Me.tg1)
        Me.gbCalibrationMatrix.Controls.Add(Me.lg1)
        Me.gbCalibrationMatrix.Controls.Add(Me.tb3)
        Me.gbCalibrationMatrix.Controls.Add(Me.lb3)
        Me.gbCalibrationMatrix.Controls.Add(Me.tb2)
        Me.gbCalibrationMatrix.Controls.Add(Me.lb2)
        Me.gbCalibrationMatrix.Controls.Add(Me.tb1)
        Me.gbCalibrationMatrix.Controls.Add(Me.lb1)
        Me.gbCalibrationMatrix.Controls.Add(Me.ta3)
        Me.gbCalibrationMatrix.Controls.Add(Me.la3)
        Me.gbCalibrationMatrix.Controls.Add(Me.ta2)
        Me.gbCalibrationMatrix.Controls.Add(Me.la2)
        Me.gbCalibrationMatrix.Controls.Add(Me.ta1)
        Me.gbCalibrationMatrix.Controls.Add(Me.la1)
        Me.gbCalibrationMatrix.Location = New System.Drawing.Point(6, 159)
        Me.gbCalibrationMatrix.Name = "gbCalibrationMatrix"
        Me.gbCalibrationMatrix.Size = New System.Drawing.Size(538, 120)
        Me.gbCalibrationMatrix.TabIndex = 14
        Me.gbCalibrationMatrix.TabStop = False
        Me.gbCalibrationMatrix.Text = "Calibration Matrix"
        '
        'tg3
        '
        Me.tg3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tg3.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tg3.Location = New System.Drawing.Point(310, 77)
        Me.tg3.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.tg3.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.tg3.Name = "tg3"
        Me.tg3.Size = New System.Drawing.Size(102, 22)
        Me.tg3.TabIndex = 12
        Me.tg3.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lg3
        '
        Me.lg3.AutoSize = True
        Me.lg3.Location = New System.Drawing.Point(281, 79)
        Me.lg3.Name = "lg3"
        Me.lg3.Size = New System.Drawing.Size(23, 16)
        Me.lg3.TabIndex = 66
        Me.lg3.Text = "g3"
        '
        'bLoadCalibrationMatrix
        '
        Me.bLoadCalibrationMatrix.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.bLoadCalibrationMatrix.Location = New System.Drawing.Point(453, 73)
        Me.bLoadCalibrationMatrix.Name = "bLoadCalibrationMatrix"
        Me.bLoadCalibrationMatrix.Size = New System.Drawing.Size(79, 41)
        Me.bLoadCalibrationMatrix.TabIndex = 13
        Me.bLoadCalibrationMatrix.Text = "Activate Matrix"
        Me.bLoadCalibrationMatrix.UseVisualStyleBackColor = True
        '
        'tg2
        '
        Me.tg2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tg2.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tg2.Location = New System.Drawing.Point(173, 77)
        Me.tg2.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.tg2.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.tg2.Name = "tg2"
        Me.tg2.Size = New System.Drawing.Size(102, 22)
        Me.tg2.TabIndex = 11
        Me.tg2.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lg2
        '
        Me.lg2.AutoSize = True
        Me.lg2.Location = New System.Drawing.Point(144, 79)
        Me.lg2.Name = "lg2"
        Me.lg2.Size = New System.Drawing.Size(23, 16)
        Me.lg2.TabIndex = 64
        Me.lg2.Text = "g2"
        '
        'tg1
        '
        Me.tg1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tg1.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tg1.Location = New System.Drawing.Point(35, 77)
        Me.tg1.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.tg1.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.tg1.Name = "tg1"
        Me.tg1.Size = New System.Drawing.Size(102, 22)
        Me.tg1.TabIndex = 10
        Me.tg1.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lg1
        '
        Me.lg1.AutoSize = True
        Me.lg1.Location = New System.Drawing.Point(6, 79)
        Me.lg1.Name = "lg1"
        Me.lg1.Size = New System.Drawing.Size(23, 16)
        Me.lg1.TabIndex = 62
        Me.lg1.Text = "g1"
        '
        'tb3
        '
        Me.tb3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tb3.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tb3.Location = New System.Drawing.Point(310, 49)
        Me.tb3.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.tb3.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.tb3.Name = "tb3"
        Me.tb3.Size = New System.Drawing.Size(102, 22)
        Me.tb3.TabIndex = 9
        Me.tb3.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lb3
        '
        Me.lb3.AutoSize = True
        Me.lb3.Location = New System.Drawing.Point(281, 51)
        Me.lb3.Name = "lb3"
        Me.lb3.Size = New System.Drawing.Size(23, 16)
        Me.lb3.TabIndex = 60
        Me.lb3.Text = "b3"
        '
        'tb2
        '
        Me.tb2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tb2.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tb2.Location = New System.Drawing.Point(173, 49)
        Me.tb2.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.tb2.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.tb2.Name = "tb2"
        Me.tb2.Size = New System.Drawing.Size(102, 22)
        Me.tb2.TabIndex = 8
        Me.tb2.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lb2
        '
        Me.lb2.AutoSize = True
        Me.lb2.Location = New System.Drawing.Point(144, 51)
        Me.lb2.Name = "lb2"
        Me.lb2.Size = New System.Drawing.Size(23, 16)
        Me.lb2.TabIndex = 58
        Me.lb2.Text = "b2"
        '
        'tb1
        '
        Me.tb1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tb1.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tb1.Location = New System.Drawing.Point(35, 49)
        Me.tb1.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.tb1.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.tb1.Name = "tb1"
        Me.tb1.Size = New System.Drawing.Size(102, 22)
        Me.tb1.TabIndex = 7
        Me.tb1.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lb1
        '
        Me.lb1.AutoSize = True
        Me.lb1.Location = New System.Drawing.Point(6, 51)
        Me.lb1.Name = "lb1"
        Me.lb1.Size = New System.Drawing.Size(23, 16)
        Me.lb1.TabIndex = 56
        Me.lb1.Text = "b1"
        '
        'ta3
        '
        Me.ta3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ta3.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ta3.Location = New System.Drawing.Point(310, 21)
        Me.ta3.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.ta3.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.ta3.Name = "ta3"
        Me.ta3.Size = New System.Drawing.Size(102, 22)
        Me.ta3.TabIndex = 6
        Me.ta3.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'la3
        '
        Me.la3.AutoSize = True
        Me.la3.Location = New System.Drawing.Point(281, 23)
        Me.la3.Name = "la3"
        Me.la3.Size = New System.Drawing.Size(23, 16)
        Me.la3.TabIndex = 54
        Me.la3.Text = "a3"
        '
        'ta2
        '
        Me.ta2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ta2.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ta2.Location = New System.Drawing.Point(173, 21)
        Me.ta2.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.ta2.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.ta2.Name = "ta2"
        Me.ta2.Size = New System.Drawing.Size(102, 22)
        Me.ta2.TabIndex = 5
        Me.ta2.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'la2
        '
        Me.la2.AutoSize = True
        Me.la2.Location = New System.Drawing.Point(144, 23)
        Me.la2.Name = "la2"
        Me.la2.Size = New System.Drawing.Size(23, 16)
        Me.la2.TabIndex = 52
        Me.la2.Text = "a2"
        '
        'ta1
        '
        Me.ta1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ta1.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ta1.Location = New System.Drawing.Point(35, 21)
        Me.ta1.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.ta1.Minimum = New Decimal(New Integer() {1000000000, 0, 0, -2147483648})
        Me.ta1.Name = "ta1"
        Me.ta1.Size = New System.Drawing.Size(102, 22)
        Me.ta1.TabIndex = 4
        Me.ta1.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'la1
        '
        Me.la1.AutoSize = True
        Me.la1.Location = New System.Drawing.Point(6, 23)
        Me.la1.Name = "la1"
        Me.la1.Size = New System.Drawing.Size(23, 16)
        Me.la1.TabIndex = 15
        Me.la1.Text = "a1"
        '
        'bHomeProbe
        '
        Me.bHomeProbe.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.bHomeProbe.Location = New System.Drawing.Point(453, 16)
        Me.bHomeProbe.Name = "bHomeProbe"
        Me.bHomeProbe.Size = New System.Drawing.Size(79, 41)
        Me.bHomeProbe.TabIndex = 0
        Me.bHomeProbe.Text = "Home Probe"
        '
        'gbRotation
        '
        Me.gbRotation.Controls.Add(Me.tRotZ)
        Me.gbRotation.Controls.Add(Me.lz)
        Me.gbRotation.Controls.Add(Me.tRotY)
        Me.gbRotation.Controls.Add(Me.ly)
        Me.gbRotation.Controls.Add(Me.tRotX)
        Me.gbRotation.Controls.Add(Me.lx)
        Me.gbRotation.Location = New System.Drawing.Point(6, 90)
        Me.gbRotation.Name = "gbRotation"
        Me.gbRotation.Size = New System.Drawing.Size(538, 63)
        Me.gbRotation.TabIndex = 97
        Me.gbRotation.TabStop = False
        Me.gbRotation.Text = "Rotation Euler XYZ [deg]"
        '
        'tRotZ
        '
        Me.tRotZ.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tRotZ.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tRotZ.Location = New System.Drawing.Point(310, 21)
        Me.tRotZ.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.tRotZ.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.tRotZ.Name = "tRotZ"
        Me.tRotZ.Size = New System.Drawing.Size(102, 22)
        Me.tRotZ.TabIndex = 3
        Me.tRotZ.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lz
        '
        Me.lz.AutoSize = True
        Me.lz.Location = New System.Drawing.Point(288, 23)
        Me.lz.Name = "lz"
        Me.lz.Size = New System.Drawing.Size(16, 16)
        Me.lz.TabIndex = 60
        Me.lz.Text = "Z"
        '
        'tRotY
        '
        Me.tRotY.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tRotY.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tRotY.Location = New System.Drawing.Point(173, 21)
        Me.tRotY.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.tRotY.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.tRotY.Name = "tRotY"
        Me.tRotY.Size = New System.Drawing.Size(102, 22)
        Me.tRotY.TabIndex = 2
        Me.tRotY.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'ly
        '
        Me.ly.AutoSize = True
        Me.ly.Location = New System.Drawing.Point(150, 23)
        Me.ly.Name = "ly"
        Me.ly.Size = New System.Drawing.Size(17, 16)
        Me.ly.TabIndex = 58
        Me.ly.Text = "Y"
        '
        'tRotX
        '
        Me.tRotX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tRotX.Increment = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tRotX.Location = New System.Drawing.Point(28, 21)
        Me.tRotX.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.tRotX.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.tRotX.Name = "tRotX"
        Me.tRotX.Size = New System.Drawing.Size(102, 22)
        Me.tRotX.TabIndex = 1
        Me.tRotX.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lx
        '
        Me.lx.AutoSize = True
        Me.lx.Location = New System.Drawing.Point(6, 23)
        Me.lx.Name = "lx"
        Me.lx.Size = New System.Drawing.Size(16, 16)
        Me.lx.TabIndex = 56
        Me.lx.Text = "X"
        '
        'gbOffset
        '
        Me.gbOffset.Controls.Add(Me.toz)
        Me.gbOffset.Controls.Add(Me.loz)
        Me.gbOffset.Controls.Add(Me.toy)
        Me.gbOffset.Controls.Add(Me.bHomeProbe)
        Me.gbOffset.Controls.Add(Me.loy)
        Me.gbOffset.Controls.Add(Me.tox)
        Me.gbOffset.Controls.Add(Me.lox)
        Me.gbOffset.Location = New System.Drawing.Point(6, 21)
        Me.gbOffset.Name = "gbOffset"
        Me.gbOffset.Size = New System.Drawing.Size(538, 63)
        Me.gbOffset.TabIndex = 98
        Me.gbOffset.TabStop = False
        Me.gbOffset.Text = "Probe Offset ADC [cts]"
        '
        'toz
        '
        Me.toz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.toz.ForeColor = System.Drawing.SystemColors.WindowText
        Me.toz.Location = New System.Drawing.Point(310, 21)
        Me.toz.Name = "toz"
        Me.toz.Size = New System.Drawing.Size(102, 22)
        Me.toz.TabIndex = 61
        '
        'loz
        '
        Me.loz.AutoSize = True
        Me.loz.Location = New System.Drawing.Point(288, 23)
        Me.loz.Name = "loz"
        Me.loz.Size = New System.Drawing.Size(16, 16)
        Me.loz.TabIndex = 60
        Me.loz.Text = "Z"
        '
        'toy
        '
        Me.toy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.toy.ForeColor = System.Drawing.SystemColors.WindowText
        Me.toy.Location = New System.Drawing.Point(173, 21)
        Me.toy.Name = "toy"
        Me.toy.Size = New System.Drawing.Size(102, 22)
        Me.toy.TabIndex = 59
        '
        'loy
        '
        Me.loy.AutoSize = True
        Me.loy.Location = New System.Drawing.Point(150, 23)
        Me.loy.Name = "loy"
        Me.loy.Size = New System.Drawing.Size(17, 16)
        Me.loy.TabIndex = 58
        Me.loy.Text = "Y"
        '
        'tox
        '
        Me.tox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tox.Location = New System.Drawing.Point(28, 21)
        Me.tox.Name = "tox"
        Me.tox.Size = New System.Drawing.Size(102, 22)
        Me.tox.TabIndex = 57
        '
        'lox
        '
        Me.lox.AutoSize = True
        Me.lox.Location = New System.Drawing.Point(6, 23)
        Me.lox.Name = "lox"
        Me.lox.Size = New System.Drawing.Size(16, 16)
        Me.lox.TabIndex = 56
        Me.lox.Text = "X"
        '
        'uDeflection
        '
        Me.uDeflection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uDeflection.Deflection = 0R
        Me.uDeflection.DeflectionMax = 3.0R
        Me.uDeflection.Location = New System.Drawing.Point(11, 674)
        Me.uDeflection.Margin = New System.Windows.Forms.Padding(0)
        Me.uDeflection.Name = "uDeflection"
        Me.uDeflection.Size = New System.Drawing.Size(956, 81)
        Me.uDeflection.TabIndex = 100
        '
        'ScanProbe
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Name = "ScanProbe"
        Me.Size = New System.Drawing.Size(550, 510)
        Me.GroupBoxTitle.ResumeLayout(False)
        Me.gbCalibrationMatrix.ResumeLayout(False)
        Me.gbCalibrationMatrix.PerformLayout()
        CType(Me.tg3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tg2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tg1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tb3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tb2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tb1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ta3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ta2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ta1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRotation.ResumeLayout(False)
        Me.gbRotation.PerformLayout()
        CType(Me.tRotZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tRotY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tRotX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOffset.ResumeLayout(False)
        Me.gbOffset.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents gbCalibrationMatrix As System.Windows.Forms.GroupBox
    Private WithEvents ta1 As Forms.NumericUpDown
    Private WithEvents la1 As System.Windows.Forms.Label
    Private WithEvents bHomeProbe As System.Windows.Forms.Button
    Private WithEvents ta2 As Forms.NumericUpDown
    Private WithEvents la2 As System.Windows.Forms.Label
    Private WithEvents ta3 As Forms.NumericUpDown
    Private WithEvents la3 As System.Windows.Forms.Label
    Private WithEvents tb3 As Forms.NumericUpDown
    Private WithEvents lb3 As System.Windows.Forms.Label
    Private WithEvents tb2 As Forms.NumericUpDown
    Private WithEvents lb2 As System.Windows.Forms.Label
    Private WithEvents tb1 As Forms.NumericUpDown
    Private WithEvents lb1 As System.Windows.Forms.Label
    Private WithEvents tg3 As Forms.NumericUpDown
    Private WithEvents lg3 As System.Windows.Forms.Label
    Private WithEvents tg2 As Forms.NumericUpDown
    Private WithEvents lg2 As System.Windows.Forms.Label
    Private WithEvents tg1 As Forms.NumericUpDown
    Private WithEvents lg1 As System.Windows.Forms.Label
    Friend WithEvents bLoadCalibrationMatrix As System.Windows.Forms.Button
    Friend WithEvents gbRotation As System.Windows.Forms.GroupBox
    Private WithEvents tRotZ As Forms.NumericUpDown
    Private WithEvents lz As System.Windows.Forms.Label
    Private WithEvents tRotY As Forms.NumericUpDown
    Private WithEvents ly As System.Windows.Forms.Label
    Private WithEvents tRotX As Forms.NumericUpDown
    Private WithEvents lx As System.Windows.Forms.Label
    Friend WithEvents gbOffset As System.Windows.Forms.GroupBox
    Private WithEvents toz As System.Windows.Forms.Label
    Private WithEvents loz As System.Windows.Forms.Label
    Private WithEvents toy As System.Windows.Forms.Label
    Private WithEvents loy As System.Windows.Forms.Label
    Private WithEvents tox As System.Windows.Forms.Label
    Private WithEvents lox As System.Windows.Forms.Label
    Friend WithEvents uDeflection As ScanProbeDeflection
End Class
