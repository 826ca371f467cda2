''' <summary>
''' Wizard page where the user picks a chain of drive loop rates from five combo boxes: a PWM value,
''' then current-loop, velocity-loop, position-loop and RTI divisors. Each list's labels come from
''' the choices above it. The base rate is 117964.8 / (2 * pwm + 3), and each later stage divides
''' the previous rate by (index + 1). A change in any combo sends I-variable assignments through
''' TalkCmc.Controller, relabels the lists below it with the event handlers detached, and sets
''' restartForced. If a combo has no selection, its value is read back with SendQuery instead.
''' Unload detaches the handlers and warm-restarts the controller when changes were made and the
''' page is not closing.
''' </summary>
Public Class WizzardFrequencySetup
    Inherits WizzContent

    ''' <summary>
    ''' Shared page key; the Key property returns it so the wizard can identify this page.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_DRIVER_SETTINGS

    ''' <summary>
    ''' PWM list; each entry's Value is the number sent as I7000 and compared against 612 for the
    ''' red warning colour.
    ''' </summary>
    Private mPwmFreqs() As DictionaryEntry
    ''' <summary>
    ''' Current-loop list; only Key (the label) is rewritten, and the selected index itself is what
    ''' gets sent as I7001.
    ''' </summary>
    Private mPhaseFreqs() As DictionaryEntry
    ''' <summary>
    ''' Velocity-loop list, relabelled whenever the PWM or current-loop choice changes; its index is
    ''' sent as I7002.
    ''' </summary>
    Private mServoFreqs() As DictionaryEntry
    ''' <summary>
    ''' Position-loop list of at least 50 entries, because CalculatePositionLoopItems writes indices
    ''' 0 to 49.
    ''' </summary>
    Private mPositionLoopFreqs() As DictionaryEntry
    ''' <summary>
    ''' RTI list of at least 256 entries, because CalculateRtiItems writes indices 0 to 255.
    ''' </summary>
    Private mRtiFreqs() As DictionaryEntry

    ''' <summary>
    ''' Set by every selection handler; nothing in this class clears it, so after the first change
    ''' every non-closing Unload triggers a warm restart.
    ''' </summary>
    Private restartForced As Boolean


#Region "Overridables"

    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return WizzardFrequencySetup.ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Driver Settings"
        End Get
    End Property

    Public Overrides Sub OnDispatch_Thread()
    End Sub

    ''' <summary>
    ''' Shows the page only when variables has the key "P1020" and its value is exactly the string
    ''' "4" or "5". A missing key, or any other value such as "04", hides it.
    ''' </summary>
    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean

        Dim driverTyp As String = "P1020"

        If variables.ContainsKey(driverTyp) Then
            If (variables(driverTyp) = "4" Or variables(driverTyp) = "5") Then
                Return True
            End If
        End If

        Return False
    End Function

#End Region

#Region "Own methods"

    ''' <summary>
    ''' The frequency group box is editable only in advanced-user mode, so ordinary users see the
    ''' values without being able to change them.
    ''' </summary>
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        Me.gbFrequencies.Enabled = flag
    End Sub

    ''' <summary>
    ''' PWM is the top of the chain, so all four lists below it are relabelled. Each list keeps its
    ''' previous index, so the divisor stays the same while the label shows the new rate.
    ''' </summary>
    Private Sub cbPwm_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim pwmKey As Integer = 0

        restartForced = True

        ' Resetting DataSource and SelectedIndex below raises SelectedIndexChanged. With the
        ' handlers attached, that would re-enter the other handlers and send extra commands.
        ' AddHandlers at the end must stay paired with this call; a second AddHandlers without a
        ' removal would make every handler run twice.
        RemoveHandlers()

        Dim pwmFrequency As Double
        With CType(cbPwm.SelectedItem, DictionaryEntry)
            pwmFrequency = .Value
        End With

        Dim currentLoopSelection As Double
        Dim velocityLoopSelection As Double
        Dim positionLoopSelection As Double

        Dim rtiSelection As Integer
        ' Indices are captured before relabelling, because setting DataSource to Nothing and
        ' rebinding resets the selection.
        currentLoopSelection = cbCurrentLoop.SelectedIndex
        velocityLoopSelection = cbVelocityLoop.SelectedIndex
        positionLoopSelection = cbPositionLoop.SelectedIndex
        rtiSelection = cbRti.SelectedIndex

        CalculatePhaseItems()
        cbCurrentLoop.DataSource = Nothing
        cbCurrentLoop.DataSource = mPhaseFreqs
        cbCurrentLoop.DisplayMember = "Key"
        cbCurrentLoop.SelectedIndex = currentLoopSelection

        CalculateServoItems()
        cbVelocityLoop.DataSource = Nothing
        cbVelocityLoop.DataSource = mServoFreqs
        cbVelocityLoop.DisplayMember = "Key"
        cbVelocityLoop.SelectedIndex = velocityLoopSelection

        CalculatePositionLoopItems()
        cbPositionLoop.DataSource = Nothing
        cbPositionLoop.DataSource = mPositionLoopFreqs
        cbPositionLoop.DisplayMember = "Key"
        cbPositionLoop.SelectedIndex = positionLoopSelection

        CalculateRtiItems()
        cbRti.DataSource = Nothing
        cbRti.DataSource = mRtiFreqs
        cbRti.DisplayMember = "Key"
        cbRti.SelectedIndex = rtiSelection

        Dim integrationTime As Integer

        ' Worked example with Value 6 and both indices 0: 71.111… * 15 * 1 * 1 = 1066.67. This is
        ' rounded to the nearest whole number, 1067, when stored in the Integer.
        integrationTime = 71.11111111111111 * ((2 * pwmFrequency) + 3) * (currentLoopSelection + 1) * (velocityLoopSelection + 1)

        ' The assignments are concatenated with no separator; with the numbers above and pwmKey 0
        ' the text is "I7000=6I10=1067".
        TalkCmc.Controller.Send("I7" & pwmKey & "00=" & pwmFrequency & _
                                "I10=" & integrationTime)

        With CType(cbPwm.SelectedItem, DictionaryEntry)
            ' Values up to and including 612 are shown black and anything above is shown red.
            ' cbPwm_DropDownClosed applies the same rule.
            If .Value <= 612 Then
                cbPwm.ForeColor = Color.Black
            Else
                cbPwm.ForeColor = Color.Red
            End If
        End With

        AddHandlers()

    End Sub

    ''' <summary>
    ''' Handles the current-loop combo. Its own labels depend only on PWM, so only the velocity,
    ''' position and RTI lists are relabelled here.
    ''' </summary>
    Private Sub cbPhase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim phaseKey As Integer = 0

        restartForced = True

        RemoveHandlers()

        Dim pwmFrequency As Double
        With CType(cbPwm.SelectedItem, DictionaryEntry)
            pwmFrequency = .Value
        End With

        Dim currentLoopSelection As Double
        Dim velocityLoopSelection As Double
        Dim positionLoopSelection As Double
        Dim rtiSelection As Integer
        currentLoopSelection = cbCurrentLoop.SelectedIndex
        velocityLoopSelection = cbVelocityLoop.SelectedIndex
        positionLoopSelection = cbPositionLoop.SelectedIndex
        rtiSelection = cbRti.SelectedIndex

        CalculateServoItems()
        cbVelocityLoop.DataSource = Nothing
        cbVelocityLoop.DataSource = mServoFreqs
        cbVelocityLoop.DisplayMember = "Key"
        cbVelocityLoop.SelectedIndex = velocityLoopSelection

        CalculatePositionLoopItems()
        cbPositionLoop.DataSource = Nothing
        cbPositionLoop.DataSource = mPositionLoopFreqs
        cbPositionLoop.DisplayMember = "Key"
        cbPositionLoop.SelectedIndex = positionLoopSelection

        CalculateRtiItems()
        cbRti.DataSource = Nothing
        cbRti.DataSource = mRtiFreqs
        cbRti.DisplayMember = "Key"
        cbRti.SelectedIndex = rtiSelection

        Dim integrationTime As Integer

        ' Uses the same formula as the PWM handler, so I10 always reflects the current PWM value
        ' and both divisor indices.
        integrationTime = 71.11111111111111 * ((2 * pwmFrequency) + 3) * (currentLoopSelection + 1) * (velocityLoopSelection + 1)

        ' Sends the selected index, not the displayed kHz figure, as I7001, for example
        ' "I7001=3I10=4267" for Value 6 with indices 3 and 0.
        TalkCmc.Controller.Send("I7" & phaseKey & "01=" & currentLoopSelection & _
                                "I10=" & integrationTime)

        AddHandlers()

    End Sub

    ''' <summary>
    ''' Handles the velocity-loop combo; only the position and RTI lists depend on it, so only those
    ''' two are relabelled.
    ''' </summary>
    Private Sub cbServo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim velocityKey As Integer = 0

        restartForced = True

        RemoveHandlers()

        Dim pwmFrequency As Double
        With CType(cbPwm.SelectedItem, DictionaryEntry)
            pwmFrequency = .Value
        End With

        Dim currentLoopSelection As Double
        Dim velocityLoopSelection As Double
        Dim positionLoopSelection As Double
        Dim rtiSelection As Integer
        currentLoopSelection = cbCurrentLoop.SelectedIndex
        velocityLoopSelection = cbVelocityLoop.SelectedIndex
        positionLoopSelection = cbPositionLoop.SelectedIndex
        rtiSelection = cbRti.SelectedIndex

        CalculatePositionLoopItems()
        cbPositionLoop.DataSource = Nothing
        cbPositionLoop.DataSource = mPositionLoopFreqs
        cbPositionLoop.DisplayMember = "Key"
        cbPositionLoop.SelectedIndex = positionLoopSelection

        CalculateRtiItems()
        cbRti.DataSource = Nothing
        cbRti.DataSource = mRtiFreqs
        cbRti.DisplayMember = "Key"
        cbRti.SelectedIndex = rtiSelection

        Dim integrationTime As Integer

        integrationTime = 71.11111111111111 * ((2 * pwmFrequency) + 3) * (currentLoopSelection + 1) * (velocityLoopSelection + 1)

        TalkCmc.Controller.Send("I7" & velocityKey & "02=" & velocityLoopSelection & _
                                "I10=" & integrationTime)

        AddHandlers()

    End Sub

    ''' <summary>
    ''' Position-loop changes do not affect any other list, so no relabelling or handler detaching
    ''' happens here.
    ''' </summary>
    Private Sub cbPositionLoop_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim driverKey As Integer = 0
        Dim pwmFrequency As Double
        Dim phaseFrequency As Double
        Dim velocityFrequency As Double
        Dim positionFrequency As Integer

#Region "Initialize"

        ' Each input falls back to a controller query when its combo has no selection
        ' (SelectedIndex -1), for example before the lists are bound.
        If cbPwm.SelectedIndex > -1 Then
            With CType(cbPwm.SelectedItem, DictionaryEntry)
                pwmFrequency = .Value
            End With
        Else
            pwmFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "00")
        End If
        If cbCurrentLoop.SelectedIndex > -1 Then
            phaseFrequency = cbCurrentLoop.SelectedIndex
        Else
            phaseFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "01")
        End If
        If cbVelocityLoop.SelectedIndex > -1 Then
            velocityFrequency = cbVelocityLoop.SelectedIndex
        Else
            velocityFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "02")
        End If

#End Region

        Dim pwmKhz As Double = 117964.8 / (2 * pwmFrequency + 3)
        Dim currentLoopKHz As Double = pwmKhz / (phaseFrequency + 1)
        Dim servoLoopKHz As Double = currentLoopKHz / (velocityFrequency + 1)

        restartForced = True

        positionFrequency = cbPositionLoop.SelectedIndex
        ' The same divisor index is written to I160, I260, I360 and I460 in a single Send.
        TalkCmc.Controller.Send( _
             "I160=" & positionFrequency & _
             "I260=" & positionFrequency & _
             "I360=" & positionFrequency & _
             "I460=" & positionFrequency _
        )
    End Sub

    ''' <summary>
    ''' Sends the RTI index as I8, then colours the RTI combo red when the resulting rate drops
    ''' below 1.
    ''' </summary>
    Private Sub cbRti_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim driverKey As Integer = 0
        Dim pwmFrequency As Double
        Dim phaseFrequency As Double
        Dim velocityFrequency As Double
        Dim rtiInterval As Integer

#Region "Initialize"

        If cbPwm.SelectedIndex > -1 Then
            With CType(cbPwm.SelectedItem, DictionaryEntry)
                pwmFrequency = .Value
            End With
        Else
            pwmFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "00")
        End If
        If cbCurrentLoop.SelectedIndex > -1 Then
            phaseFrequency = cbCurrentLoop.SelectedIndex
        Else
            phaseFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "01")
        End If
        If cbVelocityLoop.SelectedIndex > -1 Then
            velocityFrequency = cbVelocityLoop.SelectedIndex
        Else
            velocityFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "02")
        End If

#End Region

        Dim pwmKhz As Double = 117964.8 / (2 * pwmFrequency + 3)
        Dim currentLoopKHz As Double = pwmKhz / (phaseFrequency + 1)
        Dim servoLoopKHz As Double = currentLoopKHz / (velocityFrequency + 1)

        restartForced = True

        rtiInterval = cbRti.SelectedIndex
        TalkCmc.Controller.Send("I8=" & rtiInterval)

        ' Example: Value 612 gives 117964.8 / 1227 ≈ 96.14. Current index 15 brings that to ≈
        ' 6.01, and velocity index 15 brings it to ≈ 0.376. That result is already below 1 at RTI
        ' index 0, so the combo turns red for any RTI choice.
        If (servoLoopKHz / (rtiInterval + 1)) < 1 Then
            cbRti.ForeColor = Color.Red
        Else
            cbRti.ForeColor = System.Drawing.SystemColors.WindowText
        End If

    End Sub

    ''' <summary>
    ''' Relabels the 16 current-loop entries as the PWM rate divided by 1 to 16. Example: Value 6
    ''' gives 7864.32 / 1, then 3932.16 / 2, down to 491.52 at index 15. Labels are formatted with
    ''' four decimals plus " KHz".
    ''' </summary>
    Private Sub CalculatePhaseItems()

        Dim driverKey As Integer = 0
        Dim pwmFrequency As Double

        If cbPwm.SelectedIndex > -1 Then
            With CType(cbPwm.SelectedItem, DictionaryEntry)
                pwmFrequency = .Value
            End With
        Else
            pwmFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "00")
        End If


        Dim pwmKhz As Double = 117964.8 / (2 * pwmFrequency + 3)
        Dim phaseKhzMin As Double = 117964.8 / (4 * pwmFrequency + 6)

        For i As Integer = 0 To 15
            Dim unfilteredKhz As Double = pwmKhz / (i + 1)
            ' DictionaryEntry is a structure, so this assignment changes the array element in
            ' place; Value is left untouched.
            mPhaseFreqs(i).Key = Format(unfilteredKhz, "#0.0000") & " KHz"
        Next

    End Sub

    ''' <summary>
    ''' Relabels the 16 velocity entries by dividing the current-loop rate by 1 to 16. That rate
    ''' comes from the current-loop combo's selected index, or from I7001 when nothing is selected.
    ''' </summary>
    Private Sub CalculateServoItems()

        Dim driverKey As Integer = 0
        Dim pwmFrequency As Double
        Dim phaseFrequency As Double

        If cbPwm.SelectedIndex > -1 Then
            With CType(cbPwm.SelectedItem, DictionaryEntry)
                pwmFrequency = .Value
            End With
        Else
            pwmFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "00")
        End If
        If cbCurrentLoop.SelectedIndex > -1 Then
            phaseFrequency = cbCurrentLoop.SelectedIndex
        Else
            phaseFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "01")
        End If

        Dim pwmKhz As Double = 117964.8 / (2 * pwmFrequency + 3)
        Dim currentLoopKhzMin As Double = 117964.8 / (4 * pwmFrequency + 6)
        ' Example: Value 6 with current index 3 gives 7864.32 / 4 = 1966.08, so the first velocity
        ' label reads "1966.0800 KHz".
        Dim currentLoopKhz As Double = pwmKhz / (phaseFrequency + 1)

        For i As Integer = 0 To 15
            Dim unfilteredKhz As Double = currentLoopKhz / (i + 1)
            mServoFreqs(i).Key = Format(unfilteredKhz, "#0.0000") & " KHz"
        Next

    End Sub

    ''' <summary>
    ''' Relabels 50 position-loop entries by dividing the velocity-loop rate by 1 to 50. The rate is
    ''' derived from the three combos above, each falling back to a controller query.
    ''' </summary>
    Private Sub CalculatePositionLoopItems()

        Dim driverKey As Integer = 0
        Dim pwmFrequency As Double
        Dim phaseFrequency As Double
        Dim servoFrequency As Double
        Dim positionFrequency As Double

        If cbPwm.SelectedIndex > -1 Then
            With CType(cbPwm.SelectedItem, DictionaryEntry)
                pwmFrequency = .Value
            End With
        Else
            pwmFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "00")
        End If
        If cbCurrentLoop.SelectedIndex > -1 Then
            phaseFrequency = cbCurrentLoop.SelectedIndex
        Else
            phaseFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "01")
        End If
        If cbVelocityLoop.SelectedIndex > -1 Then
            servoFrequency = cbVelocityLoop.SelectedIndex
        Else
            servoFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "02")
        End If
        If cbPositionLoop.SelectedIndex > -1 Then
            positionFrequency = cbPositionLoop.SelectedIndex
        Else
            ' SendQuery is given four names here and returns an array; only the first value, I160,
            ' is used.
            Dim values() As Double = TalkCmc.Controller.SendQuery("I160", "I260", "I360", "I460")
            positionFrequency = values(0)
        End If

        Dim pwmKhz As Double = 117964.8 / (2 * pwmFrequency + 3)
        Dim currentLoopKHz As Double = pwmKhz / (phaseFrequency + 1)
        Dim servoLoopKHz As Double = currentLoopKHz / (servoFrequency + 1)

        For i As Integer = 0 To 49
            Dim unfilteredKhz As Double = servoLoopKHz / (i + 1)
            mPositionLoopFreqs(i).Key = Format(unfilteredKhz, "#0.0000") & " KHz"
        Next

    End Sub


    ''' <summary>
    ''' Relabels 256 RTI entries from the velocity-loop rate, then colours the combo using the same
    ''' below-1 rule as cbRti_SelectedIndexChanged. This keeps the warning current after an upstream
    ''' change.
    ''' </summary>
    Private Sub CalculateRtiItems()

        Dim driverKey As Integer = 0
        Dim pwmFrequency As Double
        Dim phaseFrequency As Double
        Dim servoFrequency As Double
        Dim rtiFrequency As Integer

        If cbPwm.SelectedIndex > -1 Then
            With CType(cbPwm.SelectedItem, DictionaryEntry)
                pwmFrequency = .Value
            End With
        Else
            pwmFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "00")
        End If
        If cbCurrentLoop.SelectedIndex > -1 Then
            phaseFrequency = cbCurrentLoop.SelectedIndex
        Else
            phaseFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "01")
        End If
        If cbVelocityLoop.SelectedIndex > -1 Then
            servoFrequency = cbVelocityLoop.SelectedIndex
        Else
            servoFrequency = TalkCmc.Controller.SendQuery("I7" & driverKey & "02")
        End If
        If cbRti.SelectedIndex > -1 Then
            rtiFrequency = cbRti.SelectedIndex
        Else
            ' With no RTI selection, the warning colour is computed from the controller's current
            ' I8.
            rtiFrequency = TalkCmc.Controller.SendQuery("I8")
        End If


        Dim pwmKhz As Double = 117964.8 / (2 * pwmFrequency + 3)
        Dim currentLoopKHz As Double = pwmKhz / (phaseFrequency + 1)
        Dim servoLoopKHz As Double = currentLoopKHz / (servoFrequency + 1)

        For i As Integer = 0 To 255
            Dim unfilteredKhz As Double = servoLoopKHz / (i + 1)
            mRtiFreqs(i).Key = Format(unfilteredKhz, "#0.0000") & " KHz"
        Next

        If (servoLoopKHz / (rtiFrequency + 1)) < 1 Then
            cbRti.ForeColor = Color.Red
        Else
            cbRti.ForeColor = System.Drawing.SystemColors.WindowText
        End If

    End Sub


    ''' <summary>
    ''' Attaches every selection and drop-down handler. Must only follow RemoveHandlers, or each
    ''' event will fire its handler more than once.
    ''' </summary>
    Private Sub AddHandlers()

        AddHandler cbPwm.SelectedIndexChanged, AddressOf cbPwm_SelectedIndexChanged
        AddHandler cbPwm.DropDown, AddressOf cbPwm_DropDown
        AddHandler cbPwm.DropDownClosed, AddressOf cbPwm_DropDownClosed
        AddHandler cbCurrentLoop.SelectedIndexChanged, AddressOf cbPhase_SelectedIndexChanged
        AddHandler cbVelocityLoop.SelectedIndexChanged, AddressOf cbServo_SelectedIndexChanged
        AddHandler cbPositionLoop.SelectedIndexChanged, AddressOf cbPositionLoop_SelectedIndexChanged
        AddHandler cbRti.SelectedIndexChanged, AddressOf cbRti_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Detaches the same set of handlers that AddHandlers attaches; removing a handler that is not
    ''' attached has no effect.
    ''' </summary>
    Private Sub RemoveHandlers()

        RemoveHandler cbPwm.SelectedIndexChanged, AddressOf cbPwm_SelectedIndexChanged
        RemoveHandler cbPwm.DropDown, AddressOf cbPwm_DropDown
        RemoveHandler cbPwm.DropDownClosed, AddressOf cbPwm_DropDownClosed
        RemoveHandler cbCurrentLoop.SelectedIndexChanged, AddressOf cbPhase_SelectedIndexChanged
        RemoveHandler cbVelocityLoop.SelectedIndexChanged, AddressOf cbServo_SelectedIndexChanged
        RemoveHandler cbPositionLoop.SelectedIndexChanged, AddressOf cbPositionLoop_SelectedIndexChanged
        RemoveHandler cbRti.SelectedIndexChanged, AddressOf cbRti_SelectedIndexChanged

    End Sub

    Private Function NeedRestart() As Boolean

        If restartForced Then
            Return True
        End If

        Return False

    End Function

#End Region


    ''' <summary>
    ''' Handlers are detached in every case, so leaving the page stops further commands. The warm
    ''' restart is skipped when the wizard is closing.
    ''' </summary>
    Public Overrides Sub Unload(ByVal closing As Boolean)

        RemoveHandlers()

        If closing = False AndAlso NeedRestart() Then
            TalkCmc.RestartWarm()
        End If

    End Sub

    ''' <summary>
    ''' While the PWM list is open the text is forced to black; DropDownClosed applies the red rule
    ''' again afterwards.
    ''' </summary>
    Private Sub cbPwm_DropDown(ByVal sender As Object, ByVal e As EventArgs)
        cbPwm.ForeColor = Color.Black
    End Sub

    Private Sub cbPwm_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs)
        With CType(cbPwm.SelectedItem, DictionaryEntry)
            If .Value <= 612 Then
                cbPwm.ForeColor = Color.Black
            Else
                cbPwm.ForeColor = Color.Red
            End If
        End With
    End Sub
End Class
