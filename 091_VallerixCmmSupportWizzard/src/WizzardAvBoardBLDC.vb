Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Services

Public Class WizzardAvBoardBLDC

    ''' <summary>
    ''' Values of the motor type (P3x00, for M11 P4100, 022 Motor.MotorType): OnIsVisible takes 2 as BLDC, and the axis
    ''' settings page groups 3 and 4 as stepper types.
    ''' </summary>
    Enum CmcMotorTypes
        SimpleSine = 1
        BLDCMotor = 2
        StepperMotor = 3
        PrecisionPositioner = 4
    End Enum

#Region "State machine BLDC"
    Enum SM_BLDC As Integer
        SM_IDLE = 0
        SM_START = 1
        SM_MOVE_START = 2
        SM_MOVE_SET = 3
        SM_MOVE_WAIT = 4
        SM_MOVE_STOP = 5
        SM_MOVE_TIMEOUT = 6
        SM_STOP = 7
    End Enum

    Private sm_state As SM_BLDC
    Private time As New Stopwatch
    Private errorFlag As Boolean ' True if an error occured
    Private cancelFlag As Boolean ' cancel flag true if the cancel button was pressed
    Private hall As Integer
    Private hall_last As Integer
    Private angle As Integer
    ''' <summary>
    ''' Six rows of five strings, in the column order Hall, Angle, AngleInit, Edge, State. Cells
    ''' stay Nothing until a run fills them.
    ''' </summary>
    Private data(5)() As String
    Private data_ix As Integer
#End Region

#Region "Constants & Definitions"
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_BLDC_COMMUTATION
    Const HALL_MASK As Integer = &H380000 ' Selects the 3 Hall bits 
    Const HALL_OFFSET As Integer = 19
    Const PWM_ENABLED_MASK As Integer = &H400 ' enables the PWM
    Const PWM_ENABLED_OFFSET As Integer = 10
    Const COLUMN_NAME_HALL As String = "Hall"
    Const COLUMN_NAME_ANGLE As String = "Angle"
    Const COLUMN_NAME_ANGLEINIT As String = "AngleInit"
    Const COLUMN_NAME_EDGE As String = "Edge"
    Const COLUMN_NAME_STATE As String = "State"

#End Region

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        data(0) = New String(0 To 4) {}
        data(1) = New String(0 To 4) {}
        data(2) = New String(0 To 4) {}
        data(3) = New String(0 To 4) {}
        data(4) = New String(0 To 4) {}
        data(5) = New String(0 To 4) {}

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        PrintValues()
    End Sub

    Protected Overrides Sub MotorSelected()
        Dim enabled As Boolean
        ' Only axes Eleven and Twelve with a BLDC motor type enable the page. Every other axis
        ' disables it and sets cancelFlag.
        If vAxis = CmcAxes.None Then
        ElseIf (vAxis >= CmcAxes.VX) And (vAxis <= CmcAxes.VR) Then
        ElseIf (vAxis = CmcAxes.VM11) Or (vAxis = CmcAxes.VM12) Then
            Select Case TalkCmc.Motors(vAxis).MotorType
                Case CmcMotorTypes.SimpleSine
                    ' not supported
                Case CmcMotorTypes.BLDCMotor
                    enabled = True
                Case CmcMotorTypes.StepperMotor
                    ' not supported
                Case CmcMotorTypes.PrecisionPositioner
                    ' not supported
            End Select
            ' Bit &H8000 of the count-direction word: dieses Bit besagt, dass eine BLDC/BrushlessMotor AVNT/AVNB/AV170SN/AV170MN an der MDS angeschlossen ist.
            ' 022's Axis reads that word only bit by bit (no accessor for bit 15); the check decided nothing here.
        End If
        If enabled Then
        Else
            cancelFlag = True
        End If
        ' set if the motor has a brushless board attached
        Me.Enabled = enabled
    End Sub

#Region "Overriden properties"
    ''' <summary>
    ''' Returns the value, if a motor selection is required for this wizzard
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property VisibleAxisType() As CmcAxisType
        Get
            Return CmcAxisType.Unknown
        End Get
    End Property
    ''' <summary>
    ''' Key used to unqiuly identfy a wizzard 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property
    ''' <summary>
    ''' The title is shown in the wizzard list on the left
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "BLDC commutation"
        End Get
    End Property

    ''' <summary>
    ''' Returns an array with all variables concidered for visibility
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' switch factor       -> P9571 P9572 set by the tunning wizzard
    ''' electro (cosinus)   -> P9560 P9561 set by the cosinus wizzard
    ''' reactive (no setp)  -> P9500 1 P9520 1 P9540 1 if electro and reactive are 0 its reactive
    ''' STO (no setup)      -> Not Supported
    ''' 
    ''' when selecting motor also the SLM bit of the Axis Control is of interest
    ''' </remarks>
    Public Overrides Function GetVisibleConditionVariableNames() As String()
        ' Controllers older than the Power PMAC request no variables, and OnIsVisible returns False for
        ' them.
        If TalkCmc.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.PPMAC Then
            Return New String() {"P4100", "P4200", "P1770", "P1020"}
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' called when the values for the visibility are received. 
    ''' They are queried using the OnShowdefault method Returns true if the wizzard is enabled
    ''' </summary>
    ''' <param name="variables"></param>
    ''' <returns>
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean
        Dim min_fw As String = "P1020"
        Dim version As String = "4"
        Dim enabled As Boolean
        If TalkCmc.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.PPMAC Then
            ' The values are strings. Comparing them with a number converts them, which throws if
            ' the text is not numeric.
            If variables.ContainsKey("P1770") AndAlso variables("P1770") > 0 Then
                If variables.ContainsKey("P4100") AndAlso variables("P4100") = 2 Then
                    enabled = True
                End If
                If variables.ContainsKey("P4200") AndAlso variables("P4200") = 2 Then
                    enabled = True
                End If
                If variables.ContainsKey(min_fw) Then
                    If Val(variables(min_fw)) >= Val(version) Then
                        ' The firmware check can only turn visibility off. If the key is missing,
                        ' the result is left unchanged.
                        enabled = enabled And True
                    Else
                        enabled = False
                    End If
                End If
            End If

        End If
        Return enabled
    End Function
#End Region

    ' main state machine method
    Public Overrides Sub OnDispatch_Thread()
        Select Case sm_state
            Case SM_BLDC.SM_IDLE
            Case SM_BLDC.SM_START
                ' set errorFkag to flase
                errorFlag = False
                ' set cancel flag to false
                cancelFlag = False
                ' initialize the data index to 0
                data_ix = 0
                ' Set the encoder resolution
                SetEncoderResolution(nudEncoderResolution.Value)
                ' calculate and set the AngleGain values
                If SetAngleGain(nudEncoderResolution.Value, nudPolePairs.Value) Then
                    ' set pwm's to cero (0)
                    SetPwm(0, 0)
                    ' enable PWM Generator
                    PWMEnabled = True
                    ' enable Hbridge
                    HBridgeEnabled = True
                    angle = 0
                    ' Starts at electrical 0. MOVE_START then holds this position for the whole
                    ' timeout.
                    SetPwmFromAngle(angle)
                    ' reset timer to measure the timeout
                    time.Reset()
                    time.Start()
                    sm_state = SM_BLDC.SM_MOVE_START
                Else
                    MsgBox("An error occurred when calculating the angle gain" & vbNewLine & _
                           "Make sure encoder resolution and pole pairs are valid values", MsgBoxStyle.Exclamation, source & "-" & Title)
                    sm_state = SM_BLDC.SM_STOP
                End If
            ' The Hall state is read on every pass, so hall_last holds the last reading before the
            ' first step.
            Case SM_BLDC.SM_MOVE_START
                ' Get the hall state
                hall_last = GetHall()
                ' check if the timeout expired
                If time.ElapsedMilliseconds > nudTimeout.Value Then
                    ' go to the next state
                    sm_state = SM_BLDC.SM_MOVE_SET
                End If
                ' check if the cancel flag is set
                If cancelFlag Then
                    ' go to the stop state
                    sm_state = SM_BLDC.SM_STOP
                End If

            Case SM_BLDC.SM_MOVE_SET
                ' Set the angle setpoint
                angle += 60
                ' Set the PWM
                SetPwmFromAngle(angle)
                ' reset timer to messure the timeout
                time.Reset()
                time.Start()
                sm_state = SM_BLDC.SM_MOVE_WAIT

            Case SM_BLDC.SM_MOVE_WAIT
                ' Get the hall state
                hall = GetHall()
                If hall <> hall_last Then
                    ' if the hall values are different go to the stop state
                    sm_state = SM_BLDC.SM_MOVE_STOP
                ElseIf time.ElapsedMilliseconds > nudTimeout.Value Then
                    ' if the timeout has occurred go to the timeout state
                    sm_state = SM_BLDC.SM_MOVE_TIMEOUT
                End If
                ' Checked after the transition, so a cancel overrides a Hall change or timeout in
                ' the same pass.
                If cancelFlag Then
                    ' go to the stop state
                    sm_state = SM_BLDC.SM_STOP
                End If
            Case SM_BLDC.SM_MOVE_STOP
                ' store the hall and angle values
                data(data_ix)(0) = hall_last
                ' Converts the electrical angle of the step before the Hall change into encoder
                ' counts: degrees × resolution / (pole pairs × 360). With 2000 counts, 4 pole
                ' pairs and angle = 120, this gives 60 × 2000 / 1440 = 83.33.
                data(data_ix)(1) = (CType(angle - 60, Decimal) * nudEncoderResolution.Value / (nudPolePairs.Value * 360)).ToString("f")
                ' Uses the midpoint between the last two setpoints. With the same numbers it gives
                ' 90 × 2000 / 1440 = 125.00.
                data(data_ix)(2) = (CType(angle - 30, Decimal) * nudEncoderResolution.Value / (nudPolePairs.Value * 360)).ToString("f")
                ' The edge is the set of Hall bits that changed in this step.
                data(data_ix)(3) = hall Xor hall_last
                data(data_ix)(4) = hall
                ' The new state becomes the reference for the next 60° step.
                hall_last = hall
                data_ix += 1
                ' go to the set state
                sm_state = SM_BLDC.SM_MOVE_SET
                ' if 5 rows were store then stop the test
                If data_ix > 5 Then
                    ' Errors while filling the table are reported, and SM_STOP is still reached and
                    ' the outputs are switched off.
                    Try
                        PrintValues()
                    Catch ex As Exception
                        MsgBox("An error occurred when filling the result table" & vbNewLine & _
                               "The values shown may be outdated" & vbNewLine & _
                               "Error message:" & vbNewLine & _
                               ex.Message, MsgBoxStyle.Exclamation, source & "-" & Title)
                    End Try
                    sm_state = SM_BLDC.SM_STOP
                End If
                If cancelFlag Then
                    ' go to the stop state
                    sm_state = SM_BLDC.SM_STOP
                End If
            Case SM_BLDC.SM_MOVE_TIMEOUT
                ' set PWMs to cero (0)
                SetPwm(0, 0)
                ' warn the user
                MsgBox("Timeout while waiting for hall state change" & vbNewLine & _
                       "The search move will be aborted", MsgBoxStyle.Exclamation, source & "-" & Title)
                ' go to the stop state
                sm_state = SM_BLDC.SM_STOP
            Case SM_BLDC.SM_STOP
                SetPwm(0, 0)
                ' disable PWM Generator
                PWMEnabled = False
                ' disable Hbridge
                HBridgeEnabled = False
                ' go to the idle state
                sm_state = SM_BLDC.SM_IDLE
                ' The text is reset before Checked is cleared. When the CheckedChanged handler
                ' runs, it then sees "Start" and leaves the button enabled.
                cbStart.Text = "Start"
                cbStart.Checked = False
                cbStart.Enabled = True
        End Select
    End Sub

    Private Function GetHall() As Integer
        Dim val As Integer
        Dim query As String
        ' Arithmetic binds tighter than &, so the axis number minus 28 forms the middle of the
        ' name. For example, an axis value of 31 gives "M342".
        query = "M" & vAxis - 28 & "42"
        val = TalkCmc.Controller.SendQueryInt(query)
        ' masking
        val = val And HALL_MASK
        val = val >> HALL_OFFSET
        Return val
    End Function
    Private Function SetAngle(ByVal angle As Integer) As Boolean
        Dim val As Integer
        Dim cmd As String
        ' Keeps the low 16 bits and then sets bit 16. A negative angle becomes its 16-bit two's
        ' complement.
        angle = angle And &HFFFF
        angle = angle Or (1 << 16)
        val = angle
        cmd = "M" & vAxis - 28 & "38"
        TalkCmc.Controller.SendAssignmentInt(cmd, val)
        Return True
    End Function
    Private Function SetAngleInit(ByVal angle As Integer) As Boolean
        Dim val As Integer
        Dim cmd As String
        angle = angle And &HFFFF
        val = angle
        cmd = "M" & vAxis - 28 & "39"
        TalkCmc.Controller.SendAssignmentInt(cmd, val)
        Return True
    End Function
    Private Function SetEncoderResolution(ByVal encoderResolution As Integer) As Boolean
        Dim val As Integer
        Dim cmd As String

        ' The controller takes the resolution minus one, so 2000 is sent as 1999.
        encoderResolution -= 1 ' substract 1 from the encoder resolution (see CX 7.65)
        val = encoderResolution
        cmd = "M" & vAxis - 28 & "40"
        TalkCmc.Controller.SendAssignmentInt(cmd, val)
        Return True
    End Function
    ''' <summary>
    ''' The result is used as a Boolean by its caller.
    ''' </summary>
    Private Function SetAngleGain(ByVal encoderResolution As Integer, ByVal polePairs As Integer) As Object
        Dim aux As Double
        Dim val As Integer
        Dim cmd As String
        ' The check must come before the division. The caller treats False as invalid input and
        ' stops.
        If polePairs = 0 Then
            Return False
        End If
        aux = encoderResolution / polePairs
        ' This happens when the encoder resolution is 0, which the input allows.
        If aux = 0 Then
            Return False
        Else
            ' The full scale is 2^23 per electrical revolution. With 2000 counts and 4 pole pairs,
            ' 8388608 / 500 = 16777.216, which is stored as 16777.
            val = 2 ^ 23 / aux
            cmd = "M" & vAxis - 28 & "41"
            TalkCmc.Controller.SendAssignmentInt(cmd, val)
            Return True
        End If
    End Function

    Private Function SetBLDCInit(ByVal edge As Integer, ByVal state As Integer, ByVal angleInit As Integer) As Boolean
        Dim angle As Integer
        Dim val As Integer
        Dim hall As Integer
        Dim int As Integer
        hall = GetHall()
        ' Takes the Angle of the row whose Hall value matches the rotor's current Hall state.
        ' Empty cells fail TryParse, so with no match the angle stays 0.
        For i As Integer = 0 To data.GetUpperBound(0)
            If Integer.TryParse(data(i)(0), int) AndAlso int = hall Then
                angle = data(i)(1)
                Exit For
            End If
        Next
        SetAngle(angle)
        SetAngleInit(angleInit)
        ' The edge goes into bits 16 and up, the state into bits 8 and up, and the start flag into
        ' bit 0.
        val = edge << 16
        val = val Or (state << 8)
        ' The register is written as 0 before the value with bit 0 set. This makes bit 0 go from 0
        ' to 1 between the two writes.
        TalkCmc.Controller.SendAssignmentInt("M" & vAxis - 28 & "42", 0)
        ' first set the initialization parameters and then start the localization
        val = val Or &H1
        TalkCmc.Controller.SendAssignmentInt("M" & vAxis - 28 & "42", val)
        Return True
    End Function
    Private Property PWMEnabled() As Boolean
        Get
            Dim res As Integer
            Dim read As Integer
            Dim cmd As String
            cmd = "M" & vAxis - 28 & "43"
            read = TalkCmc.Controller.SendQueryInt(cmd)
            res = read And PWM_ENABLED_MASK
            res = res >> PWM_ENABLED_OFFSET
            If res = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            Dim write As Integer
            Dim read As Integer
            Dim cmd As String
            cmd = "M" & vAxis - 28 & "43"
            ' Read-modify-write, so only the PWM enable bit changes and the other bits keep their
            ' values.
            read = TalkCmc.Controller.SendQueryInt(cmd)
            If value Then
                write = read Or PWM_ENABLED_MASK
                ' Enabling the PWM generator switches the axis off, and disabling it switches the
                ' axis back on.
                TalkCmc.Axes(pAxis).Enabled = False
            Else
                write = read And Not PWM_ENABLED_MASK
                TalkCmc.Axes(pAxis).Enabled = True
            End If
            TalkCmc.Controller.SendAssignmentInt(cmd, write)
        End Set
    End Property
    Private Property HBridgeEnabled() As Boolean
        Get
            Dim read As Integer
            Dim cmd As String
            ' This register and the PWM register in SetPwm are addressed with the axis number
            ' itself, without the offset of 28.
            cmd = "M" & vAxis & "14"
            read = TalkCmc.Controller.SendQueryInt(cmd)
            If read = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            Dim cmd As String
            cmd = "M" & vAxis & "14"
            If value Then
                TalkCmc.Controller.SendAssignmentInt(cmd, 1)
            Else
                TalkCmc.Controller.SendAssignmentInt(cmd, 0)
            End If
        End Set
    End Property
    Private Sub SetPwmFromAngle(ByVal angle As Integer)
        Dim pwm1, pwm2 As Integer
        Dim aux As Double
        aux = System.Math.PI * angle / 180
        ' Two phases 120° apart. At a 10 % duty cycle, angle 0 gives pwm1 = 10 and pwm2 = -5;
        ' angle 60 gives 5 and 5.
        pwm1 = System.Math.Cos(aux) * nudPwm.Value
        aux = System.Math.PI * (angle - 120) / 180
        pwm2 = System.Math.Cos(aux) * nudPwm.Value
        SetPwm(pwm1, pwm2)
    End Sub
    Private Sub SetPwm(ByVal a As Integer, ByVal b As Integer)
        Dim val As Integer
        Dim cmd As String
        ' for the PWM generator the Centipercentage (%) has to be converted to 
        ' magnitude(inc) where 400 Inc correspond to 100 % PWM
        b = b * 521 / 400
        ' Phase b goes into the high byte and phase a into the low byte of the same register.
        b = b And &HFF
        val = (b << 8)
        ' Scales by 521/400 and keeps one byte, so a negative value is sent as a two's-complement
        ' byte. For example, -5 becomes -6.5125, which rounds to -7, which is sent as 249. A value
        ' of 10 becomes 13.
        a = a * 521 / 400
        a = a And &HFF
        val = val Or a
        cmd = "M" & vAxis & "02"
        TalkCmc.Controller.SendAssignmentInt(cmd, val)
    End Sub
    Private Sub GetPWM(ByRef a As Integer, ByRef b As Integer)
        Dim val As Integer
        Dim cmd As String
        ' for the PWM generator the Centipercentage (%) has to be converted to 
        ' magnitude(inc) where 400 Inc correspond to 100 % PWM
        cmd = "M" & vAxis & "02"
        val = TalkCmc.Controller.SendQueryInt(cmd)
        a = val
        a = a And &HFF
        ' Reverses the scaling in SetPwm. Each byte is read as 0 to 255, with no sign.
        a = a * 400 / 521
        val = val >> 8
        b = val
        b = b And &HFF
        b = b * 400 / 521
    End Sub

    Private Sub cbStart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStart.CheckedChanged
        If cbStart.Checked Then
            cbStart.Text = "Abort"
            sm_state = SM_BLDC.SM_START
        Else
            ' The button stays disabled until SM_STOP has switched the outputs off. The state
            ' machine only sees cancelFlag on its next pass.
            If cbStart.Text = "Abort" Then
                cbStart.Enabled = False
            End If
            cancelFlag = True
        End If

    End Sub

    Private Sub PrintValues()
        ' These names must match the COLUMN_NAME_ constants that bSelect_Click reads.
        Dim rowVars As String = "Hall" & vbTab & "Angle" & vbTab & "AngleInit" & vbTab & "Edge" & vbTab & "State"
        dgvOut.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvOut.MultiSelect = False
        ' clear all existing Rows
        If dgvOut.DataSource IsNot Nothing Then
            CType(dgvOut.DataSource, DataTable).Rows.Clear()
        End If
        Dim data_table As DataTable
        Dim row() As String = Microsoft.VisualBasic.Split(rowVars, vbTab)
        data_table = New DataTable
        For Each var As String In row
            data_table.Columns.Add(var, GetType(String))
        Next
        ' attach DataTable As DataSource
        dgvOut.DataSource = data_table
        ' set the sort mode of each column to notsortable
        For Each Col As DataGridViewColumn In dgvOut.Columns
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        For i As Integer = 0 To data.GetUpperBound(0)
            CType(dgvOut.DataSource, DataTable).Rows.Add(data(i))
        Next

    End Sub

    ' selects a row in the table and writes the BLDC parameters
    Private Sub bSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bSelect.Click
        Dim angle As Double
        Dim angleInit As Double
        Dim edge As Integer
        Dim state As Integer
        Try
            ' get the selected row value
            For Each value As DataGridViewRow In dgvOut.SelectedRows
                ' get the hall (not used yet)
                Integer.Parse(value.Cells(COLUMN_NAME_HALL).Value)
                angle = Double.Parse(value.Cells(COLUMN_NAME_ANGLE).Value)
                angleInit = Double.Parse(value.Cells(COLUMN_NAME_ANGLEINIT).Value)
                edge = Double.Parse(value.Cells(COLUMN_NAME_EDGE).Value)
                state = Double.Parse(value.Cells(COLUMN_NAME_STATE).Value)
            Next
            ' send the values via CAN
            TalkCmc.Controller.SendAssignment("P" & vAxis & "58", angle)
            TalkCmc.Controller.SendAssignment("P" & vAxis & "59", angleInit)
            ' The state goes in bits 8 and up with the edge below it; state 3 and edge 1 give 769.
            ' This packing differs from the one in SetBLDCInit.
            TalkCmc.Controller.SendAssignment("P" & vAxis & "60", state << 8 Or edge)
            SetBLDCInit(edge, state, angleInit)
        Catch ex As Exception
            MsgBox("An error occurred parsing/sending the parameters" & vbNewLine & _
                   "make sure the values are in the correct format and there is communication to the controller" & vbNewLine & _
                   "Error message:" & vbNewLine & _
                   ex.Message, MsgBoxStyle.Exclamation, source & "-" & Title)
        End Try
    End Sub

End Class
