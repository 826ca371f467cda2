<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PH10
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
        Me.gbStatus = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.tActualPositionB = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.tActualPositionA = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.tErrorOverload = New Vallerix.Cmm.Support.Forms.LabelInput
        Me.Label3 = New System.Windows.Forms.Label
        Me.tErrorObstruct = New Vallerix.Cmm.Support.Forms.LabelInput
        Me.Label2 = New System.Windows.Forms.Label
        Me.tErrorDatum = New Vallerix.Cmm.Support.Forms.LabelInput
        Me.Label1 = New System.Windows.Forms.Label
        Me.tHeadActive = New Vallerix.Cmm.Support.Forms.LabelInput
        Me.Label6 = New System.Windows.Forms.Label
        Me.tHeadReady = New Vallerix.Cmm.Support.Forms.LabelInput
        Me.tbB = New System.Windows.Forms.TrackBar
        Me.tbA = New System.Windows.Forms.TrackBar
        Me.bMove = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.tDesiredPositionB = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.tDesiredPositionA = New System.Windows.Forms.Label
        Me.gbHeadPresent = New System.Windows.Forms.GroupBox
        Me.gbParameters = New System.Windows.Forms.GroupBox
        Me.txtLockCheckDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtPpoffDelay = New Vallerix.Cmm.Support.Forms.NumericUpDown
        Me.LabelRes = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.gbPHInput = New System.Windows.Forms.GroupBox
        Me.lblOutput = New System.Windows.Forms.Label
        Me.lblSend = New System.Windows.Forms.Label
        Me.tbPHOutput = New System.Windows.Forms.TextBox
        Me.btnSend = New System.Windows.Forms.Button
        Me.tbPHInput = New System.Windows.Forms.TextBox
        Me.gbStatus.SuspendLayout()
        CType(Me.tbB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbHeadPresent.SuspendLayout()
        Me.gbParameters.SuspendLayout()
        CType(Me.txtLockCheckDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPpoffDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPHInput.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbStatus
        '
        Me.gbStatus.Controls.Add(Me.Label7)
        Me.gbStatus.Controls.Add(Me.tActualPositionB)
        Me.gbStatus.Controls.Add(Me.Label5)
        Me.gbStatus.Controls.Add(Me.tActualPositionA)
        Me.gbStatus.Controls.Add(Me.Label4)
        Me.gbStatus.Controls.Add(Me.tErrorOverload)
        Me.gbStatus.Controls.Add(Me.Label3)
        Me.gbStatus.Controls.Add(Me.tErrorObstruct)
        Me.gbStatus.Controls.Add(Me.Label2)
        Me.gbStatus.Controls.Add(Me.tErrorDatum)
        Me.gbStatus.Controls.Add(Me.Label1)
        Me.gbStatus.Controls.Add(Me.tHeadActive)
        Me.gbStatus.Controls.Add(Me.Label6)
        Me.gbStatus.Controls.Add(Me.tHeadReady)
        Me.gbStatus.Location = New System.Drawing.Point(68, 19)
        Me.gbStatus.Name = "gbStatus"
        Me.gbStatus.Size = New System.Drawing.Size(331, 211)
        Me.gbStatus.TabIndex = 15
        Me.gbStatus.TabStop = False
        Me.gbStatus.Text = "Status"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(126, 158)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(114, 13)
        Me.Label7.TabIndex = 81
        Me.Label7.Text = "Actual Position B [deg]"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tActualPositionB
        '
        Me.tActualPositionB.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tActualPositionB.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tActualPositionB.Location = New System.Drawing.Point(129, 177)
        Me.tActualPositionB.Margin = New System.Windows.Forms.Padding(3)
        Me.tActualPositionB.Name = "tActualPositionB"
        Me.tActualPositionB.Size = New System.Drawing.Size(102, 22)
        Me.tActualPositionB.TabIndex = 80
        Me.tActualPositionB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 158)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(114, 13)
        Me.Label5.TabIndex = 79
        Me.Label5.Text = "Actual Position A [deg]"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tActualPositionA
        '
        Me.tActualPositionA.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tActualPositionA.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tActualPositionA.Location = New System.Drawing.Point(9, 177)
        Me.tActualPositionA.Margin = New System.Windows.Forms.Padding(3)
        Me.tActualPositionA.Name = "tActualPositionA"
        Me.tActualPositionA.Size = New System.Drawing.Size(102, 22)
        Me.tActualPositionA.TabIndex = 78
        Me.tActualPositionA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 122)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 13)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Error OVERLOAD"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tErrorOverload
        '
        Me.tErrorOverload.AutoSize = True
        Me.tErrorOverload.BackColor = System.Drawing.SystemColors.Control
        Me.tErrorOverload.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tErrorOverload.ColorActive = System.Drawing.Color.Red
        Me.tErrorOverload.ColorUndefined = System.Drawing.SystemColors.Control
        Me.tErrorOverload.InvertedLogic = False
        Me.tErrorOverload.InvertedLogicOutput = False
        Me.tErrorOverload.Location = New System.Drawing.Point(123, 122)
        Me.tErrorOverload.Margin = New System.Windows.Forms.Padding(3)
        Me.tErrorOverload.Name = "tErrorOverload"
        Me.tErrorOverload.Size = New System.Drawing.Size(15, 15)
        Me.tErrorOverload.TabIndex = 76
        Me.tErrorOverload.Text = "0"
        Me.tErrorOverload.Value = CType(0, Short)
        Me.tErrorOverload.ValueOutput = CType(0, Short)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 101)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 13)
        Me.Label3.TabIndex = 75
        Me.Label3.Text = "Error OBSTRUCT"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tErrorObstruct
        '
        Me.tErrorObstruct.AutoSize = True
        Me.tErrorObstruct.BackColor = System.Drawing.SystemColors.Control
        Me.tErrorObstruct.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tErrorObstruct.ColorActive = System.Drawing.Color.Red
        Me.tErrorObstruct.ColorUndefined = System.Drawing.SystemColors.Control
        Me.tErrorObstruct.InvertedLogic = False
        Me.tErrorObstruct.InvertedLogicOutput = False
        Me.tErrorObstruct.Location = New System.Drawing.Point(123, 101)
        Me.tErrorObstruct.Margin = New System.Windows.Forms.Padding(3)
        Me.tErrorObstruct.Name = "tErrorObstruct"
        Me.tErrorObstruct.Size = New System.Drawing.Size(15, 15)
        Me.tErrorObstruct.TabIndex = 74
        Me.tErrorObstruct.Text = "0"
        Me.tErrorObstruct.Value = CType(0, Short)
        Me.tErrorObstruct.ValueOutput = CType(0, Short)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 80)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 13)
        Me.Label2.TabIndex = 73
        Me.Label2.Text = "Error DATUM"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tErrorDatum
        '
        Me.tErrorDatum.AutoSize = True
        Me.tErrorDatum.BackColor = System.Drawing.SystemColors.Control
        Me.tErrorDatum.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tErrorDatum.ColorActive = System.Drawing.Color.Red
        Me.tErrorDatum.ColorUndefined = System.Drawing.SystemColors.Control
        Me.tErrorDatum.InvertedLogic = False
        Me.tErrorDatum.InvertedLogicOutput = False
        Me.tErrorDatum.Location = New System.Drawing.Point(123, 80)
        Me.tErrorDatum.Margin = New System.Windows.Forms.Padding(3)
        Me.tErrorDatum.Name = "tErrorDatum"
        Me.tErrorDatum.Size = New System.Drawing.Size(15, 15)
        Me.tErrorDatum.TabIndex = 72
        Me.tErrorDatum.Text = "0"
        Me.tErrorDatum.Value = CType(0, Short)
        Me.tErrorDatum.ValueOutput = CType(0, Short)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 40)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 71
        Me.Label1.Text = "Head ACTIVE"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tHeadActive
        '
        Me.tHeadActive.AutoSize = True
        Me.tHeadActive.BackColor = System.Drawing.SystemColors.Control
        Me.tHeadActive.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tHeadActive.ColorActive = System.Drawing.Color.Yellow
        Me.tHeadActive.ColorUndefined = System.Drawing.SystemColors.Control
        Me.tHeadActive.InvertedLogic = False
        Me.tHeadActive.InvertedLogicOutput = False
        Me.tHeadActive.Location = New System.Drawing.Point(123, 40)
        Me.tHeadActive.Margin = New System.Windows.Forms.Padding(3)
        Me.tHeadActive.Name = "tHeadActive"
        Me.tHeadActive.Size = New System.Drawing.Size(15, 15)
        Me.tHeadActive.TabIndex = 70
        Me.tHeadActive.Text = "0"
        Me.tHeadActive.Value = CType(0, Short)
        Me.tHeadActive.ValueOutput = CType(0, Short)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 19)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(73, 13)
        Me.Label6.TabIndex = 69
        Me.Label6.Text = "Head READY"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tHeadReady
        '
        Me.tHeadReady.AutoSize = True
        Me.tHeadReady.BackColor = System.Drawing.SystemColors.Control
        Me.tHeadReady.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tHeadReady.ColorUndefined = System.Drawing.SystemColors.Control
        Me.tHeadReady.InvertedLogic = False
        Me.tHeadReady.InvertedLogicOutput = False
        Me.tHeadReady.Location = New System.Drawing.Point(123, 19)
        Me.tHeadReady.Margin = New System.Windows.Forms.Padding(3)
        Me.tHeadReady.Name = "tHeadReady"
        Me.tHeadReady.Size = New System.Drawing.Size(15, 15)
        Me.tHeadReady.TabIndex = 68
        Me.tHeadReady.Text = "0"
        Me.tHeadReady.Value = CType(0, Short)
        Me.tHeadReady.ValueOutput = CType(0, Short)
        '
        'tbB
        '
        Me.tbB.LargeChange = 1
        Me.tbB.Location = New System.Drawing.Point(12, 236)
        Me.tbB.Maximum = 24
        Me.tbB.Minimum = -24
        Me.tbB.Name = "tbB"
        Me.tbB.Size = New System.Drawing.Size(387, 45)
        Me.tbB.TabIndex = 3
        '
        'tbA
        '
        Me.tbA.LargeChange = 1
        Me.tbA.Location = New System.Drawing.Point(12, 19)
        Me.tbA.Maximum = 14
        Me.tbA.Name = "tbA"
        Me.tbA.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbA.Size = New System.Drawing.Size(45, 211)
        Me.tbA.TabIndex = 2
        '
        'bMove
        '
        Me.bMove.Location = New System.Drawing.Point(324, 306)
        Me.bMove.Name = "bMove"
        Me.bMove.Size = New System.Drawing.Size(75, 23)
        Me.bMove.TabIndex = 4
        Me.bMove.Text = "Move"
        Me.bMove.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(188, 287)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(120, 13)
        Me.Label9.TabIndex = 83
        Me.Label9.Text = "Desired Position B [deg]"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tDesiredPositionB
        '
        Me.tDesiredPositionB.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tDesiredPositionB.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tDesiredPositionB.Location = New System.Drawing.Point(191, 306)
        Me.tDesiredPositionB.Margin = New System.Windows.Forms.Padding(3)
        Me.tDesiredPositionB.Name = "tDesiredPositionB"
        Me.tDesiredPositionB.Size = New System.Drawing.Size(102, 22)
        Me.tDesiredPositionB.TabIndex = 82
        Me.tDesiredPositionB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(64, 287)
        Me.Label11.Margin = New System.Windows.Forms.Padding(3)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(120, 13)
        Me.Label11.TabIndex = 85
        Me.Label11.Text = "Desired Position A [deg]"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tDesiredPositionA
        '
        Me.tDesiredPositionA.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tDesiredPositionA.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tDesiredPositionA.Location = New System.Drawing.Point(67, 306)
        Me.tDesiredPositionA.Margin = New System.Windows.Forms.Padding(3)
        Me.tDesiredPositionA.Name = "tDesiredPositionA"
        Me.tDesiredPositionA.Size = New System.Drawing.Size(102, 22)
        Me.tDesiredPositionA.TabIndex = 84
        Me.tDesiredPositionA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gbHeadPresent
        '
        Me.gbHeadPresent.Controls.Add(Me.gbPHInput)
        Me.gbHeadPresent.Controls.Add(Me.Label11)
        Me.gbHeadPresent.Controls.Add(Me.tDesiredPositionA)
        Me.gbHeadPresent.Controls.Add(Me.Label9)
        Me.gbHeadPresent.Controls.Add(Me.tDesiredPositionB)
        Me.gbHeadPresent.Controls.Add(Me.bMove)
        Me.gbHeadPresent.Controls.Add(Me.tbA)
        Me.gbHeadPresent.Controls.Add(Me.tbB)
        Me.gbHeadPresent.Controls.Add(Me.gbStatus)
        Me.gbHeadPresent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.gbHeadPresent.Location = New System.Drawing.Point(0, 85)
        Me.gbHeadPresent.Name = "gbHeadPresent"
        Me.gbHeadPresent.Size = New System.Drawing.Size(421, 413)
        Me.gbHeadPresent.TabIndex = 86
        Me.gbHeadPresent.TabStop = False
        '
        'gbParameters
        '
        Me.gbParameters.Controls.Add(Me.txtLockCheckDelay)
        Me.gbParameters.Controls.Add(Me.Label10)
        Me.gbParameters.Controls.Add(Me.Label12)
        Me.gbParameters.Controls.Add(Me.txtPpoffDelay)
        Me.gbParameters.Controls.Add(Me.LabelRes)
        Me.gbParameters.Controls.Add(Me.Label8)
        Me.gbParameters.Dock = System.Windows.Forms.DockStyle.Top
        Me.gbParameters.Location = New System.Drawing.Point(0, 0)
        Me.gbParameters.Name = "gbParameters"
        Me.gbParameters.Size = New System.Drawing.Size(421, 79)
        Me.gbParameters.TabIndex = 86
        Me.gbParameters.TabStop = False
        Me.gbParameters.Text = "Parameters"
        '
        'txtLockCheckDelay
        '
        Me.txtLockCheckDelay.AutoIncrement = True
        Me.txtLockCheckDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLockCheckDelay.HasChangesColoring = True
        Me.txtLockCheckDelay.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.txtLockCheckDelay.Location = New System.Drawing.Point(135, 45)
        Me.txtLockCheckDelay.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtLockCheckDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtLockCheckDelay.Name = "txtLockCheckDelay"
        Me.txtLockCheckDelay.Size = New System.Drawing.Size(107, 20)
        Me.txtLockCheckDelay.TabIndex = 1
        Me.txtLockCheckDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(248, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(26, 13)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "[ms]"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(22, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(95, 13)
        Me.Label12.TabIndex = 17
        Me.Label12.Text = "Lock Check Delay"
        '
        'txtPpoffDelay
        '
        Me.txtPpoffDelay.AutoIncrement = True
        Me.txtPpoffDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPpoffDelay.HasChangesColoring = True
        Me.txtPpoffDelay.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.txtPpoffDelay.Location = New System.Drawing.Point(135, 19)
        Me.txtPpoffDelay.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.txtPpoffDelay.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtPpoffDelay.Name = "txtPpoffDelay"
        Me.txtPpoffDelay.Size = New System.Drawing.Size(107, 20)
        Me.txtPpoffDelay.TabIndex = 0
        Me.txtPpoffDelay.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'LabelRes
        '
        Me.LabelRes.AutoSize = True
        Me.LabelRes.Location = New System.Drawing.Point(248, 22)
        Me.LabelRes.Name = "LabelRes"
        Me.LabelRes.Size = New System.Drawing.Size(26, 13)
        Me.LabelRes.TabIndex = 14
        Me.LabelRes.Text = "[ms]"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(22, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(71, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "PPOFF Delay"
        '
        'gbPHInput
        '
        Me.gbPHInput.Controls.Add(Me.lblOutput)
        Me.gbPHInput.Controls.Add(Me.lblSend)
        Me.gbPHInput.Controls.Add(Me.tbPHOutput)
        Me.gbPHInput.Controls.Add(Me.btnSend)
        Me.gbPHInput.Controls.Add(Me.tbPHInput)
        Me.gbPHInput.Location = New System.Drawing.Point(0, 338)
        Me.gbPHInput.Name = "gbPHInput"
        Me.gbPHInput.Size = New System.Drawing.Size(421, 75)
        Me.gbPHInput.TabIndex = 86
        Me.gbPHInput.TabStop = False
        Me.gbPHInput.Text = "Input"
        '
        'lblOutput
        '
        Me.lblOutput.AutoSize = True
        Me.lblOutput.Location = New System.Drawing.Point(18, 47)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(39, 13)
        Me.lblOutput.TabIndex = 10
        Me.lblOutput.Text = "Output"
        '
        'lblSend
        '
        Me.lblSend.AutoSize = True
        Me.lblSend.Location = New System.Drawing.Point(19, 24)
        Me.lblSend.Name = "lblSend"
        Me.lblSend.Size = New System.Drawing.Size(31, 13)
        Me.lblSend.TabIndex = 9
        Me.lblSend.Text = "Input"
        '
        'tbPHOutput
        '
        Me.tbPHOutput.Location = New System.Drawing.Point(68, 44)
        Me.tbPHOutput.Name = "tbPHOutput"
        Me.tbPHOutput.Size = New System.Drawing.Size(225, 20)
        Me.tbPHOutput.TabIndex = 8
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(324, 19)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(75, 23)
        Me.btnSend.TabIndex = 7
        Me.btnSend.Text = "Send"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'tbPHInput
        '
        Me.tbPHInput.Location = New System.Drawing.Point(67, 21)
        Me.tbPHInput.Name = "tbPHInput"
        Me.tbPHInput.Size = New System.Drawing.Size(226, 20)
        Me.tbPHInput.TabIndex = 6
        '
        'PH10
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(421, 498)
        Me.Controls.Add(Me.gbParameters)
        Me.Controls.Add(Me.gbHeadPresent)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(649, 277)
        Me.Name = "PH10"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.gbStatus.ResumeLayout(False)
        Me.gbStatus.PerformLayout()
        CType(Me.tbB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbHeadPresent.ResumeLayout(False)
        Me.gbHeadPresent.PerformLayout()
        Me.gbParameters.ResumeLayout(False)
        Me.gbParameters.PerformLayout()
        CType(Me.txtLockCheckDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPpoffDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPHInput.ResumeLayout(False)
        Me.gbPHInput.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbStatus As System.Windows.Forms.GroupBox
    Friend WithEvents tbB As System.Windows.Forms.TrackBar
    Friend WithEvents tbA As System.Windows.Forms.TrackBar
    Friend WithEvents bMove As System.Windows.Forms.Button
    Private WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tErrorOverload As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tErrorObstruct As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tErrorDatum As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tHeadActive As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tHeadReady As Vallerix.Cmm.Support.Forms.LabelInput
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents tActualPositionB As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents tActualPositionA As System.Windows.Forms.Label
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents tDesiredPositionB As System.Windows.Forms.Label
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents tDesiredPositionA As System.Windows.Forms.Label
    Friend WithEvents gbHeadPresent As System.Windows.Forms.GroupBox
    Friend WithEvents gbParameters As System.Windows.Forms.GroupBox
    Private WithEvents txtPpoffDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents LabelRes As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents txtLockCheckDelay As Vallerix.Cmm.Support.Forms.NumericUpDown
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents gbPHInput As System.Windows.Forms.GroupBox
    Private WithEvents lblOutput As System.Windows.Forms.Label
    Private WithEvents lblSend As System.Windows.Forms.Label
    Private WithEvents tbPHOutput As System.Windows.Forms.TextBox
    Private WithEvents btnSend As System.Windows.Forms.Button
    Private WithEvents tbPHInput As System.Windows.Forms.TextBox

End Class
