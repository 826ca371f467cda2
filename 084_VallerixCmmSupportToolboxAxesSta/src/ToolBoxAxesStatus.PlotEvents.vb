' Builds the plot definition for the axes-status toolbox from the data-gathering state events
' raised by tps. When the state becomes DEFINITION, the code makes sure the toolbox's own data
' item set exists and is selected. It then walks every motor and, for each one whose checkbox is
' ticked and which is valid, queries controller I-variables, registers gathered and derived
' sources, and adds plot items; otherwise it removes that motor's items by name. StateChanged
' enables the motor checkboxes only while gathering is Started. Both handlers marshal themselves
' onto the UI thread before touching controls.
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support
Imports Vallerix.Cmm.Driver.Devices

Partial Public Class ToolBoxAxesStatus
    Inherits Services.ServiceUI

    ''' <summary>GlassScale [μm]</summary>
    Private ip08 As Integer
    ''' <summary>RotScale [m.rev]</summary>
    Private ip09 As Integer
    ''' <summary>PMAC Scale [m.rev]</summary>
    Private ip60 As Integer

#Region "Events: Plot"
    ''' <summary>
    ''' Signature matches tps_StateChanging so the handler can re-dispatch itself through Invoke.
    ''' </summary>
    Private Delegate Sub tps_StateChangingDelegate(ByVal sender As Object, ByVal e As StateEventArgs)

    ''' <summary>
    ''' Only the DEFINITION state does any work; every other state passes straight through.
    ''' </summary>
    Private Sub tps_StateChanging(ByVal sender As Object, ByVal e As StateEventArgs) Handles tps.StateChanging

#If DEBUG Then
#Else
        ' Release builds wrap the body in Try, while DEBUG builds run it unguarded.
        Try
#End If

        'adjust datagathering sources
        If Me.InvokeRequired Then
            'dispatch
            Me.Invoke(_tps_StateChangingDelegate, New Object() {sender, e})
            ' Invoke blocks until the UI thread has run the handler, so the raiser of
            ' StateChanging waits for the definition to finish. Exiting here stops the body from
            ' also running on the calling thread.
            Exit Sub
        End If

        If e.State = DataGatheringStates.DEFINITION Then

            '[1] create a new dataitemset (tdis) if it does not yet exist
            If DataItemSet.Exists(dis_name) Then
                'select the Tool ItemSet if already present
                TalkDG.DataItemSetSelectedName = dis_name
            Else
                'create a new ItemSet anfd select it
                DataItemSet.Create(dis_name, PlotTypes.FIXED_TIME)
                ' Selecting by name right after creating the set lets the check below find it as
                ' the selected set.
                TalkDG.DataItemSetSelectedName = dis_name
            End If

            '[2] check if the selected DataItemSet (dis) is the dis_name associated to this toolbox 
            Dim dis As DataItemSet = TalkDG.DataItemSetSelected
            ' Nothing is added or removed unless the selected set is this toolbox's own set; a
            ' null selection or a set with another name is left untouched.
            If dis IsNot Nothing AndAlso dis.Name = dis_name Then
                'this is our dataitemset (sarted, opend,...)

                Dim asu As String = Nothing 'axis scale unit
                ' ip starts at 0 and grows by 9 for each checked motor, so each motor's nine items
                ' get their own third-argument range.
                Dim ip As Integer : Dim ndis As Boolean = False
                Dim check As CheckBox = Nothing
                ' Set from each motor's ScaleRes and divided below by ip08 * 32 to turn raw counts
                ' into the axis unit.
                Dim resolution As Double 'actual axis resolution
                Dim motor_index As Integer

                ' Motors are visited in the order of the dictionary's values, and the ip offsets
                ' follow that order.
                For Each motor As Driver.Devices.Motor In CType(TalkCmc.Motors, Dictionary(Of CmcMotors, Driver.Devices.Motor)).Values
                    'loop all motors

                    'Commanded Position Encoder, Actual Position Encoder, Position Error [Encoder Count]
                    Dim cos As String = "Commanded Position Encoder"
                    Dim aos As String = "Actual Position Encoder"
                    Dim cvs As String = "Commanded Velocity Encoder"
                    Dim avs As String = "Actual Velocity Encoder"
                    Dim cacs As String = "Commanded Acceleration Encoder"
                    Dim aacs As String = "Actual Acceleration Encoder"
                    Dim poes As String = "Error Position Encoder"
                    Dim voes As String = "Error Velocity Encoder"
                    Dim acoes As String = "Error Acceleration Encoder"
                    Dim cc As String = "Commanded Current"
                    Dim ac As String = "Actual Current"
                    Dim acA As String = "Actual Current A"
                    Dim acB As String = "Actual Current B"

                    'resolution initially Encoder count
                    resolution = motor.ScaleRes

                    ' Reset for every motor, so a motor number with no case below keeps check as
                    ' Nothing and is skipped entirely.
                    check = Nothing
                    Select Case motor.Number
                        Case CmcMotors.X
                            asu = "mm"
                            check = LabelApXn
                        Case CmcMotors.Y
                            asu = "mm"
                            check = LabelApYn
                        Case CmcMotors.Z
                            asu = "mm"
                            check = LabelApZn
                        Case CmcMotors.R
                            ' The R axis is labelled in revolutions only when the rotary option is
                            ' enabled, otherwise in millimetres.
                            If TalkCmc.Options.Rotary.RotEnable Then
                                asu = "rev"
                            Else
                                asu = "mm"
                            End If
                            check = LabelApRn
                        Case CmcMotors.D
                            asu = "deg"
                            check = LabelApDn
                        Case CmcMotors.E
                            asu = "deg"
                            check = LabelApEn
                        ' W and A reuse the D and E checkboxes, so one checkbox drives two motors.
                        Case CmcMotors.W
                            asu = "deg"
                            check = LabelApDn
                        Case CmcMotors.A
                            asu = "deg"
                            check = LabelApEn
                        Case CmcMotors.M11
                            asu = "rev"
                            check = LabelApM11n
                        Case CmcMotors.M12
                            asu = "rev"
                            check = LabelApM12n
                    End Select

                    'datagathering source name prefix
                    motor_index = Val(motor.Number)
                    ' The number is padded to two digits, so motor 3 gives "M03." and motor 11
                    ' gives "M11.". Removal below finds items by these same names, so both
                    ' branches must build them identically.
                    Dim axis As String = "M" + motor_index.ToString("00") + "."
                    cos = axis + cos
                    aos = axis + aos
                    cvs = axis + cvs
                    avs = axis + avs
                    cacs = axis + cacs
                    aacs = axis + aacs
                    poes = axis + poes
                    voes = axis + voes
                    acoes = axis + acoes
                    cc = axis + cc
                    ac = axis + ac
                    acA = axis + acA
                    acB = axis + acB

                    If check IsNot Nothing Then
                        ' And evaluates both operands. The motor must be valid and its checkbox
                        ' ticked, otherwise the else branch removes its items.
                        If motor.IsValid And check.Checked Then

                            ' - get GlassScale/8 - RotScale/9 - PMacScale/60
                            ndis = True
                            ' The query is built from the motor number, so motor 3 asks for "I308"
                            ' and motor 11 for "I1108". The replies go into the shared fields and
                            ' are overwritten by each checked motor in turn.
                            ip08 = TalkCmc.Controller.SendQuery("I" & motor_index & "08")
                            ip09 = TalkCmc.Controller.SendQuery("I" & motor_index & "09")

                            ip60 = TalkCmc.Controller.SendQuery("I" & motor_index & "60")

                            ' - Commanded Position (offset for sl_asy)
                            dis.AddDataGatheringSource(cos, TalkCmc.Controller.MemoryMap.MotorRegisters.Present_desired_position(motor_index), resolution / (ip08 * 32), "Position [" + asu + "]", "Time [ms]")

                            ' - Actual Motor Position
                            dis.AddDataGatheringSource(aos, TalkCmc.Controller.MemoryMap.MotorRegisters.Present_actual_position(motor_index), resolution / (ip08 * 32), "Position [" + asu + "]", "Time [ms]")

                            ' - Position error
                            dis.AddDataGatheringSource(poes, TalkCmc.Controller.MemoryMap.MotorRegisters.Following_error(motor_index), resolution / (ip08 * 32), "PE [" + asu + "]", "Time [ms]")

                            ' - velocity
                            dis.AddDataMathSource(cvs, DataMathOperations.Differentiation, cos, Nothing, 0, 1000, "Velocity [" + asu + "/s]", "Time [ms]", False)
                            ' The math sources name their inputs by source name, so each must be
                            ' added after the sources it refers to. For example, voes needs cvs
                            ' and avs, and the acceleration sources need the velocity ones.
                            dis.AddDataMathSource(avs, DataMathOperations.Differentiation, aos, Nothing, 0, 1000, "Velocity [" + asu + "/s]", "Time [ms]", False)

                            ' Velocity error is commanded minus actual velocity, with the 1
                            ' argument where the differentiations pass 1000.
                            dis.AddDataMathSource(voes, DataMathOperations.Subtraction, cvs, avs, 0, 1, "VE [" + asu + "/s]", "Time [ms]", False)

                            ' - Acceleration Generate Data Math Source
                            dis.AddDataMathSource(cacs, DataMathOperations.Differentiation, cvs, Nothing, 0, 1000, "Acceleration [" + asu + "/s^2]", "Time [ms]", False)
                            ' Acceleration is a second differentiation of the velocity sources,
                            ' using the same 1000 argument that matches the per-second labels
                            ' against a millisecond time axis.
                            dis.AddDataMathSource(aacs, DataMathOperations.Differentiation, avs, Nothing, 0, 1000, "Acceleration [" + asu + "/s^2]", "Time [ms]", False)
                            dis.AddDataMathSource(acoes, DataMathOperations.Subtraction, cacs, aacs, 0, 1, "AE [" + asu + "/s^2]", "Time [ms]", False)

                            ' - DataGridView1 rows.AddItem
                            DataItemSet.AddItem(dis_name, cos, 1 + ip, 1, 0, Color.Empty)
                            DataItemSet.AddItem(dis_name, aos, 2 + ip, 1, 0, Color.Empty)
                            DataItemSet.AddItem(dis_name, poes, 3 + ip, 1, 0, Color.Empty)

                            DataItemSet.AddItem(dis_name, cvs, 4 + ip, 0, 0, Color.Empty)
                            DataItemSet.AddItem(dis_name, avs, 5 + ip, 0, 0, Color.Empty)
                            DataItemSet.AddItem(dis_name, voes, 6 + ip, 0, 0, Color.Empty)

                            DataItemSet.AddItem(dis_name, cacs, 7 + ip, 0, 0, Color.Empty)
                            DataItemSet.AddItem(dis_name, aacs, 8 + ip, 0, 0, Color.Empty)
                            DataItemSet.AddItem(dis_name, acoes, 9 + ip, 0, 0, Color.Empty)
                            ip += 9

                            ' Current sources are added only when SoftwareVersion is 30 or more.
                            ' Below that, each checked motor contributes just its nine position,
                            ' velocity and acceleration items.
                            If TalkCmc.SoftwareVersion >= 30 Then
                                'Current Commanded? (3.0326) [V60] (H3F Power) check_special(x)
                                'Current Measured (3.0326) [V60] (H39 Power) check_special(x)

                                If (motor.Number <> 11 And motor.Number <> 12) Then
                                    'pmac power
                                    motor_index = Val(motor.Number) + 20 'H5B 91
                                    ' motor_index is reassigned to the motor number plus 20, so
                                    ' motor 3 uses 23. This happens after the I-variable queries,
                                    ' so those still used the plain number.
                                    Dim pma As MemoryPmacAddress = TalkCmc.Controller.MemoryMap.MotorRegisters.Commanded_quadrature_current(motor_index)
                                    ' The register address is rebuilt with the same type and
                                    ' address but with the extra arguments 8, 16 and True, and
                                    ' scaled by a fixed constant.
                                    dis.AddDataGatheringSource(cc, New MemoryPmacAddress(pma.AddressType, pma.Address, 8, 16, True), 0.0006103702, "Current [A]", "Time [ms]")

                                    pma = TalkCmc.Controller.MemoryMap.MotorRegisters.Actual_quadrature_current(motor_index)
                                    dis.AddDataGatheringSource(ac, New MemoryPmacAddress(pma.AddressType, pma.Address, 8, 16, True), 0.0006103702, "Current [A]", "Time [ms]")

                                    ' These third arguments are fixed at 12 and 13 rather than
                                    ' offset by ip, and the colours set commanded and actual
                                    ' current apart.
                                    DataItemSet.AddItem(dis_name, cc, 12, 0, 0, Color.LightBlue)
                                    DataItemSet.AddItem(dis_name, ac, 13, 0, 0, Color.YellowGreen)
                                Else

                                    'non-pmac power
                                    If motor.Number = 11 Then
                                        'M11n EncirclePwmB Channel 0 VA
                                        Dim pma As New MemoryPmacAddress(PmacAddressTypes.X, &H78283)
                                        ' Motor 11 reads fixed addresses. The commanded value is
                                        ' wrapped with 8, 16, True, while the two actual channels
                                        ' A and B use 0, 16, True; all three share one scale
                                        ' constant.
                                        dis.AddDataGatheringSource(cc, New MemoryPmacAddress(pma.AddressType, pma.Address, 8, 16, True), 0.00012631525, "Current [A]", "Time [ms]")

                                        pma = New MemoryPmacAddress(PmacAddressTypes.Y, &H61012)
                                        dis.AddDataGatheringSource(acA, New MemoryPmacAddress(pma.AddressType, pma.Address, 0, 16, True), 0.00012631525, "Current [A]", "Time [ms]")

                                        pma = New MemoryPmacAddress(PmacAddressTypes.X, &H78293)
                                        dis.AddDataGatheringSource(acB, New MemoryPmacAddress(pma.AddressType, pma.Address, 0, 16, True), 0.00012631525, "Current [A]", "Time [ms]")
                                    Else
                                        'M12n EncirclePwmA Channel 1 VA
                                        Dim pma As New MemoryPmacAddress(PmacAddressTypes.X, &H78287)  'ch1 VA
                                        ' Motor 12 follows the same layout as motor 11, with its
                                        ' own addresses and its own scale constant.
                                        dis.AddDataGatheringSource(cc, New MemoryPmacAddress(pma.AddressType, pma.Address, 8, 16, True), 0.00012631046, "Current [A]", "Time [ms]")

                                        pma = New MemoryPmacAddress(PmacAddressTypes.Y, &H6101E)
                                        dis.AddDataGatheringSource(acA, New MemoryPmacAddress(pma.AddressType, pma.Address, 0, 16, True), 0.00012631046, "Current [A]", "Time [ms]")

                                        pma = New MemoryPmacAddress(PmacAddressTypes.X, &H7828F)
                                        dis.AddDataGatheringSource(acB, New MemoryPmacAddress(pma.AddressType, pma.Address, 0, 16, True), 0.00012631046, "Current [A]", "Time [ms]")
                                    End If

                                    ' acA and acB are both given 13.
                                    DataItemSet.AddItem(dis_name, cc, 12, 0, 0, Color.LightBlue)
                                    DataItemSet.AddItem(dis_name, acA, 13, 0, 0, Color.YellowGreen)
                                    DataItemSet.AddItem(dis_name, acB, 13, 0, 0, Color.YellowGreen)
                                End If

                            End If

                        Else
                            ' - DataGridView1 rows.RemoveItem
                            DataItemSet.RemoveItem(dis_name, cos)
                            DataItemSet.RemoveItem(dis_name, aos)
                            DataItemSet.RemoveItem(dis_name, poes)
                            DataItemSet.RemoveItem(dis_name, cvs)
                            DataItemSet.RemoveItem(dis_name, avs)
                            DataItemSet.RemoveItem(dis_name, voes)
                            DataItemSet.RemoveItem(dis_name, cacs)
                            DataItemSet.RemoveItem(dis_name, aacs)
                            DataItemSet.RemoveItem(dis_name, acoes)

                            DataItemSet.RemoveItem(dis_name, cc)
                            DataItemSet.RemoveItem(dis_name, ac)
                            DataItemSet.RemoveItem(dis_name, acA)
                            DataItemSet.RemoveItem(dis_name, acB)
                        End If

                    End If
                Next

                'actual samples can be modified anytime
                dis.Samples = CInt(ServiceSettings.Default.PlotSamples)

            End If

        End If

#If DEBUG Then
#Else
        Catch ex As System.Exception
            ' In release builds any exception is thrown on to whoever raised the event.
            Throw ex
        Finally
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Signature matches tps_StateChanged for the asynchronous re-dispatch below.
    ''' </summary>
    Private Delegate Sub tps_StateChangedDelegate(ByVal sender As Object, ByVal e As StateEventArgs)
    Private Sub tps_StateChanged(ByVal sender As Object, ByVal e As StateEventArgs) Handles tps.StateChanged
        ' BeginInvoke queues the call and returns at once, so unlike StateChanging the raiser does
        ' not wait for the checkboxes to update.
        If InvokeRequired Then
            ' We're not in the UI thread, so we need to call BeginInvoke
            BeginInvoke(_tps_StateChangedDelegate, New Object() {sender, e})
        Else
            ' The eight motor checkboxes are enabled only in the Started state; any other state
            ' disables all of them.
            If (e.State = DataGatheringStates.Started) Then
                LabelApM12n.Enabled = True
                LabelApM11n.Enabled = True
                LabelApDn.Enabled = True
                LabelApEn.Enabled = True
                LabelApRn.Enabled = True
                LabelApXn.Enabled = True
                LabelApYn.Enabled = True
                LabelApZn.Enabled = True
            Else
                LabelApM12n.Enabled = False
                LabelApM11n.Enabled = False
                LabelApDn.Enabled = False
                LabelApEn.Enabled = False
                LabelApRn.Enabled = False
                LabelApXn.Enabled = False
                LabelApYn.Enabled = False
                LabelApZn.Enabled = False
            End If
        End If
    End Sub
#End Region

End Class
