' Builds the hardware report. A run switches the controller to emergency mode, reads supply,
' temperature and offset values with SendQuery, and derives servo-clock frequencies from divider
' settings. It stores everything in one ReportHardwareData and lists that object's properties as
' text in ldata. A run starts from a ButtonStart click or from OnDoJob, and both paths pass
' through the same in-work flag. The same data object is handed to the inherited data collection,
' so other code sees the values this report last read.
Imports System.ComponentModel

Public Class ReportHardware
    Inherits RepContent
    ''' <summary>
    ''' Value returned by Key for this report type; the machine report uses 3.
    ''' </summary>
    Public Shared ClassKey As Integer = 1
    ''' <summary>
    ''' One data object is reused across runs: each run overwrites its fields instead of creating a
    ''' new object, so the collection entry added in OnDataCollectionChanged stays current.
    ''' </summary>
    Private pData As New ReportHardwareData

    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "Data Hardware"
        End Get
    End Property

    Protected Overrides Sub OnDataCollectionChanged()
        ' The Contains check keeps the shared data object from being added twice when the
        ' collection changes again.
        If Not pDataCollection.Contains(pData) Then pDataCollection.Add(pData)
    End Sub

    Public Overrides Sub OnDoJob()
        ' Calls the click handler directly, so a job run gets the same in-work guard, cursor and
        ' button handling as a click.
        ButtonStart_Click(Me.ButtonStart, System.EventArgs.Empty)
    End Sub

    Private Sub ButtonStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonStart.Click
        ' A Static local keeps its value between calls on this instance, so a second call while a
        ' run is active returns at once. The Finally block clears it even after an exception,
        ' which keeps later runs from being blocked.
        Static sInWork As Boolean

        'Proceed?
        If sInWork Then Return
        sInWork = True

        Try
            Cursor.Current = Cursors.AppStarting
            ButtonStart.Enabled = False

            ' The mode is set before the first query, so every read below happens with the
            ' controller in emergency mode.
            ChangeEmergencyMode()

            pData.Power5V2 = TalkCmc.Controller.SendQuery("P1100")
            pData.Power24V = TalkCmc.Controller.SendQuery("P1101")
            pData.PowerVDC = TalkCmc.Controller.SendQuery("P1102")
            pData.TempBasic = TalkCmc.Controller.SendQuery("P1103")
            pData.TempPRO = TalkCmc.Controller.SendQuery("P1104")
            pData.TempPHS = TalkCmc.Controller.SendQuery("P1105")

            ' The phase index is spliced into the query text, so 0 yields I7000, I7001 and I7002.
            Dim lPhase As Integer = 0
            Dim pwmdiv As Double = TalkCmc.Controller.SendQuery("I7" & lPhase & "00")
            Dim phdiv As Double = TalkCmc.Controller.SendQuery("I7" & lPhase & "01")
            Dim veldiv As Double = TalkCmc.Controller.SendQuery("I7" & lPhase & "02")
            Dim i8 As Integer = TalkCmc.Controller.SendQuery("I8")
            Dim i160 As Integer = TalkCmc.Controller.SendQuery("I160")
            ' Each rate divides the previous one by its divider plus one, and pwmfreq's
            ' denominator is exactly double, so it is always half of maxphfreq. Example: pwmdiv 6,
            ' phdiv 1, veldiv 0, i160 1, i8 2 give maxphfreq 7864.32, PWM 3932.16, phase 3932.16,
            ' velocity 3932.16, position 1966.08 and interrupt 1310.72.
            Dim maxphfreq As Double = 117964.8 / ((pwmdiv * 2) + 3)
            Dim pwmfreq As Double = 117964.8 / ((pwmdiv * 4) + 6)
            Dim phfreq As Double = maxphfreq / (phdiv + 1)
            Dim vellpfreq As Double = phfreq / (veldiv + 1)
            Dim poslpfreq As Double = vellpfreq / (i160 + 1)
            ' Derived from the velocity loop rate, not the position loop rate, so i160 has no
            ' effect on it.
            Dim i8int As Double = vellpfreq / (i8 + 1)
            pData.PwmFrequency = pwmfreq
            pData.PhaseFrequency = phfreq
            pData.VelocityLoopFrequency = vellpfreq
            pData.PositionLoopFrequency = poslpfreq
            pData.RealtimeInterrupt = i8int

            pData.ADCOffsetJoystickX = TalkCmc.Controller.SendQuery("P220")
            pData.ADCOffsetJoystickY = TalkCmc.Controller.SendQuery("P221")
            pData.ADCOffsetJoystickZ = TalkCmc.Controller.SendQuery("P222")
            pData.ADCOffsetJoystickR = TalkCmc.Controller.SendQuery("P223")

            pData.ADCOffsetCurrentX = TalkCmc.Controller.SendQuery("I2129")
            pData.ADCOffsetCurrentY = TalkCmc.Controller.SendQuery("I2229")
            pData.ADCOffsetCurrentZ = TalkCmc.Controller.SendQuery("I2329")
            pData.ADCOffsetCurrentR = TalkCmc.Controller.SendQuery("I2429")

            pData.ADCOffsetVelocityX = TalkCmc.Controller.SendQuery("M3106")
            pData.ADCOffsetVelocityY = TalkCmc.Controller.SendQuery("M3206")
            pData.ADCOffsetVelocityZ = TalkCmc.Controller.SendQuery("M3306")
            pData.ADCOffsetVelocityR = TalkCmc.Controller.SendQuery("M3406")

            ' The display is refreshed only after every query succeeds; if a query throws, this is
            ' skipped and the label keeps its previous text.
            ShowData()
        Catch ex As Driver.Devices.Exception
            Throw ex
        Finally
            ButtonStart.Enabled = True
            Cursor.Current = Cursors.Default

            sInWork = False
        End Try
    End Sub

    Private Sub ShowData()
        Dim j As Integer
        Dim pdp As System.ComponentModel.PropertyDescriptor
        Dim pdc As System.ComponentModel.PropertyDescriptorCollection

        ldata.Text = ""
        ' Reads every public property through its getter, so the values appear already rounded by
        ' ReportHardwareData; the label is rebuilt from empty on each call.
        pdc = TypeDescriptor.GetProperties(pData)
        For Each pdp In pdc
            j += 1
            ldata.Text &= pdp.Name & ": " & pdp.GetValue(pData) & vbNewLine
        Next
    End Sub

    Private Sub Report_ParentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ParentChanged
        If Parent Is Nothing Then Exit Sub
        Exit Sub
    End Sub
    Private Sub ChangeEmergencyMode()
        TalkCmc.Mode = Driver.Devices.CmcModes.Emergency
    End Sub
End Class
