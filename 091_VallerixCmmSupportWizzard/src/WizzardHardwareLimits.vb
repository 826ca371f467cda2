' Presents the controller's hardware-limit settings as a wizard page, either as five radio buttons
' that pick one limit configuration or as six combo boxes that assign an input to each axis
' direction, depending on a parameter value and the software version in swver. Load fills the
' combos from TalkCmc.HardwareLimitInputNames, copies the current settings into the controls and
' only then attaches the change handlers. Unload detaches the handlers and empties the combos.
' OnDispatch_Thread re-reads the same settings on each call. User changes go straight to TalkCmc;
' below version 30.55 they take effect only after the activate button warm-restarts the
' controller.
Imports Vallerix.Cmm.Support.Services

Public Class WizzardHardwareLimits

    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shared, so every instance reports the same key; Key below only converts it to Integer.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_HARDWARE_LIMITS

    Public Overloads Overrides ReadOnly Property Key() As Integer
        Get
            Return CInt(WizzardHardwareLimits.ClassKey)
        End Get
    End Property


    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Hardware Limits"
        End Get
    End Property

    Public Overrides ReadOnly Property IsModeControlsNeeded() As ModeControls
        Get
            ' The page moves into the limits and re-homes: 083's ModeControls has no ON_OFF/ZERO, its Joystick and Home stand for them.
            Return ModeControls.Joystick Or ModeControls.Home
        End Get
    End Property

    ''' <summary>
    ''' Re-reads the settings on every dispatch call, so the page tracks changes made on the
    ''' controller while it is open.
    ''' </summary>
    Public Overrides Sub OnDispatch_Thread()
        Call SetHardwareLimitConfiguration()
    End Sub


    ''' <summary>
    ''' Chooses which control group is shown, as a side effect, from the value of P1020 and the
    ''' version in swver. If P1020 is absent, the groups keep whatever visibility they already had.
    ''' </summary>
    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean


        Dim variable As String
        Dim constlimit As String
        Dim constup As String
        Dim constup2 As String
        Dim constalt As String
        Dim constalt2 As String

        variable = "P1020"
        constlimit = "4"

        constup = "P360"
        constup2 = "0"

        constalt = "P996"
        constalt2 = "0"

        If variables.ContainsKey(variable) Then
            ' Val turns both strings into numbers, so the test is numeric. For example, P1020 =
            ' "5" gives 5 >= 4, and the version checks decide; "3" gives 3 < 4, and the
            ' radio-button group is shown.
            If Val(variables.Item(variable)) >= Val(constlimit) Then
                ' From version 30.28 the per-direction input combos replace the configuration
                ' radios. For example, swver = 30.40 shows the combos together with the activate
                ' button, and 30.60 shows the combos without it.
                If swver >= 30.28 Then
                    gbLimitConfigurations.Visible = False
                    gbLimitInputs.Visible = True
                    If swver >= 30.55 Then
                        bActivateLimits.Visible = False
                    Else
                        bActivateLimits.Visible = True
                    End If
                Else
                    gbLimitConfigurations.Visible = True
                    gbLimitInputs.Visible = False
                    ' On these older versions the HomeFlag choice is offered and the EXELimit
                    ' choice is greyed out.
                    Me.LcHomeFlag.Enabled = True
                    Me.LcExeLimit.Enabled = False
                    bActivateLimits.Visible = False
                End If

            Else
                gbLimitConfigurations.Visible = True
                gbLimitInputs.Visible = False
                bActivateLimits.Visible = False
            End If
        End If
        Dim activate As Boolean
        If variables.ContainsKey(constup) Then
            If variables.Item(constup) > constup2 Then
                activate = True
            ElseIf variables.ContainsKey(constalt) Then
                If variables.Item(constalt) > constalt2 Then
                    activate = True
                Else
                    activate = False
                End If
            End If
        End If


        ' Always reports the page as visible; the method only adjusts which group appears inside
        ' it.
        Return True
    End Function

    Public Overrides Sub Unload(ByVal closing As Boolean)
        ' Handlers come off first, so the Clear calls below, which reset each SelectedIndex to -1,
        ' reach no handler.
        Call RemoveHandlers()
        cbXp.Items.Clear()
        cbXn.Items.Clear()
        cbYp.Items.Clear()
        cbYn.Items.Clear()
        cbZp.Items.Clear()
        cbZn.Items.Clear()

    End Sub

    Public Overrides Sub Load()
        ' Every combo gets the same list in the same order, so a given index means the same input
        ' in all six, and that index is what TalkCmc.HardwareLimit stores.
        For Each li As String In TalkCmc.HardwareLimitInputNames
            cbXp.Items.Add(li)
            cbXn.Items.Add(li)
            cbYp.Items.Add(li)
            cbYn.Items.Add(li)
            cbZp.Items.Add(li)
            cbZn.Items.Add(li)
        Next
        ' The controls are filled before the handlers are attached, so loading the current values
        ' does not write them back to the controller.
        Call SetHardwareLimitConfiguration()
        Call AddHandlers()
    End Sub


    Private Sub SetHardwareLimitConfiguration()

        ' Only the visible group is refreshed, so each call touches either the radio buttons or
        ' the combos, depending on what OnIsVisible chose.
        If gbLimitConfigurations.Visible Then
            Select Case TalkCmc.HardwareLimitConfiguration
                Case Driver.Devices.HardwareLimitConfigurations.None
                    LcNone.Checked = True
                Case Driver.Devices.HardwareLimitConfigurations.Standard
                    LcStandard.Checked = True
                Case Driver.Devices.HardwareLimitConfigurations.Inverted
                    LcInverted.Checked = True
                Case Driver.Devices.HardwareLimitConfigurations.HomeFlag
                    LcHomeFlag.Checked = True
                Case Driver.Devices.HardwareLimitConfigurations.EXELimit
                    LcExeLimit.Checked = True
                ' An unrecognised configuration clears all five radios rather than leaving a stale
                ' choice checked.
                Case Else
                    LcNone.Checked = False
                    LcStandard.Checked = False
                    LcInverted.Checked = False
                    LcHomeFlag.Checked = False
                    LcExeLimit.Checked = False
            End Select
        End If
        If gbLimitInputs.Visible Then


            ' While any list is dropped open, the refresh skips the combos, so a periodic re-read
            ' cannot overwrite the item the user is choosing.
            If cbXp.DroppedDown Or cbXn.DroppedDown Or cbYp.DroppedDown Or cbYn.DroppedDown Or cbZp.DroppedDown Or cbZn.DroppedDown Then
            Else
                ' The stored value is used directly as an index, so it must lie between -1 and the
                ' number of input names minus one, or setting SelectedIndex throws.
                cbXp.SelectedIndex = TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Xp)
                cbXn.SelectedIndex = TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Xn)
                cbYp.SelectedIndex = TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Yp)
                cbYn.SelectedIndex = TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Yn)
                cbZp.SelectedIndex = TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Zp)
                cbZn.SelectedIndex = TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Zn)

            End If

            ' The check box is ticked only when the query returns exactly 1; any other value
            ' unticks it.
            If TalkCmc.Controller.SendQuery("P678") = 1 Then
                tLimitsWarningDisabled.Checked = True
            Else
                tLimitsWarningDisabled.Checked = False
            End If


            ' Unlike the combos, this box is refreshed even while a list is dropped open.
            cbLimitBackMove.Checked = TalkCmc.HardwareLimitBackMoveEnabled
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both for the radio being cleared and for the one being set, so the
    ''' Checked test lets only the newly chosen configuration be written.
    ''' </summary>
    Private Sub LcNone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If LcNone.Checked Then
            TalkCmc.HardwareLimitConfiguration = Driver.Devices.HardwareLimitConfigurations.None
        End If
    End Sub

    Private Sub LcStandard_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If LcStandard.Checked Then
            TalkCmc.HardwareLimitConfiguration = Driver.Devices.HardwareLimitConfigurations.Standard
        End If
    End Sub

    Private Sub LcInverted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If LcInverted.Checked Then
            TalkCmc.HardwareLimitConfiguration = Driver.Devices.HardwareLimitConfigurations.Inverted
        End If
    End Sub

    Private Sub LcHomeFlag_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If LcHomeFlag.Checked Then
            TalkCmc.HardwareLimitConfiguration = Driver.Devices.HardwareLimitConfigurations.HomeFlag
        End If
    End Sub

    Private Sub LcExeLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If LcExeLimit.Checked Then
            TalkCmc.HardwareLimitConfiguration = Driver.Devices.HardwareLimitConfigurations.EXELimit
        End If
    End Sub

    ''' <summary>
    ''' Each AddHandler here has a matching RemoveHandler in RemoveHandlers. Adding again without
    ''' removing in between would run every handler twice per change.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler LcNone.CheckedChanged, AddressOf LcNone_CheckedChanged
        AddHandler LcStandard.CheckedChanged, AddressOf LcStandard_CheckedChanged
        AddHandler LcInverted.CheckedChanged, AddressOf LcInverted_CheckedChanged
        AddHandler LcHomeFlag.CheckedChanged, AddressOf LcHomeFlag_CheckedChanged
        AddHandler LcExeLimit.CheckedChanged, AddressOf LcExeLimit_CheckedChanged
        AddHandler cbXp.SelectedIndexChanged, AddressOf cbXp_SelectedIndexChanged
        AddHandler cbXn.SelectedIndexChanged, AddressOf cbXn_SelectedIndexChanged
        AddHandler cbYp.SelectedIndexChanged, AddressOf cbYp_SelectedIndexChanged
        AddHandler cbYn.SelectedIndexChanged, AddressOf cbYn_SelectedIndexChanged
        AddHandler cbZp.SelectedIndexChanged, AddressOf cbZp_SelectedIndexChanged
        AddHandler cbZn.SelectedIndexChanged, AddressOf cbZn_SelectedIndexChanged
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler LcNone.CheckedChanged, AddressOf LcNone_CheckedChanged
        RemoveHandler LcStandard.CheckedChanged, AddressOf LcStandard_CheckedChanged
        RemoveHandler LcInverted.CheckedChanged, AddressOf LcInverted_CheckedChanged
        RemoveHandler LcHomeFlag.CheckedChanged, AddressOf LcHomeFlag_CheckedChanged
        RemoveHandler LcExeLimit.CheckedChanged, AddressOf LcExeLimit_CheckedChanged

        RemoveHandler cbXp.SelectedIndexChanged, AddressOf cbXp_SelectedIndexChanged
        RemoveHandler cbXn.SelectedIndexChanged, AddressOf cbXn_SelectedIndexChanged
        RemoveHandler cbYp.SelectedIndexChanged, AddressOf cbYp_SelectedIndexChanged
        RemoveHandler cbYn.SelectedIndexChanged, AddressOf cbYn_SelectedIndexChanged
        RemoveHandler cbZp.SelectedIndexChanged, AddressOf cbZp_SelectedIndexChanged
        RemoveHandler cbZn.SelectedIndexChanged, AddressOf cbZn_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' The selected index is written as the input for this axis direction. The same pattern repeats
    ''' for the other five combos.
    ''' </summary>
    Private Sub cbXp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Skips the -1 that a cleared or unselected combo reports, so no empty selection reaches
        ' the controller.
        If cbXp.SelectedIndex > -1 Then
            TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Xp) = cbXp.SelectedIndex
            ' From version 30.55 each change is activated at once; older versions only turn the
            ' button yellow to show that a warm restart is still pending.
            If swver >= 30.55 Then
                Call bActivateLimits_Click(Me, New System.EventArgs)
            Else
                bActivateLimits.BackColor = Color.Yellow
            End If

        End If
    End Sub

    Private Sub cbXn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbXn.SelectedIndex > -1 Then
            TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Xn) = cbXn.SelectedIndex
            If swver >= 30.55 Then
                Call bActivateLimits_Click(Me, New System.EventArgs)
            Else
                bActivateLimits.BackColor = Color.Yellow
            End If
        End If
    End Sub

    Private Sub cbYp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbYp.SelectedIndex > -1 Then
            TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Yp) = cbYp.SelectedIndex
            If swver >= 30.55 Then
                Call bActivateLimits_Click(Me, New System.EventArgs)
            Else
                bActivateLimits.BackColor = Color.Yellow
            End If
        End If
    End Sub

    Private Sub cbYn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbYn.SelectedIndex > -1 Then
            TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Yn) = cbYn.SelectedIndex
            If swver >= 30.55 Then
                Call bActivateLimits_Click(Me, New System.EventArgs)
            Else
                bActivateLimits.BackColor = Color.Yellow
            End If
        End If

    End Sub

    Private Sub cbZp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbZp.SelectedIndex > -1 Then
            TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Zp) = cbZp.SelectedIndex
            If swver >= 30.55 Then
                Call bActivateLimits_Click(Me, New System.EventArgs)
            Else
                bActivateLimits.BackColor = Color.Yellow
            End If
        End If
    End Sub

    Private Sub cbZn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbZn.SelectedIndex > -1 Then
            TalkCmc.HardwareLimit(Driver.Devices.Cmc.HardwareLimits.HL_Zn) = cbZn.SelectedIndex
            If swver >= 30.55 Then
                Call bActivateLimits_Click(Me, New System.EventArgs)
            Else
                bActivateLimits.BackColor = Color.Yellow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Newer versions apply the limits by switching the controller mode; older ones need a warm
    ''' restart. Either way, the button's colour returns to normal afterwards, which clears the
    ''' yellow pending mark.
    ''' </summary>
    Private Sub bActivateLimits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bActivateLimits.Click
        If swver >= 30.55 Then
            TalkCmc.Mode = Driver.Devices.CmcModes.ActivateHwLimits
        Else
            TalkCmc.RestartWarm()
        End If

        bActivateLimits.BackColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' For a check box, Click is raised after Checked has toggled, so the new state is what gets
    ''' sent.
    ''' </summary>
    Private Sub cbLimitBackMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbLimitBackMove.Click
        TalkCmc.HardwareLimitBackMoveEnabled = cbLimitBackMove.Checked
    End Sub

    ''' <summary>
    ''' Writes 1 when the box is ticked and 0 otherwise, the same encoding
    ''' SetHardwareLimitConfiguration reads back from P678.
    ''' </summary>
    Private Sub tLimitsWarningDisabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tLimitsWarningDisabled.Click
        If tLimitsWarningDisabled.Checked Then
            TalkCmc.Controller.SendAssignment("P678", 1)
        Else
            TalkCmc.Controller.SendAssignment("P678", 0)
        End If
    End Sub

End Class
