<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LEDsSettings
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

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
        Me.ttLinFact = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbSettings = New System.Windows.Forms.GroupBox
        Me.nudCurrent20 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent19 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent18 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent17 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent16 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent15 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent14 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent13 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent12 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent11 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent10 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent09 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent08 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent07 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent06 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent05 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent04 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent03 = New System.Windows.Forms.NumericUpDown
        Me.nudCurrent02 = New System.Windows.Forms.NumericUpDown
        Me.lblMaxCurrent = New System.Windows.Forms.Label
        Me.nudCurrent01 = New System.Windows.Forms.NumericUpDown
        Me.nudLED20 = New System.Windows.Forms.NumericUpDown
        Me.nudLED19 = New System.Windows.Forms.NumericUpDown
        Me.nudLED18 = New System.Windows.Forms.NumericUpDown
        Me.nudLED17 = New System.Windows.Forms.NumericUpDown
        Me.nudLED16 = New System.Windows.Forms.NumericUpDown
        Me.nudLED15 = New System.Windows.Forms.NumericUpDown
        Me.nudLED14 = New System.Windows.Forms.NumericUpDown
        Me.nudLED13 = New System.Windows.Forms.NumericUpDown
        Me.nudLED12 = New System.Windows.Forms.NumericUpDown
        Me.nudLED11 = New System.Windows.Forms.NumericUpDown
        Me.nudLED10 = New System.Windows.Forms.NumericUpDown
        Me.nudLED09 = New System.Windows.Forms.NumericUpDown
        Me.nudLED08 = New System.Windows.Forms.NumericUpDown
        Me.nudLED07 = New System.Windows.Forms.NumericUpDown
        Me.nudLED06 = New System.Windows.Forms.NumericUpDown
        Me.nudLED05 = New System.Windows.Forms.NumericUpDown
        Me.nudLED04 = New System.Windows.Forms.NumericUpDown
        Me.nudLED03 = New System.Windows.Forms.NumericUpDown
        Me.nudLED02 = New System.Windows.Forms.NumericUpDown
        Me.nudLED01 = New System.Windows.Forms.NumericUpDown
        Me.gbMaxBoardCurrent = New System.Windows.Forms.GroupBox
        Me.nudCh13_20 = New System.Windows.Forms.NumericUpDown
        Me.nudCh11_12 = New System.Windows.Forms.NumericUpDown
        Me.nudCh3_10 = New System.Windows.Forms.NumericUpDown
        Me.nudCh1_2 = New System.Windows.Forms.NumericUpDown
        Me.lblChannel1320 = New System.Windows.Forms.Label
        Me.lblChannel1112 = New System.Windows.Forms.Label
        Me.lblChannel310 = New System.Windows.Forms.Label
        Me.lblChannel12 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.gbSettings.SuspendLayout()
        CType(Me.nudCurrent20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent09, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent08, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent07, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent06, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent05, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent04, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent03, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCurrent01, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED09, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED08, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED07, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED06, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED05, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED04, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED03, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLED01, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbMaxBoardCurrent.SuspendLayout()
        CType(Me.nudCh13_20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCh11_12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCh3_10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCh1_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbSettings
        '
        Me.gbSettings.Controls.Add(Me.nudCurrent20)
        Me.gbSettings.Controls.Add(Me.nudCurrent19)
        Me.gbSettings.Controls.Add(Me.nudCurrent18)
        Me.gbSettings.Controls.Add(Me.nudCurrent17)
        Me.gbSettings.Controls.Add(Me.nudCurrent16)
        Me.gbSettings.Controls.Add(Me.nudCurrent15)
        Me.gbSettings.Controls.Add(Me.nudCurrent14)
        Me.gbSettings.Controls.Add(Me.nudCurrent13)
        Me.gbSettings.Controls.Add(Me.nudCurrent12)
        Me.gbSettings.Controls.Add(Me.nudCurrent11)
        Me.gbSettings.Controls.Add(Me.nudCurrent10)
        Me.gbSettings.Controls.Add(Me.nudCurrent09)
        Me.gbSettings.Controls.Add(Me.nudCurrent08)
        Me.gbSettings.Controls.Add(Me.nudCurrent07)
        Me.gbSettings.Controls.Add(Me.nudCurrent06)
        Me.gbSettings.Controls.Add(Me.nudCurrent05)
        Me.gbSettings.Controls.Add(Me.nudCurrent04)
        Me.gbSettings.Controls.Add(Me.nudCurrent03)
        Me.gbSettings.Controls.Add(Me.nudCurrent02)
        Me.gbSettings.Controls.Add(Me.lblMaxCurrent)
        Me.gbSettings.Controls.Add(Me.nudCurrent01)
        Me.gbSettings.Controls.Add(Me.nudLED20)
        Me.gbSettings.Controls.Add(Me.nudLED19)
        Me.gbSettings.Controls.Add(Me.nudLED18)
        Me.gbSettings.Controls.Add(Me.nudLED17)
        Me.gbSettings.Controls.Add(Me.nudLED16)
        Me.gbSettings.Controls.Add(Me.nudLED15)
        Me.gbSettings.Controls.Add(Me.nudLED14)
        Me.gbSettings.Controls.Add(Me.nudLED13)
        Me.gbSettings.Controls.Add(Me.nudLED12)
        Me.gbSettings.Controls.Add(Me.nudLED11)
        Me.gbSettings.Controls.Add(Me.nudLED10)
        Me.gbSettings.Controls.Add(Me.nudLED09)
        Me.gbSettings.Controls.Add(Me.nudLED08)
        Me.gbSettings.Controls.Add(Me.nudLED07)
        Me.gbSettings.Controls.Add(Me.nudLED06)
        Me.gbSettings.Controls.Add(Me.nudLED05)
        Me.gbSettings.Controls.Add(Me.nudLED04)
        Me.gbSettings.Controls.Add(Me.nudLED03)
        Me.gbSettings.Controls.Add(Me.nudLED02)
        Me.gbSettings.Controls.Add(Me.nudLED01)
        Me.gbSettings.Controls.Add(Me.gbMaxBoardCurrent)
        Me.gbSettings.Controls.Add(Me.Label3)
        Me.gbSettings.Location = New System.Drawing.Point(3, 5)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(547, 524)
        Me.gbSettings.TabIndex = 1
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "Settings"
        '
        'nudCurrent20
        '
        Me.nudCurrent20.DecimalPlaces = 1
        Me.nudCurrent20.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent20.Location = New System.Drawing.Point(227, 489)
        Me.nudCurrent20.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent20.Name = "nudCurrent20"
        Me.nudCurrent20.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent20.TabIndex = 79
        Me.nudCurrent20.Tag = "20"
        '
        'nudCurrent19
        '
        Me.nudCurrent19.DecimalPlaces = 1
        Me.nudCurrent19.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent19.Location = New System.Drawing.Point(227, 466)
        Me.nudCurrent19.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent19.Name = "nudCurrent19"
        Me.nudCurrent19.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent19.TabIndex = 78
        Me.nudCurrent19.Tag = "19"
        '
        'nudCurrent18
        '
        Me.nudCurrent18.DecimalPlaces = 1
        Me.nudCurrent18.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent18.Location = New System.Drawing.Point(227, 443)
        Me.nudCurrent18.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent18.Name = "nudCurrent18"
        Me.nudCurrent18.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent18.TabIndex = 77
        Me.nudCurrent18.Tag = "18"
        '
        'nudCurrent17
        '
        Me.nudCurrent17.DecimalPlaces = 1
        Me.nudCurrent17.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent17.Location = New System.Drawing.Point(227, 420)
        Me.nudCurrent17.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent17.Name = "nudCurrent17"
        Me.nudCurrent17.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent17.TabIndex = 76
        Me.nudCurrent17.Tag = "17"
        '
        'nudCurrent16
        '
        Me.nudCurrent16.DecimalPlaces = 1
        Me.nudCurrent16.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent16.Location = New System.Drawing.Point(227, 397)
        Me.nudCurrent16.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent16.Name = "nudCurrent16"
        Me.nudCurrent16.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent16.TabIndex = 75
        Me.nudCurrent16.Tag = "16"
        '
        'nudCurrent15
        '
        Me.nudCurrent15.DecimalPlaces = 1
        Me.nudCurrent15.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent15.Location = New System.Drawing.Point(227, 374)
        Me.nudCurrent15.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent15.Name = "nudCurrent15"
        Me.nudCurrent15.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent15.TabIndex = 74
        Me.nudCurrent15.Tag = "15"
        '
        'nudCurrent14
        '
        Me.nudCurrent14.DecimalPlaces = 1
        Me.nudCurrent14.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent14.Location = New System.Drawing.Point(227, 351)
        Me.nudCurrent14.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent14.Name = "nudCurrent14"
        Me.nudCurrent14.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent14.TabIndex = 73
        Me.nudCurrent14.Tag = "14"
        '
        'nudCurrent13
        '
        Me.nudCurrent13.DecimalPlaces = 1
        Me.nudCurrent13.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent13.Location = New System.Drawing.Point(227, 328)
        Me.nudCurrent13.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent13.Name = "nudCurrent13"
        Me.nudCurrent13.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent13.TabIndex = 72
        Me.nudCurrent13.Tag = "13"
        '
        'nudCurrent12
        '
        Me.nudCurrent12.DecimalPlaces = 1
        Me.nudCurrent12.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent12.Location = New System.Drawing.Point(227, 305)
        Me.nudCurrent12.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent12.Name = "nudCurrent12"
        Me.nudCurrent12.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent12.TabIndex = 71
        Me.nudCurrent12.Tag = "12"
        '
        'nudCurrent11
        '
        Me.nudCurrent11.DecimalPlaces = 1
        Me.nudCurrent11.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent11.Location = New System.Drawing.Point(228, 282)
        Me.nudCurrent11.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent11.Name = "nudCurrent11"
        Me.nudCurrent11.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent11.TabIndex = 70
        Me.nudCurrent11.Tag = "11"
        '
        'nudCurrent10
        '
        Me.nudCurrent10.DecimalPlaces = 1
        Me.nudCurrent10.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent10.Location = New System.Drawing.Point(228, 259)
        Me.nudCurrent10.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent10.Name = "nudCurrent10"
        Me.nudCurrent10.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent10.TabIndex = 69
        Me.nudCurrent10.Tag = "10"
        '
        'nudCurrent09
        '
        Me.nudCurrent09.DecimalPlaces = 1
        Me.nudCurrent09.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent09.Location = New System.Drawing.Point(228, 236)
        Me.nudCurrent09.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent09.Name = "nudCurrent09"
        Me.nudCurrent09.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent09.TabIndex = 68
        Me.nudCurrent09.Tag = "9"
        '
        'nudCurrent08
        '
        Me.nudCurrent08.DecimalPlaces = 1
        Me.nudCurrent08.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent08.Location = New System.Drawing.Point(227, 213)
        Me.nudCurrent08.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent08.Name = "nudCurrent08"
        Me.nudCurrent08.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent08.TabIndex = 67
        Me.nudCurrent08.Tag = "8"
        '
        'nudCurrent07
        '
        Me.nudCurrent07.DecimalPlaces = 1
        Me.nudCurrent07.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent07.Location = New System.Drawing.Point(227, 190)
        Me.nudCurrent07.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent07.Name = "nudCurrent07"
        Me.nudCurrent07.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent07.TabIndex = 66
        Me.nudCurrent07.Tag = "7"
        '
        'nudCurrent06
        '
        Me.nudCurrent06.DecimalPlaces = 1
        Me.nudCurrent06.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent06.Location = New System.Drawing.Point(227, 167)
        Me.nudCurrent06.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent06.Name = "nudCurrent06"
        Me.nudCurrent06.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent06.TabIndex = 65
        Me.nudCurrent06.Tag = "6"
        '
        'nudCurrent05
        '
        Me.nudCurrent05.DecimalPlaces = 1
        Me.nudCurrent05.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent05.Location = New System.Drawing.Point(227, 144)
        Me.nudCurrent05.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent05.Name = "nudCurrent05"
        Me.nudCurrent05.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent05.TabIndex = 64
        Me.nudCurrent05.Tag = "5"
        '
        'nudCurrent04
        '
        Me.nudCurrent04.DecimalPlaces = 1
        Me.nudCurrent04.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent04.Location = New System.Drawing.Point(227, 121)
        Me.nudCurrent04.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent04.Name = "nudCurrent04"
        Me.nudCurrent04.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent04.TabIndex = 63
        Me.nudCurrent04.Tag = "4"
        '
        'nudCurrent03
        '
        Me.nudCurrent03.DecimalPlaces = 1
        Me.nudCurrent03.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent03.Location = New System.Drawing.Point(228, 98)
        Me.nudCurrent03.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent03.Name = "nudCurrent03"
        Me.nudCurrent03.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent03.TabIndex = 62
        Me.nudCurrent03.Tag = "3"
        '
        'nudCurrent02
        '
        Me.nudCurrent02.DecimalPlaces = 1
        Me.nudCurrent02.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent02.Location = New System.Drawing.Point(227, 75)
        Me.nudCurrent02.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent02.Name = "nudCurrent02"
        Me.nudCurrent02.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent02.TabIndex = 61
        Me.nudCurrent02.Tag = "2"
        '
        'lblMaxCurrent
        '
        Me.lblMaxCurrent.AutoSize = True
        Me.lblMaxCurrent.Location = New System.Drawing.Point(225, 34)
        Me.lblMaxCurrent.Name = "lblMaxCurrent"
        Me.lblMaxCurrent.Size = New System.Drawing.Size(111, 13)
        Me.lblMaxCurrent.TabIndex = 60
        Me.lblMaxCurrent.Text = "Maximum current [mA]"
        '
        'nudCurrent01
        '
        Me.nudCurrent01.DecimalPlaces = 1
        Me.nudCurrent01.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.nudCurrent01.Location = New System.Drawing.Point(227, 51)
        Me.nudCurrent01.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudCurrent01.Name = "nudCurrent01"
        Me.nudCurrent01.Size = New System.Drawing.Size(95, 20)
        Me.nudCurrent01.TabIndex = 59
        Me.nudCurrent01.Tag = "1"
        '
        'nudLED20
        '
        Me.nudLED20.DecimalPlaces = 2
        Me.nudLED20.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED20.Location = New System.Drawing.Point(126, 489)
        Me.nudLED20.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED20.Name = "nudLED20"
        Me.nudLED20.Size = New System.Drawing.Size(95, 20)
        Me.nudLED20.TabIndex = 58
        Me.nudLED20.Tag = "20"
        '
        'nudLED19
        '
        Me.nudLED19.DecimalPlaces = 2
        Me.nudLED19.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED19.Location = New System.Drawing.Point(126, 466)
        Me.nudLED19.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED19.Name = "nudLED19"
        Me.nudLED19.Size = New System.Drawing.Size(95, 20)
        Me.nudLED19.TabIndex = 55
        Me.nudLED19.Tag = "19"
        '
        'nudLED18
        '
        Me.nudLED18.DecimalPlaces = 2
        Me.nudLED18.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED18.Location = New System.Drawing.Point(126, 443)
        Me.nudLED18.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED18.Name = "nudLED18"
        Me.nudLED18.Size = New System.Drawing.Size(95, 20)
        Me.nudLED18.TabIndex = 52
        Me.nudLED18.Tag = "18"
        '
        'nudLED17
        '
        Me.nudLED17.DecimalPlaces = 2
        Me.nudLED17.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED17.Location = New System.Drawing.Point(126, 420)
        Me.nudLED17.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED17.Name = "nudLED17"
        Me.nudLED17.Size = New System.Drawing.Size(95, 20)
        Me.nudLED17.TabIndex = 49
        Me.nudLED17.Tag = "17"
        '
        'nudLED16
        '
        Me.nudLED16.DecimalPlaces = 2
        Me.nudLED16.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED16.Location = New System.Drawing.Point(126, 397)
        Me.nudLED16.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED16.Name = "nudLED16"
        Me.nudLED16.Size = New System.Drawing.Size(95, 20)
        Me.nudLED16.TabIndex = 46
        Me.nudLED16.Tag = "16"
        '
        'nudLED15
        '
        Me.nudLED15.DecimalPlaces = 2
        Me.nudLED15.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED15.Location = New System.Drawing.Point(126, 374)
        Me.nudLED15.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED15.Name = "nudLED15"
        Me.nudLED15.Size = New System.Drawing.Size(95, 20)
        Me.nudLED15.TabIndex = 43
        Me.nudLED15.Tag = "15"
        '
        'nudLED14
        '
        Me.nudLED14.DecimalPlaces = 2
        Me.nudLED14.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED14.Location = New System.Drawing.Point(126, 351)
        Me.nudLED14.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED14.Name = "nudLED14"
        Me.nudLED14.Size = New System.Drawing.Size(95, 20)
        Me.nudLED14.TabIndex = 40
        Me.nudLED14.Tag = "14"
        '
        'nudLED13
        '
        Me.nudLED13.DecimalPlaces = 2
        Me.nudLED13.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED13.Location = New System.Drawing.Point(126, 328)
        Me.nudLED13.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED13.Name = "nudLED13"
        Me.nudLED13.Size = New System.Drawing.Size(95, 20)
        Me.nudLED13.TabIndex = 37
        Me.nudLED13.Tag = "13"
        '
        'nudLED12
        '
        Me.nudLED12.DecimalPlaces = 2
        Me.nudLED12.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED12.Location = New System.Drawing.Point(126, 305)
        Me.nudLED12.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED12.Name = "nudLED12"
        Me.nudLED12.Size = New System.Drawing.Size(95, 20)
        Me.nudLED12.TabIndex = 34
        Me.nudLED12.Tag = "12"
        '
        'nudLED11
        '
        Me.nudLED11.DecimalPlaces = 2
        Me.nudLED11.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED11.Location = New System.Drawing.Point(126, 282)
        Me.nudLED11.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED11.Name = "nudLED11"
        Me.nudLED11.Size = New System.Drawing.Size(95, 20)
        Me.nudLED11.TabIndex = 31
        Me.nudLED11.Tag = "11"
        '
        'nudLED10
        '
        Me.nudLED10.DecimalPlaces = 2
        Me.nudLED10.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED10.Location = New System.Drawing.Point(126, 259)
        Me.nudLED10.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED10.Name = "nudLED10"
        Me.nudLED10.Size = New System.Drawing.Size(95, 20)
        Me.nudLED10.TabIndex = 28
        Me.nudLED10.Tag = "10"
        '
        'nudLED09
        '
        Me.nudLED09.DecimalPlaces = 2
        Me.nudLED09.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED09.Location = New System.Drawing.Point(126, 236)
        Me.nudLED09.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED09.Name = "nudLED09"
        Me.nudLED09.Size = New System.Drawing.Size(95, 20)
        Me.nudLED09.TabIndex = 25
        Me.nudLED09.Tag = "9"
        '
        'nudLED08
        '
        Me.nudLED08.DecimalPlaces = 2
        Me.nudLED08.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED08.Location = New System.Drawing.Point(126, 213)
        Me.nudLED08.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED08.Name = "nudLED08"
        Me.nudLED08.Size = New System.Drawing.Size(95, 20)
        Me.nudLED08.TabIndex = 22
        Me.nudLED08.Tag = "8"
        '
        'nudLED07
        '
        Me.nudLED07.DecimalPlaces = 2
        Me.nudLED07.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED07.Location = New System.Drawing.Point(126, 190)
        Me.nudLED07.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED07.Name = "nudLED07"
        Me.nudLED07.Size = New System.Drawing.Size(95, 20)
        Me.nudLED07.TabIndex = 19
        Me.nudLED07.Tag = "7"
        '
        'nudLED06
        '
        Me.nudLED06.DecimalPlaces = 2
        Me.nudLED06.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED06.Location = New System.Drawing.Point(126, 167)
        Me.nudLED06.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED06.Name = "nudLED06"
        Me.nudLED06.Size = New System.Drawing.Size(95, 20)
        Me.nudLED06.TabIndex = 16
        Me.nudLED06.Tag = "6"
        '
        'nudLED05
        '
        Me.nudLED05.DecimalPlaces = 2
        Me.nudLED05.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED05.Location = New System.Drawing.Point(126, 144)
        Me.nudLED05.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED05.Name = "nudLED05"
        Me.nudLED05.Size = New System.Drawing.Size(95, 20)
        Me.nudLED05.TabIndex = 13
        Me.nudLED05.Tag = "5"
        '
        'nudLED04
        '
        Me.nudLED04.DecimalPlaces = 2
        Me.nudLED04.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED04.Location = New System.Drawing.Point(126, 121)
        Me.nudLED04.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED04.Name = "nudLED04"
        Me.nudLED04.Size = New System.Drawing.Size(95, 20)
        Me.nudLED04.TabIndex = 10
        Me.nudLED04.Tag = "4"
        '
        'nudLED03
        '
        Me.nudLED03.DecimalPlaces = 2
        Me.nudLED03.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED03.Location = New System.Drawing.Point(126, 98)
        Me.nudLED03.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED03.Name = "nudLED03"
        Me.nudLED03.Size = New System.Drawing.Size(95, 20)
        Me.nudLED03.TabIndex = 7
        Me.nudLED03.Tag = "3"
        '
        'nudLED02
        '
        Me.nudLED02.DecimalPlaces = 2
        Me.nudLED02.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED02.Location = New System.Drawing.Point(126, 75)
        Me.nudLED02.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED02.Name = "nudLED02"
        Me.nudLED02.Size = New System.Drawing.Size(95, 20)
        Me.nudLED02.TabIndex = 4
        Me.nudLED02.Tag = "2"
        '
        'nudLED01
        '
        Me.nudLED01.DecimalPlaces = 2
        Me.nudLED01.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.nudLED01.Location = New System.Drawing.Point(126, 51)
        Me.nudLED01.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudLED01.Name = "nudLED01"
        Me.nudLED01.Size = New System.Drawing.Size(95, 20)
        Me.nudLED01.TabIndex = 1
        Me.nudLED01.Tag = "1"
        '
        'gbMaxBoardCurrent
        '
        Me.gbMaxBoardCurrent.Controls.Add(Me.nudCh13_20)
        Me.gbMaxBoardCurrent.Controls.Add(Me.nudCh11_12)
        Me.gbMaxBoardCurrent.Controls.Add(Me.nudCh3_10)
        Me.gbMaxBoardCurrent.Controls.Add(Me.nudCh1_2)
        Me.gbMaxBoardCurrent.Controls.Add(Me.lblChannel1320)
        Me.gbMaxBoardCurrent.Controls.Add(Me.lblChannel1112)
        Me.gbMaxBoardCurrent.Controls.Add(Me.lblChannel310)
        Me.gbMaxBoardCurrent.Controls.Add(Me.lblChannel12)
        Me.gbMaxBoardCurrent.Location = New System.Drawing.Point(352, 35)
        Me.gbMaxBoardCurrent.Name = "gbMaxBoardCurrent"
        Me.gbMaxBoardCurrent.Size = New System.Drawing.Size(184, 129)
        Me.gbMaxBoardCurrent.TabIndex = 8
        Me.gbMaxBoardCurrent.TabStop = False
        Me.gbMaxBoardCurrent.Text = "Maximum LED current [mA]"
        '
        'nudCh13_20
        '
        Me.nudCh13_20.Location = New System.Drawing.Point(101, 93)
        Me.nudCh13_20.Name = "nudCh13_20"
        Me.nudCh13_20.Size = New System.Drawing.Size(73, 20)
        Me.nudCh13_20.TabIndex = 7
        '
        'nudCh11_12
        '
        Me.nudCh11_12.Location = New System.Drawing.Point(101, 71)
        Me.nudCh11_12.Name = "nudCh11_12"
        Me.nudCh11_12.Size = New System.Drawing.Size(73, 20)
        Me.nudCh11_12.TabIndex = 6
        '
        'nudCh3_10
        '
        Me.nudCh3_10.Location = New System.Drawing.Point(101, 49)
        Me.nudCh3_10.Name = "nudCh3_10"
        Me.nudCh3_10.Size = New System.Drawing.Size(73, 20)
        Me.nudCh3_10.TabIndex = 5
        '
        'nudCh1_2
        '
        Me.nudCh1_2.Location = New System.Drawing.Point(101, 27)
        Me.nudCh1_2.Name = "nudCh1_2"
        Me.nudCh1_2.Size = New System.Drawing.Size(73, 20)
        Me.nudCh1_2.TabIndex = 4
        '
        'lblChannel1320
        '
        Me.lblChannel1320.AutoSize = True
        Me.lblChannel1320.Location = New System.Drawing.Point(6, 95)
        Me.lblChannel1320.Name = "lblChannel1320"
        Me.lblChannel1320.Size = New System.Drawing.Size(79, 13)
        Me.lblChannel1320.TabIndex = 3
        Me.lblChannel1320.Text = "Channel 13-20:"
        '
        'lblChannel1112
        '
        Me.lblChannel1112.AutoSize = True
        Me.lblChannel1112.Location = New System.Drawing.Point(6, 73)
        Me.lblChannel1112.Name = "lblChannel1112"
        Me.lblChannel1112.Size = New System.Drawing.Size(79, 13)
        Me.lblChannel1112.TabIndex = 2
        Me.lblChannel1112.Text = "Channel 11-12:"
        '
        'lblChannel310
        '
        Me.lblChannel310.AutoSize = True
        Me.lblChannel310.Location = New System.Drawing.Point(6, 51)
        Me.lblChannel310.Name = "lblChannel310"
        Me.lblChannel310.Size = New System.Drawing.Size(73, 13)
        Me.lblChannel310.TabIndex = 1
        Me.lblChannel310.Text = "Channel 3-10:"
        '
        'lblChannel12
        '
        Me.lblChannel12.AutoSize = True
        Me.lblChannel12.Location = New System.Drawing.Point(6, 29)
        Me.lblChannel12.Name = "lblChannel12"
        Me.lblChannel12.Size = New System.Drawing.Size(67, 13)
        Me.lblChannel12.TabIndex = 0
        Me.lblChannel12.Text = "Channel 1-2:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(123, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Intensity [0-1]"
        '
        'LEDsSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 532)
        Me.Controls.Add(Me.gbSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "LEDsSettings"
        Me.Text = "LED Channels"
        Me.gbSettings.ResumeLayout(False)
        Me.gbSettings.PerformLayout()
        CType(Me.nudCurrent20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent09, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent08, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent07, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent06, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent05, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent04, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent03, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCurrent01, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED09, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED08, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED07, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED06, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED05, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED04, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED03, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLED01, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbMaxBoardCurrent.ResumeLayout(False)
        Me.gbMaxBoardCurrent.PerformLayout()
        CType(Me.nudCh13_20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCh11_12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCh3_10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCh1_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ttLinFact As System.Windows.Forms.ToolTip
    Friend WithEvents gbMaxBoardCurrent As System.Windows.Forms.GroupBox
    Friend WithEvents lblChannel1320 As System.Windows.Forms.Label
    Friend WithEvents lblChannel1112 As System.Windows.Forms.Label
    Friend WithEvents lblChannel310 As System.Windows.Forms.Label
    Friend WithEvents lblChannel12 As System.Windows.Forms.Label
    Friend WithEvents nudCh13_20 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCh11_12 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCh3_10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCh1_2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED01 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED13 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED12 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED11 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED09 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED08 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED07 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED06 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED05 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED04 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED03 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED20 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED19 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED18 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED17 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED16 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED15 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudLED14 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent09 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent08 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent07 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent06 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent05 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent04 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent03 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxCurrent As System.Windows.Forms.Label
    Friend WithEvents nudCurrent01 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent20 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent19 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent18 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent17 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent16 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent15 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent14 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent13 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent12 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent11 As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudCurrent10 As System.Windows.Forms.NumericUpDown
End Class
