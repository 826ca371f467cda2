' Builds the axis-settings page of a support wizard. It shows or hides controls for the selected
' axis, loads their values from the controller and from the motor and axis objects, and writes
' each user edit straight back. MotorSelected first hides every optional control, then reveals
' groups by axis, motor type and software version. OnIsVisible applies similar rules from a
' dictionary of controller variables, whose names GetVisibleConditionVariableNames lists. The edit
' handlers set restartForced when they write; Load clears it, and Unload turns it into a warm
' restart. UpdateResolution and txtResR_ValueChanged convert in opposite directions between the
' stored ScaleRes and the displayed resolution.
Imports Vallerix.Cmm.Server.Devices
Imports Vallerix.Cmm.Server.Devices.Interface
Imports Vallerix.Cmm.Driver.Devices

Public Class WizzardAxisSettings
    Inherits WizzContent

    ''' <summary>
    ''' Set by OnIsVisible from the P357 entry when the dictionary has one; left unchanged when it
    ''' does not.
    ''' </summary>
    Private clampEnabled As Boolean

    ''' <summary>
    ''' Shared, so the page key can be read without an instance; Key returns it.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_AXIS_SETTINGS

    ''' <summary>
    ''' Starts as "none". MotorSelected calls GetProductName while the value still starts with
    ''' "none", so a missing INI entry means the file is read again on every motor selection.
    ''' </summary>
    Public PRODUCT_NAME As String = "none"
    Public Const CONFIG_FILE_NAME = "Vallerix.Cmm.Support.Config.ini"

    ''' <summary>
    ''' Set by the edit handlers and cleared by Load; Unload reads it to decide on a warm restart.
    ''' </summary>
    Private restartForced As Boolean

    ''' <summary>
    ''' Copies the PRODUCT_NAME entry of the support section into the field. If several entries
    ''' share that name, the last one wins; if there is none, the field keeps its old value.
    ''' </summary>
    Public Sub GetProductName()
        'Read PRODUCT_NAME from ini file
        Dim iniArray() As INIDatas = Nothing
        Dim searchFor As String = Nothing
        ' The path joins the application's own directory with the file name, so the INI file must
        ' sit next to the executable.
        INIDatas.GetIniValues(iniArray, "Vallerix.Cmm.Support", My.Application.Info.DirectoryPath & "\" & "Vallerix.Cmm.Support.Config.ini", searchFor)
        For i As Integer = 0 To UBound(iniArray)
            Select Case iniArray(i).Name
                Case "PRODUCT_NAME"
                    PRODUCT_NAME = iniArray(i).Value
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the page for the newly selected axis. Every optional control is hidden first, so
    ''' nothing from the previous axis stays visible; the later branches only turn controls back on.
    ''' It returns early for pAxis 0, skips the controller queries below software version 30, and
    ''' then picks the scale, limit and feedback controls per axis.
    ''' </summary>
    Protected Overrides Sub MotorSelected()
        gbScale.Visible = False
        lblResolution.Visible = False
        lblResolution2.Visible = False
        txtRes.Visible = False
        txtRes2.Visible = False
        txtResR.Visible = False
        nudFel.Visible = False
        Label4.Visible = False
        gbLimits.Visible = False
        cbDriveMode.Visible = False
        Label5.Visible = False
        cbFeedbackType.Visible = False
        lFeedbackType.Visible = False
        gbMotorStatusIO.Visible = False
        LabelInputItem1.Visible = False
        LabelInputItem2.Visible = False
        LabelInputItem3.Visible = False
        ButtonOutputItem11.Visible = False
        LabelInputItem4.Visible = False
        LabelInputItem5.Visible = False
        LabelInputItem6.Visible = False
        ButtonOutputItem12.Visible = False

        If (PRODUCT_NAME.StartsWith("none")) Then
            GetProductName()
        End If

        ' Shown only from the 31.4199 software threshold on and only when TalkCmc.IsWPCFamily is
        ' False; the next check hides it again outside axes 1 to 4.
        cbDeactivateEXEFAIL.Visible = (swver >= 31.4199) And (TalkCmc.IsWPCFamily = False)

        If Not ((pAxis >= 1) And (pAxis <= 4)) Then
            cbDeactivateEXEFAIL.Visible = False
        End If

        gbStepper.Visible = False
        gbI2TProtection.Visible = False
        Label10.Visible = False
        cbTachoVoltage.Visible = False

        ' With pAxis 0 the page keeps only the hidden state set above.
        If (pAxis = 0) Then
            Return
        End If


        If (swver < 30) Then
            'Do NOTHING!

        ElseIf (pAxis >= 1) And (pAxis <= 4) Then
            'Axes 1 to 4
            Dim cmd As String
            ' Arithmetic binds tighter than &, so 30 + pAxis is summed before joining: pAxis 2
            ' gives "P3215".
            cmd = "P" & 30 + pAxis & "15"
            Dim value As Double = TalkCmc.Controller.SendQuery(cmd)
            ' A result of 1 selects the second drive-mode entry and hides the current limit, the
            ' same rule OnIsVisible applies to this variable. Any other value selects the first
            ' entry and shows the limit.
            If (value = 1) Then
                cbDriveMode.SelectedIndex = 1
                lCurrentLimit.Visible = False
                nudCurrentLimit.Visible = False
            Else
                cbDriveMode.SelectedIndex = 0
                lCurrentLimit.Visible = True
                nudCurrentLimit.Visible = True
            End If
            ' Passes the value just read through the same dispatch call that
            ' cbDriveMode_SelectionChangeCommitted makes after a user change.
            Dispatch_VisibleConditionVariableValueChanged(Me, cmd, value.ToString)

            ' Each of the three version parts must meet its own minimum. The I2T fields are filled
            ' only for advanced users, while the tacho-voltage choice is shown to everyone who
            ' passes this check.
            If (swver_nios_major >= 1) And (swver_nios_minor >= 4) And (swver >= 31.24) Then
                'SW 31.24 and Firmware 1.4: Add I2T Protection and tacho limit
                If advancedUser Then
                    gbI2TProtection.Visible = True
                    nudI2TMax.Value = CDec(TalkCmc.Motors.Item(pAxis).I2TMaxCurrent)
                    nudI2TNom.Value = CDec(TalkCmc.Motors.Item(pAxis).I2TNomCurrent)
                    nudI2TTime.Value = CDec(TalkCmc.Motors.Item(pAxis).I2TTime)
                End If


                Label10.Visible = True
                cbTachoVoltage.Visible = True
                ' The stored variable is used directly as an index, so it is applied only when the
                ' combo box holds exactly two entries.
                If (cbTachoVoltage.Items.Count = 2) Then
                    Dim cva As Double
                    cva = TalkCmc.Controller.SendQuery("P" & 30 + pAxis & "39")
                    cbTachoVoltage.SelectedIndex = cva
                End If
            End If
        ElseIf (pAxis = CmcAxes.M11) Or (pAxis = CmcAxes.M12) Then


            ' Motor types 1 and 2 get velocity-feedback choices, and types 3 and 4 get
            ' position-feedback choices plus the stepper currents; any other type hides the
            ' groups. The item lists are rebuilt each time, so indexes 0 and 1 always line up with
            ' FeedbackType 0 and 1.
            Select Case TalkCmc.Motors.Item(pAxis).MotorType
                Case 1, 2 'TACHO / VELOCITY
                    gbLimits.Visible = True
                    gbScale.Visible = True
                    gbMotorStatusIO.Visible = True
                    gbStepper.Visible = False
                    lFeedbackType.Visible = True
                    cbFeedbackType.Visible = True
                    cbFeedbackType.Items.Clear()
                    cbFeedbackType.Items.Add("Tachometer")
                    cbFeedbackType.Items.Add("Velocity Estimation")
                    lFeedbackType.Text = "Velocity Feedback Type"
                Case 3, 4 'STEPPER + ENCODER
                    gbLimits.Visible = True
                    gbScale.Visible = True
                    gbMotorStatusIO.Visible = True
                    gbStepper.Visible = True
                    lFeedbackType.Visible = True
                    cbFeedbackType.Visible = True
                    cbFeedbackType.Items.Clear()
                    cbFeedbackType.Items.Add("Stepper Counts")
                    cbFeedbackType.Items.Add("Encoder")
                    lFeedbackType.Text = "Position Feedback Type"
                    ' Stepper currents are read through vAxis, while the motor type above comes
                    ' from Motors indexed by pAxis.
                    nudStepperHoldCurrent.Value = CDec(TalkCmc.Axes(vAxis).StepperHoldCurrent)
                    nudStepperMoveCurrent.Value = CDec(TalkCmc.Axes(vAxis).StepperMoveCurrent)
                Case Else
                    gbLimits.Visible = False
                    gbScale.Visible = False
                    gbMotorStatusIO.Visible = False
                    gbStepper.Visible = False
                    lFeedbackType.Visible = False
                    cbFeedbackType.Visible = False
                    cbFeedbackType.Items.Clear()
                    cbFeedbackType.Items.Add("Unknown")
                    cbFeedbackType.Items.Add("Unknown")
                    lFeedbackType.Text = "Feedback Type"
            End Select


            ' FeedbackType 1 maps to index 1 and anything else to index 0, the inverse of
            ' cbFeedbackType_SelectionChangeCommitted. Setting SelectedIndex from code does not
            ' raise SelectionChangeCommitted, so loading writes nothing back.
            If (TalkCmc.Axes(pAxis).FeedbackType <> 1) Then
                cbFeedbackType.SelectedIndex = 0
            Else
                cbFeedbackType.SelectedIndex = 1
            End If

        End If

        ' Second pass by axis, which decides the resolution fields and loads the following-error
        ' and current-limit values. Controls hidden at the top may be shown again here.
        Select Case pAxis
            Case CmcAxes.X, CmcAxes.Y, CmcAxes.Z 'Linear Axes X,Y,Z scale (022 has no RZ axis)
                gbScale.Visible = True
                lblResolution.Visible = True
                lblResolution.Text = "Resolution [mm/cts]"
                txtRes.Visible = True
                ' Linear axes show ScaleRes as stored, in mm per count.
                txtRes.Value = CDec(TalkCmc.Motors.Item(motor).ScaleRes)
                ' And binds tighter than Or. The condition means X with a rotary fourth axis, or Y
                ' with a tilt fourth axis: in 022 the fourth axis that gives X or Y its second scale is DualScaleX/DualScaleY.
                If (pAxis = CmcAxes.X) And (TalkCmc.Options.Axis4Definition = Axis4Type.DualScaleX) Or (pAxis = CmcAxes.Y) And (TalkCmc.Options.Axis4Definition = Axis4Type.DualScaleY) Then
                    ' Both boxes show the single ScaleRes of the same motor, and their handlers
                    ' keep the two equal.
                    lblResolution2.Visible = True
                    txtRes2.Visible = True
                    txtRes2.Value = CDec(TalkCmc.Motors.Item(motor).ScaleRes)
                End If

                ' The checkbox mirrors the P3x40 variable: 1 ticks it and anything else clears it.
                ' It is read even if the checkbox was hidden above.
                If (swver > 30) Then
                    Dim value As Integer
                    value = TalkCmc.Controller.SendQueryInt("P" & (30 + CInt(pAxis)) & "40")
                    If value = 1 Then
                        cbDeactivateEXEFAIL.Checked = True
                    Else
                        cbDeactivateEXEFAIL.Checked = False
                    End If
                End If

                ' The values are loaded before the version check, so they are current even when
                ' their controls stay hidden.
                nudFel.Value = CDec(TalkCmc.Motors.Item(motor).FollowingErrorLimit)
                nudCurrentLimit.Value = CDec(TalkCmc.Motors.Item(motor).CurrentLimit)


                ' From software 30.25 on, the following-error field and the drive-mode choice
                ' become available.
                If (swver >= 30.25) Then
                    nudFel.Visible = True
                    Label4.Visible = True
                    gbLimits.Visible = True
                    cbDriveMode.Visible = True
                    Label5.Visible = True
                End If

                Label4.Text = "Following error [mm]"

            ' The R slot is read in three ways, checked in order: rotary table, twin drive,
            ' milling. Only the first match applies; with none enabled, R keeps the hidden state
            ' from the top.
            Case CmcAxes.R
                If (TalkCmc.Options.Rotary.RotEnable = True) Then
                    gbScale.Visible = True
                    lblResolution.Visible = True
                    lblResolution.Text = "Resolution [cts/rev]"
                    txtResR.Visible = True

                    ' The rotary box shows the reciprocal of ScaleRes, in counts per revolution: a
                    ' ScaleRes of 0.0001 shows 10000. txtResR_ValueChanged takes the reciprocal
                    ' again when the box is edited.
                    txtResR.Value = CDec(1 / TalkCmc.Motors.Item(motor).ScaleRes())

                    nudFel.Value = CDec(TalkCmc.Motors.Item(motor).FollowingErrorLimit)
                    nudCurrentLimit.Value = CDec(TalkCmc.Motors.Item(motor).CurrentLimit)


                    If (swver >= 30.25) Then
                        nudFel.Visible = True
                        Label4.Visible = True
                        gbLimits.Visible = True
                        cbDriveMode.Visible = True
                        Label5.Visible = True
                    End If

                    Label4.Text = "Following error [deg]"

                ElseIf (TalkCmc.Options.TwinDrive.TwinYEnabled = True) Or (TalkCmc.Options.TwinDrive.TwinXEnabled = True) Then
                    gbScale.Visible = True
                    lblResolution.Visible = True
                    lblResolution.Text = "Resolution [mm/cts]"
                    txtRes.Visible = True

                    txtRes.Value = CDec(TalkCmc.Motors.Item(motor).ScaleRes)

                    nudFel.Value = CDec(TalkCmc.Motors.Item(motor).FollowingErrorLimit)
                    nudCurrentLimit.Value = CDec(TalkCmc.Motors.Item(motor).CurrentLimit)

                    If (swver >= 30.25) Then
                        nudFel.Visible = True
                        Label4.Visible = True
                        gbLimits.Visible = True
                        cbDriveMode.Visible = True
                        Label5.Visible = True
                    End If

                    Label4.Text = "Following error [mm]"
                ElseIf (TalkCmc.Options.Milling.Enabled = True) Then
                    nudFel.Value = CDec(TalkCmc.Motors.Item(motor).FollowingErrorLimit)
                    nudCurrentLimit.Value = CDec(TalkCmc.Motors.Item(motor).CurrentLimit)

                    If (swver >= 30.25) Then
                        gbLimits.Visible = True
                        cbDriveMode.Visible = True
                        Label5.Visible = True
                    End If
                End If


            ' A shows ScaleRes directly, in degrees per count, with no limit controls.
            Case CmcAxes.A ' 022 has no B axis
                gbScale.Visible = True
                lblResolution.Visible = True
                lblResolution.Text = "Resolution [deg/cts]"
                txtRes.Visible = True
                txtRes.Value = CDec(TalkCmc.Motors.Item(motor).ScaleRes)


            ' From 31.24 on, M11 and M12 show a resolution whose unit follows the motor type.
            ' Below that version, only what the earlier motor-type branch showed remains.
            Case CmcAxes.M11, CmcAxes.M12
                If swver >= 31.24 Then
                    gbMotorStatusIO.Visible = True
                    gbScale.Visible = True
                    lblResolution.Visible = True

                    Select Case TalkCmc.Motors.Item(pAxis).MotorType
                        Case 1, 2
                            lblResolution.Text = "Resolution [cts/rev]"
                        Case 3, 4
                            lblResolution.Text = "Resolution [steps/rev]"
                    End Select
                    txtResR.Visible = True

                    ' Fills txtResR from ScaleRes using the motor type and the FeedbackType
                    ' already stored on the axis.
                    UpdateResolution()

                    lCurrentLimit.Visible = True
                    nudCurrentLimit.Visible = True

                    nudFel.Value = CDec(TalkCmc.Motors.Item(motor).FollowingErrorLimit)
                    nudCurrentLimit.Value = CDec(TalkCmc.Motors.Item(motor).CurrentLimit)

                    nudFel.Visible = True
                    Label4.Visible = True
                    gbLimits.Visible = True
                    cbFeedbackType.Visible = True
                    lFeedbackType.Visible = True

                    ' Each motor gets its own three input labels and one output button; the other
                    ' motor's set stays hidden from the top.
                    If pAxis = CmcAxes.M11 Then
                        LabelInputItem1.Visible = True
                        LabelInputItem2.Visible = True
                        LabelInputItem3.Visible = True
                        ButtonOutputItem11.Visible = True
                    Else
                        LabelInputItem4.Visible = True
                        LabelInputItem5.Visible = True
                        LabelInputItem6.Visible = True
                        ButtonOutputItem12.Visible = True
                    End If

                    Label4.Text = "Following error [rev]"

                End If

            Case Else

                ' Before software 30, D and E show a degrees-per-count scale; from 30 on, nothing
                ' is shown for them here.
                If (swver < 30) AndAlso ((pAxis = CmcAxes.D) Or (pAxis = CmcAxes.E)) Then
                    gbScale.Visible = True
                    lblResolution.Visible = True
                    lblResolution.Text = "Resolution [deg/cts]"
                    txtRes.Visible = True
                    txtRes.Value = CDec(TalkCmc.Motors.Item(motor).ScaleRes)
                End If

        End Select

    End Sub

    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' CPU types at or above the threshold in the driver enum get current-loop axes; all others get
    ''' position-loop axes.
    ''' </summary>
    Public Overrides ReadOnly Property VisibleAxisType() As CmcAxisType
        Get
            If TalkCmc.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.PPMAC Then
                Return CmcAxisType.CurrentLoop
            Else
                Return CmcAxisType.PositionLoop
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Axis Settings"
        End Get
    End Property


    ''' <summary>
    ''' For the same newer CPU types, returns the variable names whose values OnIsVisible receives.
    ''' These are the P3x15 drive-mode names for axes 1 to 4 plus four more; other CPU types get
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetVisibleConditionVariableNames() As String()
        If TalkCmc.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.PPMAC Then
            Return {"P3115", "P3215", "P3315", "P3415", "P4100", "P4200", "P4115", "P4215"}
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Re-applies visibility from the variable dictionary and reports the page as visible every
    ''' time. A name missing from the dictionary leaves its controls as they were, except gbLimits,
    ''' which is hidden when the P1020 entry is absent.
    ''' </summary>
    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean

        Const CNST_P1020 = "P1020"
        Const CNST_ENC_CLAMP = "P357"

        Const CNST_PWM_TYPE = "4"
        Const CNST_ENABLED = "1"

        Dim pwmTypeCheck, clampCheck, currentLimitCheck As String

        pwmTypeCheck = CNST_P1020
        clampCheck = CNST_ENC_CLAMP
        ' Uses the same naming as MotorSelected: pAxis 3 gives "P3315".
        currentLimitCheck = "P" & (30 + pAxis) & "15"

        ' Val reads the leading number in the text, so "4" or "5" passes. A non-numeric entry
        ' reads as 0 and fails.
        Dim visibleTrigger = variables.ContainsKey(pwmTypeCheck) AndAlso Val(variables.Item(pwmTypeCheck)) >= Val(CNST_PWM_TYPE)
        gbLimits.Visible = visibleTrigger

        If variables.ContainsKey(clampCheck) Then
            ' Plain string equality: only exactly "1" sets the clamp flag.
            If variables.Item(clampCheck) = CNST_ENABLED Then
                clampEnabled = True
            Else
                clampEnabled = False
            End If
        End If

        If visibleTrigger Then

            ' Mirrors the drive-mode rule in MotorSelected: "1" hides the current limit. Any other
            ' value shows it and reloads it from the motor.
            If variables.ContainsKey(currentLimitCheck) Then
                If variables.Item(currentLimitCheck) = CNST_ENABLED Then
                    lCurrentLimit.Visible = False
                    nudCurrentLimit.Visible = False
                Else
                    nudCurrentLimit.Visible = True
                    lCurrentLimit.Visible = True
                    nudCurrentLimit.Value = TalkCmc.Motors.Item(motor).CurrentLimit
                End If
            End If

            ' Uses the same version rule as MotorSelected to fill the I2T fields and show the
            ' tacho-voltage choice.
            If (swver_nios_major >= 1) And (swver_nios_minor >= 4) And (swver >= 31.24) Then
                'SW 31.24 and Firmware 1.4: Add I2T Protection and tacho limit


                gbI2TProtection.Visible = True
                nudI2TMax.Value = CDec(TalkCmc.Motors.Item(pAxis).I2TMaxCurrent)
                nudI2TNom.Value = CDec(TalkCmc.Motors.Item(pAxis).I2TNomCurrent)
                nudI2TTime.Value = CDec(TalkCmc.Motors.Item(pAxis).I2TTime)

                Label10.Visible = True
                cbTachoVoltage.Visible = True
                If (cbTachoVoltage.Items.Count = 2) Then
                    Dim cva As Double
                    cva = TalkCmc.Controller.SendQuery("P" & 30 + pAxis & "39")
                    cbTachoVoltage.SelectedIndex = cva
                End If
            End If
        End If

        ' Motor-type variable for this axis: pAxis 1 gives "P3100". Its text picks the feedback
        ' layout as MotorType does in MotorSelected, but here no item is selected and no stepper
        ' currents are loaded.
        Dim feedbackMotorTypeCheck = "P" & (30 + pAxis) & "00"

        If variables.ContainsKey(feedbackMotorTypeCheck) Then

            Select Case variables.Item(feedbackMotorTypeCheck)

                Case "1", "2" 'TACHO / VELOCITY
                    gbLimits.Visible = True
                    gbScale.Visible = True
                    gbMotorStatusIO.Visible = True
                    gbStepper.Visible = False
                    lFeedbackType.Visible = True
                    cbFeedbackType.Visible = True
                    cbFeedbackType.Items.Clear()
                    cbFeedbackType.Items.Add("Tachometer")
                    cbFeedbackType.Items.Add("Velocity Estimation")
                    lFeedbackType.Text = "Velocity Feedback Type"
                Case "3", "4" 'STEPPER + ENCODER
                    gbLimits.Visible = True
                    gbScale.Visible = True
                    gbMotorStatusIO.Visible = True
                    gbStepper.Visible = True
                    lFeedbackType.Visible = True
                    cbFeedbackType.Visible = True
                    cbFeedbackType.Items.Clear()
                    cbFeedbackType.Items.Add("Stepper Counts")
                    cbFeedbackType.Items.Add("Encoder")
                    lFeedbackType.Text = "Position Feedback Type"
                Case Else
                    gbLimits.Visible = False
                    gbScale.Visible = False
                    gbMotorStatusIO.Visible = False
                    gbStepper.Visible = False
                    lFeedbackType.Visible = False
                    cbFeedbackType.Visible = False
                    cbFeedbackType.Items.Clear()
                    cbFeedbackType.Items.Add("Unknown")
                    cbFeedbackType.Items.Add("Unknown")
                    lFeedbackType.Text = "Feedback Type"
            End Select
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each visit starts with no pending restart.
    ''' </summary>
    Public Overrides Sub Load()
        restartForced = False
    End Sub

    ''' <summary>
    ''' A warm restart is sent only when something was written during this visit and the wizard is
    ''' not closing.
    ''' </summary>
    Public Overrides Sub Unload(ByVal closing As Boolean)
        If (restartForced) AndAlso (Not closing) Then
            TalkCmc.RestartWarm()
        End If
    End Sub

    ''' <summary>
    ''' Advanced mode enables the EXEFAIL checkbox and shows the I2T group; leaving it disables and
    ''' hides them.
    ''' </summary>
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        Me.cbDeactivateEXEFAIL.Enabled = flag
        Me.gbI2TProtection.Visible = flag
    End Sub


    ''' <summary>
    ''' Negative entries are ignored, so ScaleRes stays and no restart is requested. Copying to
    ''' txtRes2 keeps both boxes on the motor's single ScaleRes; if that copy raises
    ''' txtRes2_ValueChanged, it writes the same value back.
    ''' </summary>
    Private Sub txtRes_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRes.ValueChanged
        If txtRes.Value >= 0 Then
            TalkCmc.Motors.Item(motor).ScaleRes = txtRes.Value
            txtRes2.Value = txtRes.Value
            restartForced = True
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of txtRes_ValueChanged for the second scale box; both handlers store into the
    ''' same motor's ScaleRes.
    ''' </summary>
    Private Sub txtRes2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRes2.ValueChanged
        If txtRes2.Value >= 0 Then
            TalkCmc.Motors.Item(motor).ScaleRes = txtRes2.Value
            txtRes.Value = txtRes2.Value
            restartForced = True
        End If
    End Sub

    ''' <summary>
    ''' Converts the displayed per-revolution resolution back to ScaleRes, the inverse of
    ''' UpdateResolution and of the R branch in MotorSelected. Zero or negative entries are ignored,
    ''' which also keeps 1 / value from dividing by zero.
    ''' </summary>
    Private Sub txtResR_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtResR.ValueChanged

        If txtResR.Value > 0 Then

            Dim newRes As Double

            If pAxis = CmcAxes.M11 Or pAxis = CmcAxes.M12 Then

                Select Case TalkCmc.Motors.Item(motor).MotorType
                    Case 1, 2
                        newRes = 1 / txtResR.Value
                        TalkCmc.Motors.Item(motor).ScaleRes = newRes
                    Case 3, 4

                        If TalkCmc.Axes(pAxis).FeedbackType <> 1 Then
                            ' In stepper counting the box holds steps per revolution, and each
                            ' step counts as 32 counts. Entering 200 stores 1/6400, and the label
                            ' shows " = 6400 [cts/rev]".
                            newRes = 1 / (txtResR.Value * 32)
                            TalkCmc.Motors.Item(motor).ScaleRes = newRes

                            lblResolutionInc.Text = " = " & (1 / TalkCmc.Motors.Item(motor).ScaleRes).ToString & " [cts/rev]"

                        Else
                            'value in encoder mode
                            newRes = 1 / txtResR.Value
                            ' With encoder feedback the box already holds counts per revolution,
                            ' so 4000 stores 1/4000.
                            TalkCmc.Motors.Item(motor).ScaleRes = newRes
                        End If

                End Select

            Else

                ' Other axes, such as R in rotary mode, take the plain reciprocal.
                newRes = 1 / txtResR.Value
                TalkCmc.Motors.Item(motor).ScaleRes = newRes

            End If

            restartForced = True

        End If


    End Sub

    ''' <summary>
    ''' Each change is stored on the motor at once and marks a restart.
    ''' </summary>
    Private Sub nudFel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudFel.ValueChanged
        TalkCmc.Motors.Item(motor).FollowingErrorLimit = nudFel.Value
        restartForced = True
    End Sub

    ''' <summary>
    ''' Stored on the motor indexed by motor, the same index MotorSelected loads the value from.
    ''' </summary>
    Private Sub nudCurrentLimit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudCurrentLimit.ValueChanged
        TalkCmc.Motors.Item(motor).CurrentLimit = nudCurrentLimit.Value
        restartForced = True
    End Sub

    ''' <summary>
    ''' Raised only by a user choice, not when MotorSelected sets SelectedIndex, so loading does not
    ''' write to the controller. Index 0 writes 0 and any other index writes 1 to the P3x15
    ''' variable; axis 4 uses "P3415".
    ''' </summary>
    Private Sub cbDriveMode_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cbDriveMode.SelectionChangeCommitted
        Dim name = "P" & 30 + pAxis & "15"
        Dim value As Double

        If cbDriveMode.SelectedIndex = 0 Then
            'Intern
            value = 0
        Else
            'Extern
            value = 1
        End If

        TalkCmc.Controller.SendAssignment(name, value)

        ' Passes the new value on the same way MotorSelected does after reading it, so the
        ' current-limit rule in OnIsVisible, which reads this name, can follow the change.
        Dispatch_VisibleConditionVariableValueChanged(Me, name, value.ToString)

        restartForced = True
    End Sub

    ''' <summary>
    ''' Index 0 stores FeedbackType 0 and index 1 stores 1, for both the tacho/velocity list and the
    ''' stepper/encoder list. MotorSelected reads it back with the inverse mapping.
    ''' </summary>
    Private Sub cbFeedbackType_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cbFeedbackType.SelectionChangeCommitted
        ' 022's Axis writes the bits of the count-direction word one by one: FeedbackType is bit &H8 (encoder),
        ' TachoCountDir bit &H2.
        If cbFeedbackType.SelectedIndex = 0 Then
            'Tacho
            TalkCmc.Axes(pAxis).FeedbackType = 0 'Disable encoder bit
        Else
            'Velocity estimation
            TalkCmc.Axes(pAxis).FeedbackType = 1 'enable encoder bit

            'Disable tacho direction bit
            TalkCmc.Axes(pAxis).TachoCountDir = 0
            ' Shown on every switch to index 1, even when the direction bit was already clear.
            MessageBox.Show("Note: Tacho direction bit was disabled for velocity estimation")

        End If

        ' The written feedback bit is what UpdateResolution and txtResR_ValueChanged read next to
        ' choose between steps and counts.

        UpdateResolution()
        restartForced = True
    End Sub


    ''' <summary>
    ''' The I2T values use Motors indexed by pAxis, whereas the scale and limit handlers use motor.
    ''' </summary>
    Private Sub nudI2TMax_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudI2TMax.ValueChanged
        TalkCmc.Motors.Item(pAxis).I2TMaxCurrent = nudI2TMax.Value
        restartForced = True
    End Sub

    Private Sub nudI2TNom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudI2TNom.ValueChanged
        TalkCmc.Motors.Item(pAxis).I2TNomCurrent = nudI2TNom.Value
        restartForced = True
    End Sub

    Private Sub nudI2TTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudI2TTime.ValueChanged
        TalkCmc.Motors.Item(pAxis).I2TTime = nudI2TTime.Value
        restartForced = True
    End Sub

    ''' <summary>
    ''' Stepper currents are stored on Axes indexed by vAxis, the same index MotorSelected reads
    ''' them from.
    ''' </summary>
    Private Sub nudStepperHoldCurrent_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudStepperHoldCurrent.ValueChanged
        TalkCmc.Axes(vAxis).StepperHoldCurrent = nudStepperHoldCurrent.Value
        restartForced = True
    End Sub

    Private Sub nudStepperMoveCurrent_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudStepperMoveCurrent.ValueChanged
        TalkCmc.Axes(vAxis).StepperMoveCurrent = nudStepperMoveCurrent.Value
        restartForced = True
    End Sub

    ''' <summary>
    ''' Only axes up to 4 use this variable: index 0 writes 0 and any other index writes 1 to P3x39.
    ''' Unlike the SelectionChangeCommitted handlers, this also runs when MotorSelected or
    ''' OnIsVisible set SelectedIndex.
    ''' </summary>
    Private Sub cbTachoVoltage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTachoVoltage.SelectedIndexChanged
        If (pAxis <= 4) Then
            If (cbTachoVoltage.SelectedIndex = 0) Then
                TalkCmc.Controller.SendAssignment("P" & 30 + pAxis & "39", 0)
            Else
                TalkCmc.Controller.SendAssignment("P" & 30 + pAxis & "39", 1)
            End If
            restartForced = True
        End If
    End Sub

    ''' <summary>
    ''' Axes up to 4 only: checked writes 1 and unchecked writes 0 to P3x40, the variable
    ''' MotorSelected reads to set this box.
    ''' </summary>
    Private Sub cbDeactivateEXEFAIL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDeactivateEXEFAIL.CheckedChanged
        If (pAxis <= 4) Then
            Dim value As Double = 0
            If cbDeactivateEXEFAIL.Checked = True Then
                value = 1
            End If
            TalkCmc.Controller.SendAssignment("P" & 30 + pAxis & "40", value)
            restartForced = True
        End If
    End Sub

    ''' <summary>
    ''' Fills txtResR from the stored ScaleRes, for M11 and M12 only; other axes keep what
    ''' MotorSelected set. The count label is hidden first and shown again only for stepper
    ''' counting.
    ''' </summary>
    Private Sub UpdateResolution()

        lblResolutionInc.Visible = False

        If pAxis = CmcAxes.M11 Or pAxis = CmcAxes.M12 Then

            Select Case TalkCmc.Motors.Item(pAxis).MotorType
                Case 1, 2
                    ' Tacho and velocity motors show counts per revolution, the plain reciprocal.
                    txtResR.Value = 1 / TalkCmc.Motors.Item(motor).ScaleRes
                Case 3, 4

                    If TalkCmc.Axes(pAxis).FeedbackType <> 1 Then
                        ' Stepper counting divides by 32 to show steps: a ScaleRes of 1/6400 shows
                        ' 200, and the label adds " = 6400 [cts/rev]". If this assignment raises
                        ' txtResR_ValueChanged, that handler multiplies by 32 again, so the same
                        ' ScaleRes is written back.
                        txtResR.Value = 1 / TalkCmc.Motors.Item(motor).ScaleRes / 32

                        lblResolutionInc.Text = " = " & (1 / TalkCmc.Motors.Item(motor).ScaleRes).ToString & " [cts/rev]"
                        lblResolutionInc.Visible = True

                    Else
                        'value in encoder mode
                        txtResR.Value = 1 / TalkCmc.Motors.Item(motor).ScaleRes
                    End If


            End Select

        End If

    End Sub

End Class
