''' <summary>
''' Turns user variable names and per-motor register names into controller addresses for the CPU
''' generation the controller reports. CpuType is read again on every lookup and never cached here,
''' so a change to it after construction takes effect on the next call.
''' </summary>
Public Class MemoryMap

    ''' <summary>
    ''' The map sends all address queries through this controller: every lookup on the newer model,
    ''' and the "-&gt;" query for M variables on the fixed maps.
    ''' </summary>
    Private _controller As Controller

    ''' <summary>
    ''' ByRef would only let this constructor reassign the caller's variable, which it never does;
    ''' the field holds the same controller object either way.
    ''' </summary>
    Sub New(ByRef controller As Controller)
        _controller = controller
        ' All three tables are built here whatever the CpuType, so a later change of generation
        ' needs no new map.
        Pmac1MotorRegisters = New Pmac1.MotorRegisters()
        PmacTurboMotorRegisters = New PmacTurbo.MotorRegisters()
        PmacPowerMotorRegisters = New PmacPower.MotorRegisters()
    End Sub

    ''' <summary>
    ''' Set once in the constructor and never reassigned; MotorRegisters hands out these same
    ''' instances on every call.
    ''' </summary>
    Private Pmac1MotorRegisters As Pmac1.MotorRegisters
    Private PmacTurboMotorRegisters As PmacTurbo.MotorRegisters
    Private PmacPowerMotorRegisters As PmacPower.MotorRegisters

    ''' <summary>
    ''' Picks the register table for the current CpuType. The PPMAC test has to stay first: the rest
    ''' of the split is purely numeric, so if PPMAC's value is above 2 it would otherwise land in
    ''' the turbo branch.
    ''' </summary>
    Public ReadOnly Property MotorRegisters As IMotorRegisters
        Get
            If _controller.CpuType = PmacTypes.PPMAC Then
                Return PmacPowerMotorRegisters
            ElseIf _controller.CpuType > PmacTypes.PMACUL Then
                Return PmacTurboMotorRegisters
            Else
                ' Every CpuType of 2 or lower ends up here, zero and negative values included.
                Return Pmac1MotorRegisters
            End If
        End Get
    End Property

    ''' <summary>
    ''' Default member, so callers can write map("P100"). Names match case-insensitively. A name
    ''' that fits no rule gives a default MemoryPmacAddress rather than an exception; exceptions
    ''' come from a Nothing name or from a controller reply that cannot be parsed.
    ''' </summary>
    Default Public ReadOnly Property Variable_DefAddress(ByVal variable As String) As MemoryPmacAddress
        Get
            ' Only PPMAC is singled out here. Every other CPU goes to the fixed-map parser, whose
            ' helpers then choose turbo or older bases with the same "> 2" test used by
            ' MotorRegisters.
            If _controller.CpuType = PmacTypes.PPMAC Then
                Return Variable_DefAddress_Ppmac(variable)
            Else
                Return Variable_DefAddress_Pmac(variable)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Lookup for the two fixed memory maps. It accepts only one letter, P, M or Q, followed by
    ''' digits, 2 to 5 characters in all, so numbers 0 to 9999. Any other name returns a default
    ''' address and the controller is not contacted. Example: "q12" becomes "Q12", and on a turbo
    ''' CPU that is L:32768 + 12 = 32780.
    ''' </summary>
    Private ReadOnly Property Variable_DefAddress_Pmac(ByVal variable As String) As MemoryPmacAddress
        Get
            ' Returned unchanged when the name fails the checks below.
            Dim adr As New MemoryPmacAddress

            ' Uppercasing makes "p1" and "P1" the same name. A Nothing name throws here, before
            ' any check runs.
            Dim x As String = variable.ToUpper

            ' A one-character name such as "P" has no number to parse, so it skips everything and
            ' returns the default address.
            If x.Length >= 2 Then
                Dim ok As Boolean = True
                Dim numberReached As Boolean = False
                ' Five characters is the cap: one letter plus at most four digits. "P10000" is
                ' rejected, not truncated.
                If x.Length <= 5 Then
                    For Each chr As Char In x.ToCharArray
                        ' The first character sets numberReached, so this branch sees every
                        ' character after the letter. A non-digit clears ok but the loop keeps
                        ' going; the outcome is the same as stopping.
                        If numberReached Then
                            If Not Char.IsNumber(chr) Then
                                ok = False
                            End If
                        Else
                            ' The empty Then branch is deliberate: an allowed letter just moves
                            ' the scan on to the digits. Any other first letter ends the scan at
                            ' once.
                            If chr = "P" Or chr = "M" Or chr = "Q" Then
                            Else
                                ok = False
                                Exit For
                            End If
                            numberReached = True
                        End If
                    Next
                Else
                    ' Over-long names are rejected whole.
                    ok = False
                End If

                ' The letter was already checked, so exactly one of the three branches below runs
                ' when ok is True.
                If ok Then
                    If x.StartsWith("P") Then
                        x = x.Remove(0, 1)
                        ' Integer.Parse gets the digits only, so leading zeros drop out: "P007"
                        ' and "P7" give the same address.
                        adr = P_Variable_DefAddress(Integer.Parse(x))
                    ElseIf x.StartsWith("Q") Then
                        x = x.Remove(0, 1)
                        ' Example: "Q0005" resolves as Q_Variable_DefAddress(5).
                        adr = Q_Variable_DefAddress(Integer.Parse(x))
                    ElseIf x.StartsWith("M") Then
                        ' The query uses the full name, e.g. "M100->", so it has to be built
                        ' before the letter is stripped on the next line.
                        Dim reply_me As String = _controller.Send(x & "->")
                        x = x.Remove(0, 1)
                        ' Only a reply starting with "*" falls back to the address computed from
                        ' the number. Any other reply is handed to MemoryPmacAddress.FromString,
                        ' so for those names the fixed M table is never used.
                        If reply_me.StartsWith("*") Then
                            adr = M_Variable_DefAddress(Integer.Parse(x))
                        Else
                            adr = MemoryPmacAddress.FromString(reply_me)
                        End If
                    End If
                End If
            End If

            Return adr
        End Get
    End Property

    ''' <summary>
    ''' P variables on the fixed maps: one L word per number, counted up from a base that depends on
    ''' the generation. Example P100: turbo 24576 + 100 = 24676, older map 4096 + 100 = 4196.
    ''' </summary>
    Private ReadOnly Property P_Variable_DefAddress(ByVal number As Integer) As MemoryPmacAddress
        Get
            Dim adr As New MemoryPmacAddress

            adr.AddressType = PmacAddressTypes.L
            ' Only reached for non-PPMAC CPUs; the boundary must match the split in
            ' MotorRegisters.
            If (_controller.CpuType > PmacTypes.PMACUL) Then
                adr.Address = 24576 + number
            Else
                adr.Address = 4096 + number
            End If

            Return adr
        End Get
    End Property

    ''' <summary>
    ''' Used for an M variable only when the controller's "-&gt;" reply starts with "*". The result
    ''' is a signed 24-bit Y word. Example M10: turbo 16384 + 10 = 16394, older map 48128 + 10 =
    ''' 48138.
    ''' </summary>
    Private ReadOnly Property M_Variable_DefAddress(ByVal number As Integer) As MemoryPmacAddress
        Get
            Dim adr As New MemoryPmacAddress

            adr.AddressType = PmacAddressTypes.Y
            If (_controller.CpuType > PmacTypes.PMACUL) Then
                adr.Address = 16384 + number
            Else
                adr.Address = 48128 + number
            End If
            ' CountBits and Signed are set only for M addresses; P and Q addresses keep whatever
            ' MemoryPmacAddress sets by default.
            adr.CountBits = 24
            adr.Signed = True

            Return adr
        End Get
    End Property

    ''' <summary>
    ''' Q variables as L words. No coordinate system enters the formula, so each Q number maps to
    ''' one fixed word. Example Q5: turbo &amp;H8000 + 5 = 32773, older map 5120 + 5 = 5125.
    ''' </summary>
    Private ReadOnly Property Q_Variable_DefAddress(ByVal number As Integer) As MemoryPmacAddress
        Get
            Dim adr As New MemoryPmacAddress

            adr.AddressType = PmacAddressTypes.L
            If (_controller.CpuType > PmacTypes.PMACUL) Then
                ' &H8000 is 32768; the other bases in this class are written in decimal.
                adr.Address = &H8000 + number
            Else
                adr.Address = 5120 + number
            End If

            Return adr
        End Get
    End Property

    ''' <summary>
    ''' Lookup for the newer model. Nothing is computed here: every name becomes a query ending in
    ''' ".a", and the controller's reply is the address. The 2-to-5 character P/M/Q rule is the same
    ''' as in the fixed-map parser. Names that fail it are not dropped; they are sent to the
    ''' controller as written, with ".a" added.
    ''' </summary>
    Private ReadOnly Property Variable_DefAddress_Ppmac(ByVal variable As String) As MemoryPmacAddress
        Get
            ' Returned as-is only for names shorter than 2 characters; every longer name causes at
            ' least one query.
            Dim adr As New MemoryPmacAddress()

            ' This uppercased copy is used for the P/M/Q test and to build the P, Q and M queries.
            ' The free-form branch sends the caller's original text instead.
            Dim x As String = variable.ToUpper

            ' Names of 0 or 1 characters return the default address without any query.
            If x.Length >= 2 Then
                Dim ok As Boolean = True
                Dim numberReached As Boolean = False
                If x.Length <= 5 Then
                    For Each chr As Char In x.ToCharArray
                        If numberReached Then
                            If Not Char.IsNumber(chr) Then
                                ok = False
                            End If
                        Else
                            If chr = "P" Or chr = "M" Or chr = "Q" Then
                            Else
                                ok = False
                                Exit For
                            End If
                            numberReached = True
                        End If
                    Next
                Else
                    ' Unlike the fixed-map parser, an over-long name is not discarded. It falls
                    ' through to the free-form query below, so "P10000" is sent as "P10000.a".
                    ok = False
                End If

                If ok Then
                    If x.StartsWith("P") Then
                        x = x.Remove(0, 1)
                        ' Int32.Parse normalises the number, so "P0100" is sent as "Sys.P[100].a".
                        ' The query text stays in Variable next to the resolved address.
                        adr.Variable = "Sys.P[" & Int32.Parse(x) & "].a"
                        ' From here on x holds the controller's reply, not the name.
                        x = _controller.Send(adr.Variable)
                        ' The controller may answer in hex with a "$" prefix or in plain decimal.
                        ' Example: "$1A0" gives 416, and "416" also gives 416. Any other reply
                        ' makes one of the two parses throw.
                        If x.StartsWith("$") Then
                            ' Every "$" is removed, not only the first, and surrounding spaces are
                            ' trimmed before the base-16 conversion. A hex value wider than 32
                            ' bits throws OverflowException.
                            adr.Address = Convert.ToUInt32(x.Replace("$", "").Trim, 16)
                        Else
                            ' Int32.Parse accepts a sign and surrounding spaces, but no other text
                            ' in the reply.
                            adr.Address = Int32.Parse(x)
                        End If
                        ' P and Q resolve to f64 addresses; M and free-form names resolve to var.
                        adr.AddressType = PmacAddressTypes.f64

                    ElseIf x.StartsWith("Q") Then
                        x = x.Remove(0, 1)
                        ' Q variables are always looked up in coordinate system 1; this property
                        ' has no way to ask for another system.
                        adr.Variable = "Coord[1].Q[" & Int32.Parse(x) & "].a"
                        x = _controller.Send(adr.Variable)
                        If x.StartsWith("$") Then
                            adr.Address = Convert.ToUInt32(x.Replace("$", "").Trim, 16)
                        Else
                            adr.Address = Int32.Parse(x)
                        End If
                        adr.AddressType = PmacAddressTypes.f64

                    ElseIf x.StartsWith("M") Then
                        Dim reply_me As String = _controller.Send(x & "->")
                        x = x.Remove(0, 1)
                        ' Example: "M20" is resolved through "Sys.M[20].a".
                        adr.Variable = "Sys.M[" & Int32.Parse(x) & "].a"
                        x = _controller.Send(adr.Variable)
                        ' Same reply rules as for P: a "$" prefix means hex, anything else must be
                        ' decimal.
                        If x.StartsWith("$") Then
                            adr.Address = Convert.ToUInt32(x.Replace("$", "").Trim, 16)
                        Else
                            adr.Address = Int32.Parse(x)
                        End If
                        adr.AddressType = PmacAddressTypes.var
                    End If
                Else
                    ' The ".a" test is case-sensitive and runs on the text as passed in, not on
                    ' the uppercased copy, so the query keeps the caller's spelling. Example:
                    ' "Motor[1].ActPos" is sent as "Motor[1].ActPos.a".
                    If Not variable.EndsWith(".a") Then
                        variable &= ".a"
                    End If
                    ' Variable records the name exactly as sent, including any ".a" added above.
                    adr.Variable = variable
                    ' Reached by every name of 2 characters or more that is not a short P/M/Q
                    ' name, including P/M/Q names longer than 5 characters.
                    x = _controller.Send(adr.Variable)
                    If x.StartsWith("$") Then
                        adr.Address = Convert.ToUInt32(x.Replace("$", "").Trim, 16)
                    Else
                        adr.Address = Int32.Parse(x)
                    End If
                    ' Typed var, as for M variables; the reply is parsed with the same "$"/decimal
                    ' rule.
                    adr.AddressType = PmacAddressTypes.var
                End If
            End If

            Return adr
        End Get
    End Property

    ''' <summary>
    ''' Register table for the older fixed memory map. Each motor has a 60-word block running from
    ''' offset 32 to 91, and every entry is offset + (motor - 1) * 60, with motors counted from 1.
    ''' Example: desired position is D:40 for motor 1 and D:40 + 120 = 160 for motor 3.
    ''' </summary>
    Public Class Pmac1

        ''' <summary>
        ''' Most interface members are Private, so they can be reached only through an
        ''' IMotorRegisters reference, which is what MemoryMap.MotorRegisters returns. The
        ''' H-prefixed extras are Public and can be reached only on the concrete class.
        ''' </summary>
        Public Class MotorRegisters
            Implements IMotorRegisters

            ''' <summary>
            ''' Offset 32 is the first word of the block: D:32 for motor 1 and D:92 for motor 2.
            ''' </summary>
            Private ReadOnly Property Time_left_in_move(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Time_left_in_move
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 32 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:32+(m12-1)*60			desired jerk residual </summary>
            Private ReadOnly Property Present_desired_jerk_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_jerk_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 33 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:33+(m12-1)*60			desired jerk </summary>
            Private ReadOnly Property Present_desired_jerk(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_jerk
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 34 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:34+(m12-1)*60			desired acceleration residual </summary>
            Private ReadOnly Property Present_desired_acceleration_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_acceleration_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 35 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:35+(m12-1)*60			desired acceleration </summary>
            Private ReadOnly Property Present_desired_acceleration(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_acceleration
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 36 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:36+(m12-1)*60			desired velocity residual </summary>
            Private ReadOnly Property Present_desired_velocity_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_velocity_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 37 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:37+(m12-1)*60			desired velocity </summary>
            Private ReadOnly Property Present_desired_velocity(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_velocity
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 38 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:38+(m12-1)*60			desired position residual </summary>
            Private ReadOnly Property Present_desired_position_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_position_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 39 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										 								D:39+(m12-1)*60			desired position </summary>
            Private ReadOnly Property Present_desired_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 40 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:40+(m12-1)*60			Y:40+(m12-1)*60 		position feedback pointer </summary>
            Private ReadOnly Property Position_feedback_pointer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Position_feedback_pointer
                Get
                    ' Entries at the same offset but with different letters are separate
                    ' registers, told apart only by AddressType. Here X:41 is the feedback
                    ' pointer, while Y:41 in the next member is the scaling factor.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 41 + (motor - 1) * 60)
                End Get
            End Property

            '''<summary> X:40+(m12-1)*60			Y:40+(m12-1)*60 		position scaling factor </summary>
            Private ReadOnly Property Position_scaling_factor(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Position_scaling_factor
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 41 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:41+(m12-1)*60			Y:41+(m12-1)*60			master handwheel register pointer </summary>
            Private ReadOnly Property Master_handwheel_register_pointer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Master_handwheel_register_pointer
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 42 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:41+(m12-1)*60			previous actual source position value </summary>
            Private ReadOnly Property Previous_actual_source_position_value(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_actual_source_position_value
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 42 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:42+(m12-1)*60			Y:42+(m12-1)*60			present actual position </summary>
            Private ReadOnly Property Present_actual_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_actual_position
                Get
                    ' Example: motor 4 present actual position is D:43 + 180 = 223.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 43 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:42+(m12-1)*60			master handwheel scale factor </summary>
            Private ReadOnly Property Master_handwheel_scale_factor(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Master_handwheel_scale_factor
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 44 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:42+(m12-1)*60			previous master handwheel source position </summary>
            Private ReadOnly Property Previous_master_handwheel_source_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_master_handwheel_source_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 44 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:43+(m12-1)*60			Y:43+(m12-1)*60			present master handwheel position </summary>
            Private ReadOnly Property Present_master_handwheel_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_master_handwheel_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 45 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:44+(m12-1)*60			Y:44+(m12-1)*60			feedpot time base pointer </summary>
            Private ReadOnly Property Feedpot_time_base_pointer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Feedpot_time_base_pointer
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 46 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:44+(m12-1)*60			servo extension timer </summary>
            Private ReadOnly Property Servo_extension_timer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Servo_extension_timer
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 46 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:45+(m12-1)*60											previous net commanded position </summary
            Private ReadOnly Property Previous_net_commanded_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_net_commanded_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 47 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:46+(m12-1)*60										PID velocity feedforward gain </summary
            Private ReadOnly Property PID_velocity_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_velocity_feedforward_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 48 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:46+(m12-1)*60			previous desired velocity </summary>
            Private ReadOnly Property Previous_desired_velocity(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_desired_velocity
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 48 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:47+(m12-1)*60										velocity loop position address </summary>
            Private ReadOnly Property Velocity_loop_position_address(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Velocity_loop_position_address
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 49 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:47+(m12-1)*60			previous velocity loop position </summary>
            Default Public ReadOnly Property H31_Y_Previous_velocity_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Default member of this class: indexing the table directly, as regs(3), gives
                    ' this Y register, 49 + 2 * 60 = 169. It is not part of IMotorRegisters, so it
                    ' cannot be reached through the interface.
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 49 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:48+(m12-1)*60										acceleration feedforward gain </summary
            Private ReadOnly Property Acceleration_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Acceleration_feedforward_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 50 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:48+(m12-1)*60			velocity loop scale factor </summary>
            Private ReadOnly Property Velocity_loop_scale_factor(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Velocity_loop_scale_factor
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 50 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:49+(m12-1)*60										present actual velocity </summary
            Private ReadOnly Property Present_actual_velocity(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_actual_velocity
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 51 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:49+(m12-1)*60			PID derivative gain </summary>
            Private ReadOnly Property PID_derivative_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_derivative_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 51 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:50+(m12-1)*60										PID deadband size </summary
            Private ReadOnly Property PID_deadband_size(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_deadband_size
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 52 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:50+(m12-1)*60			PID position error limit </summary>
            Private ReadOnly Property PID_position_error_limit(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_position_error_limit
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 52 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:51+(m12-1)*60										PID deadband gain </summary
            Private ReadOnly Property PID_deadband_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_deadband_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 53 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:51+(m12-1)*60			PID integral gain </summary>
            Private ReadOnly Property PID_integral_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integral_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 53 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:52+(m12-1)*60										PID integrated error residual </summary
            Private ReadOnly Property PID_integrated_error_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integrated_error_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 54 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:50+(m12-1)*60			PID integration limit </summary>
            Private ReadOnly Property PID_integration_limit(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integration_limit
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 54 + (motor - 1) * 60)
                End Get
            End Property
            ''' <summary> D:53+(m12-1)*60										H37:Integrated error(Integ D of ERR[motor]) </summary>
            Public ReadOnly Property H37_D_Integrated_error(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Example: motor 2 integrated error is D:55 + 60 = 115.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 55 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:54+(m12-1)*60										PID proportional gain </summary
            Private ReadOnly Property PID_proportional_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_proportional_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 56 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:54+(m12-1)*60			H38:Filter output DAC limit(Y of Od[motor]) </summary>
            Public ReadOnly Property H38_Y_Filter_output_DAC_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 56 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:55+(m12-1)*60										H39:Filter intermediate values </summary>
            Public ReadOnly Property H39_D_Filter_intermediate_values(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 57 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:56+(m12-1)*60										H3A:Filter result(X of OD[motor]) </summary>
            Public ReadOnly Property H3A_X_Filter_result(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 58 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:56+(m12-1)*60										H3B:Notch filter D2 gain </summary>
            Public ReadOnly Property H3B_X_Notch_filter_D2_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Resolves to the X word at offset 59, 59 + (motor - 1) * 60.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 59 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:57+(m12-1)*60			H3B:Notch filter N2 gain </summary>
            Public ReadOnly Property H3B_Y_Notch_filter_N2_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 59 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:58+(m12-1)*60										H3C:Notch filter D1 gain </summary>
            Public ReadOnly Property H3C_X_Notch_filter_D1_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 60 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:59+(m12-1)*60			H3C:Notch filter N1 gain </summary>
            Public ReadOnly Property H3C_Y_Notch_filter_N1_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 60 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:59+(m12-1)*60]				Motor[].ServoCtrl 	motor servo status control bits </summary>
            Private ReadOnly Property Motor_servo_status_control_bits(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Motor_servo_status_control_bits
                Get
                    ' Example: motor 2 servo status control bits are at X:61 + 60 = 121.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 61 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:60+(m12-1)*60			H3D:Phase address pointer </summary>
            Public ReadOnly Property H3D_Y_Phase_address_pointer(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 61 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:61+(m12-1)*60										H3E:0-7 phase offset </summary>
            Public ReadOnly Property H3E_X_0_7_Phase_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 62 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:61+(m12-1)*60			H3E:Number of commutation cycles per rev </summary>
            Public ReadOnly Property H3E_Y_Number_of_commutation_cycles_per_rev(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 62 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:62+(m12-1)*60										H3F:Magnetization current </summary>
            Public ReadOnly Property H3F_X_Magnetization_current(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 63 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:62+(m12-1)*60			H3F:Previous phase position </summary>
            Public ReadOnly Property H3F_Y_Previous_phase_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 63 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:63+(m12-1)*60										H40:Slip frequency </summary>
            Public ReadOnly Property H40_X_Slip_frequency(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 64 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:63+(m12-1)*60			H40:Counts per Ix70 comm cycles </summary>
            Public ReadOnly Property H40_Y_Counts_per_Ix70_commutation_cycles(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 64 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:64+(m12-1)*60										H41:Present phase position(Phylla D of HeindH[motor]) </summary>
            Public ReadOnly Property H41_D_Present_phase_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 65 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:65+(m12-1)*60										H42:Phase advance </summary>
            Public ReadOnly Property H42_X_Phase_advance(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 66 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:65+(m12-1)*60			H42:Phase advance gain </summary>
            Public ReadOnly Property H42_Y_Phase_advance_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 66 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:66+(m12-1)*60										H43:Slip Gain </summary>
            Public ReadOnly Property H43_X_Slip_Gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 67 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:66+(m12-1)*60			H43:Phased dac amplitude </summary>
            Public ReadOnly Property H43_Y_Phased_DAC_amplitude(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 67 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:68+(m12-1)*60										H44:Command output address(Ctrl[motor]) </summary>
            Public ReadOnly Property H44_X_Command_output_address(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 68 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:67+(m12-1)*60			H44:Velocity Phase Advance Gain </summary>
            Public ReadOnly Property H44_Y_Velocity_Phase_Advance_Gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 68 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:68+(m12-1)*60										H45:Filter command value(X of Od[motor]) </summary>
            Public ReadOnly Property H45_X_Filter_command_value(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 69 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:69+(m12-1)*60			H45:Command torque/internal offset </summary>
            Public ReadOnly Property H45_Y_Command_torque_internal_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 69 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:70+(m12-1)*60										H46:Compensation correction </summary>
            Public ReadOnly Property H46_D_Compensation_correction(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 70 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:72+(m12-1)*60					</summary>
            Private ReadOnly Property Following_error(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Following_error
                Get
                    ' Example: motor 2 following error is D:71 + 60 = 131.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 71 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> X:73+(m12-1)*60										H48:Friction feedforward gain </summary>
            Public ReadOnly Property H48_X_Friction_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 72 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:74+(m12-1)*60										H49:Reserved for future use </summary>
            Public ReadOnly Property H49_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 73 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:75+(m12-1)*60										H4A:Reserved for future use </summary>
            Public ReadOnly Property H4A_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 74 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:76+(m12-1)*60										H4B:Reserved for future use </summary>
            Public ReadOnly Property H4B_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 75 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:77+(m12-1)*60										H4C:Reserved for future use </summary>
            Public ReadOnly Property H4C_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 76 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:78+(m12-1)*60										H4D:Reserved for future use </summary>
            Public ReadOnly Property H4D_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 77 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:79+(m12-1)*60										H4F:Reserved for future use </summary>
            Public ReadOnly Property H4E_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 78 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:80+(m12-1)*60										H50:Reserved for future use </summary>
            Public ReadOnly Property H4F_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 79 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:81+(m12-1)*60										H51:Reserved for future use </summary>
            Public ReadOnly Property H50_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 80 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:82+(m12-1)*60										H52:Reserved for future use </summary>
            Public ReadOnly Property H51_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 81 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:83+(m12-1)*60										H53:Reserved for future use </summary>
            Public ReadOnly Property H52_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 82 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:84+(m12-1)*60										H54:Reserved for future use </summary>
            Public ReadOnly Property H53_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 83 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:85+(m12-1)*60										H55:Reserved for future use </summary>
            Public ReadOnly Property H54_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 84 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:86+(m12-1)*60										H56:Reserved for future use </summary>
            Public ReadOnly Property H55_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 85 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:87+(m12-1)*60										H57:Reserved for future use </summary>
            Public ReadOnly Property H56_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 86 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:88+(m12-1)*60										H58:Reserved for future use </summary>
            Public ReadOnly Property H57_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 87 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:89+(m12-1)*60										H59:Reserved for future use </summary>
            Public ReadOnly Property H58_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 88 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:90+(m12-1)*60										H5A:Reserved for future use </summary>
            Public ReadOnly Property H59_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 89 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:91+(m12-1)*60										H5B:Reserved for future use </summary>
            Public ReadOnly Property H5A_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 90 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> D:92+(m12-1)*60										H5B:Reserved for future use </summary>
            Public ReadOnly Property H5B_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Offset 91 is the last word of the 60-word block that starts at 32. One more
                    ' would be offset 32 of the next motor.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 91 + (motor - 1) * 60)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			commanded_quadrature_current </summary
            Public ReadOnly Property Commanded_quadrature_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Commanded_quadrature_current
                Get
                    ' This map gives no location for this value or for the five members below. The
                    ' result has type None and address 0, and callers can recognise it by
                    ' AddressType None.
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			Actual_quadrature_current </summary
            Public ReadOnly Property Actual_quadrature_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Actual_quadrature_current
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			Commanded_direct_current </summary
            Public ReadOnly Property Commanded_direct_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Commanded_direct_current
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			Actual_direct_current </summary
            Public ReadOnly Property Actual_direct_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Actual_direct_current
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			Present_phase_position </summary
            Public ReadOnly Property Present_phase_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_phase_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			Motor_reference_position </summary
            Public ReadOnly Property Motor_reference_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Motor_reference_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property

        End Class
    End Class

    ''' <summary>
    ''' Table for the newer model. Each address here is a name, "Motor[n].&lt;element&gt;.a", which
    ''' the controller resolves when queried; no numbers are computed. The motor number is inserted
    ''' as given, so x = 2 gives "Motor[2].ActPos.a".
    ''' </summary>
    Public Class PmacPower

        ''' <summary> MeshMap for Ppower CPU types. </summary>
        Partial Public Class MotorRegisters
            Implements IMotorRegisters

            Public ReadOnly Property Actual_quadrature_current(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Actual_quadrature_current
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].IqMeas.a")
                End Get
            End Property
            Public ReadOnly Property Commanded_quadrature_current(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Commanded_quadrature_current
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].IqCmd.a")
                End Get
            End Property
            Public ReadOnly Property Actual_direct_current(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Actual_direct_current
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].IdMeas.a")
                End Get
            End Property
            Public ReadOnly Property Commanded_direct_current(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Commanded_direct_current
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].IdCmd.a")
                End Get
            End Property
            Public ReadOnly Property Present_actual_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_actual_position
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].ActPos.a")
                End Get
            End Property
            Public ReadOnly Property Present_desired_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_position
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesPos.a")
                End Get
            End Property
            Public ReadOnly Property Previous_net_commanded_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_net_commanded_position
                Get
                    ' Uses the same element, DesPos, as Present_desired_position, so both members
                    ' name one register.
                    Return New MemoryPmacAddress("Motor[" & x & "].DesPos.a")
                End Get
            End Property
            Public ReadOnly Property Present_phase_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_phase_position
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].PhasePos.a")
                End Get
            End Property
            Public ReadOnly Property Motor_reference_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Motor_reference_position
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].HomePos.a")
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' Register table for the turbo memory map. Motor n owns the 128-word block that starts at 128
    ''' * n, and every entry is 128 + 128 * (motor - 1) + offset, with offset 0 to 127. Example:
    ''' motor 2 following error is D:128 + 128 + 17 = 273.
    ''' </summary>
    Public Class PmacTurbo
        Public Class MotorRegisters
            Implements IMotorRegisters

            Private ReadOnly Property Time_left_in_move(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Time_left_in_move
                Get
                    ' Offset 0 of the block. With motors counted from 1, this table never produces
                    ' an address below 128.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 0)
                End Get
            End Property

            ''' <summary> 									D					desired jerk residual </summary>
            Private ReadOnly Property Present_desired_jerk_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_jerk_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 1)
                End Get
            End Property

            ''' <summary> 									D					desired jerk </summary>
            Private ReadOnly Property Present_desired_jerk(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_jerk
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 2)
                End Get
            End Property

            ''' <summary> 									D					desired acceleration residual </summary>
            Private ReadOnly Property Present_desired_acceleration_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_acceleration_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 3)
                End Get
            End Property

            ''' <summary> 									D					desired acceleration </summary>
            Private ReadOnly Property Present_desired_acceleration(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_acceleration
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 4)
                End Get
            End Property

            ''' <summary> X									Y 					desired velocity residual </summary>
            Private ReadOnly Property Present_desired_velocity_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_velocity_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 5)
                End Get
            End Property

            '''<summary>X					Y					desired velocity </summary>
            Default Public ReadOnly Property H05_Y_Motor_backlash_size(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Default member: regs(n) on the concrete class returns this Y word at offset
                    ' 5. It shares that offset with the X desired velocity residual above.
                    ' Example: motor 1 gives Y:133. It is not part of IMotorRegisters.
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 5)
                End Get
            End Property

            ''' <summary> D					D					desired velocity </summary>
            Private ReadOnly Property Present_desired_velocity(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_velocity
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 6)
                End Get
            End Property

            ''' <summary> D					D					desired position residual </summary>
            Private ReadOnly Property Present_desired_position_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_position_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 7)
                End Get
            End Property

            ''' <summary> D					D					desired position </summary>
            Private ReadOnly Property Present_desired_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 8)
                End Get
            End Property

            ''' <summary> X					Y 					position feedback pointer </summary>
            Private ReadOnly Property Position_feedback_pointer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Position_feedback_pointer
                Get
                    ' As in the older map, X and Y at the same offset are different registers:
                    ' X:137 and Y:137 for motor 1.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 9)
                End Get
            End Property

            ''' <summary>X					Y					position scaling factor </summary>
            Private ReadOnly Property Position_scaling_factor(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Position_scaling_factor
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 9)
                End Get
            End Property

            ''' <summary> X					Y					master handwheel register pointer </summary>
            Private ReadOnly Property Master_handwheel_register_pointer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Master_handwheel_register_pointer
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 10)
                End Get
            End Property

            ''' <summary> 					Y					Previous actual source position value </summary>
            Private ReadOnly Property Previous_actual_source_position_value(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_actual_source_position_value
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 10)
                End Get
            End Property

            ''' <summary> D					Y					present actual position </summary>
            Private ReadOnly Property Present_actual_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_actual_position
                Get
                    ' Example: motor 1 present actual position is D:139, and motor 3 is D:128 +
                    ' 256 + 11 = 395.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 11)
                End Get
            End Property

            ''' <summary> 					Y					master handwheel scale factor </summary>
            Private ReadOnly Property Master_handwheel_scale_factor(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Master_handwheel_scale_factor
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 12)
                End Get
            End Property

            ''' <summary> 					Y					previous master handwheel source position </summary>
            Private ReadOnly Property Previous_master_handwheel_source_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_master_handwheel_source_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 12)
                End Get
            End Property

            ''' <summary> D					Y					present master handwheel position </summary>
            Private ReadOnly Property Present_master_handwheel_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_master_handwheel_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 13)
                End Get
            End Property

            ''' <summary> X					Y					feedpot time base pointer </summary>
            Private ReadOnly Property Feedpot_time_base_pointer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Feedpot_time_base_pointer
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 14)
                End Get
            End Property

            ''' <summary> 					Y					servo extension timer </summary>
            Private ReadOnly Property Servo_extension_timer(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Servo_extension_timer
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 14)
                End Get
            End Property

            ''' <summary> X					Y					PID velocity feedforward gain </summary>
            Private ReadOnly Property PID_velocity_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_velocity_feedforward_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 15)
                End Get
            End Property

            ''' <summary> 					Y					H0F:Motor servo loop closure extension (Cext[motor]) </summary>
            Public ReadOnly Property H0F_Y_Motor_servo_loop_closure_extension(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 15)
                End Get
            End Property

            ''' <summary> D					D					H10:Motor compensation position correction (DX of Huhn[motor]) </summary>
            Public ReadOnly Property H10_D_Motor_compensation_position_correction(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 16)
                End Get
            End Property

            ''' <summary> D					D					following error </summary>
            Private ReadOnly Property Following_error(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Following_error
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 17)
                End Get
            End Property

            ''' <summary> X					D					PID derivative gain </summary>
            Private ReadOnly Property PID_derivative_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_derivative_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 18)
                End Get
            End Property

            ''' <summary> 					Y 					H12:Motor PID intermediate value (YH of DXH[motor]) </summary>
            Public ReadOnly Property H12_Y_Motor_PID_intermediate_value(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 18)
                End Get
            End Property

            ''' <summary> X					D					H13:Motor PID intermediate value (XH of DXH[motor]) </summary>
            Public ReadOnly Property H13_X_Motor_PID_intermediate_value(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 19)
                End Get
            End Property

            ''' <summary> 					D					acceleration feedforward gain </summary>
            Private ReadOnly Property Acceleration_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Acceleration_feedforward_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 19)
                End Get
            End Property

            ''' <summary> X					Y					H14:Motor ESA UT2 term (Deia[motor].UT2) </summary>
            Public ReadOnly Property H14_X_Motor_ESA_UT2_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 20)
                End Get
            End Property

            ''' <summary> X					Y					H14:Motor ESA T2 gain (Deia[motor].T2) </summary>
            Public ReadOnly Property H14_Y_Motor_ESA_T2_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 20)
                End Get
            End Property

            ''' <summary> X					Y					H15:Motor ESA UT3 term (Deia[motor].UT3) </summary>
            Public ReadOnly Property H15_X_Motor_ESA_UT3_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 21)
                End Get
            End Property

            ''' <summary> X					Y					H15:Motor ESA T3 gain (Deia[motor].T3) </summary>
            Public ReadOnly Property H15_Y_Motor_ESA_T3_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 21)
                End Get
            End Property

            ''' <summary> X					Y					H16:Motor ESA UT4 term (Deia[motor].UT4) </summary>
            Public ReadOnly Property H16_X_Motor_ESA_UT4_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 22)
                End Get
            End Property

            ''' <summary> X					Y					H16:Motor ESA T4 gain (Deia[motor].T4) </summary>
            Public ReadOnly Property H16_Y_Motor_ESA_T4_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 22)
                End Get
            End Property

            ''' <summary> X					Y					H17:Motor ESA UR1 term (Deia[motor].UR1) </summary>
            Public ReadOnly Property H17_X_Motor_ESA_UR1_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 23)
                End Get
            End Property

            ''' <summary> X					Y					H17:Motor ESA R1 gain (Deia[motor].R1) </summary>
            Public ReadOnly Property H17_Y_Motor_ESA_R1_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 23)
                End Get
            End Property

            ''' <summary> X					Y					H18:Motor ESA UR2 term (Deia[motor].UR2) </summary>
            Public ReadOnly Property H18_X_Motor_ESA_UR2_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 24)
                End Get
            End Property
            ''' <summary> X					Y					H18:Motor ESA UR2 term (Deia[motor].R2) </summary>
            Public ReadOnly Property H18_Y_Motor_ESA_R2_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 24)
                End Get
            End Property

            ''' <summary> X					Y					H19:Motor ESA UR3 term (Deia[motor].UR3) </summary>
            Public ReadOnly Property H19_X_Motor_ESA_UR3_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 25)
                End Get
            End Property

            ''' <summary> 					Y					PID proportional gain </summary>
            Private ReadOnly Property PID_proportional_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_proportional_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 25)
                End Get
            End Property

            ''' <summary> X					Y					previous desired velocity </summary>
            Private ReadOnly Property Previous_desired_velocity(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_desired_velocity
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 26)
                End Get
            End Property

            ''' <summary> X					Y					PID deadband gain </summary>
            Private ReadOnly Property PID_deadband_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_deadband_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 26)
                End Get
            End Property

            ''' <summary> X					Y					velocity loop position address </summary>
            Private ReadOnly Property Velocity_loop_position_address(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Velocity_loop_position_address
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 27)
                End Get
            End Property

            ''' <summary> X					Y					PID position error limit </summary>
            Private ReadOnly Property PID_position_error_limit(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_position_error_limit
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 27)
                End Get
            End Property

            ''' <summary> X					D					PID deadband size </summary>
            Private ReadOnly Property PID_deadband_size(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_deadband_size
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 28)
                End Get
            End Property

            ''' <summary> X					Y					velocity loop scale factor </summary>
            Private ReadOnly Property Velocity_loop_scale_factor(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Velocity_loop_scale_factor
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 28)
                End Get
            End Property

            ''' <summary> X					Y					present actual velocity </summary>
            Private ReadOnly Property Present_actual_velocity(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_actual_velocity
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 29)
                End Get
            End Property

            ''' <summary> X					Y					H1D:Motor previous velocity loop source position (YH1D of DXH6[motor]) </summary>
            Public ReadOnly Property H1D_Y_Motor_previous_velocity_loop_source_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 29)
                End Get
            End Property

            ''' <summary> X					Y					H1E:Motor PID integrated position error (IxxError16 of DXH6[motor]) </summary>
            Public ReadOnly Property H1E_D_Motor_PID_integrated_position_error(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 30)
                End Get
            End Property

            ''' <summary> X					D					PID integral gain </summary>
            Private ReadOnly Property PID_integral_gain(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integral_gain
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 31)
                End Get
            End Property

            ''' <summary> 					D					PID integration limit </summary>
            Private ReadOnly Property PID_integration_limit(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integration_limit
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 31)
                End Get
            End Property

            ''' <summary> X					D					PID integrated error residual </summary>
            Private ReadOnly Property PID_integrated_error_residual(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integrated_error_residual
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 32)
                End Get
            End Property

            ''' <summary> 					Y 					H20:Motor PID N1 notch filter gain </summary>
            Public ReadOnly Property H20_Y_Motor_PID_N1_notch_filter_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 32)
                End Get
            End Property

            ''' <summary> X					Y					H21:Motor PID intermediate term </summary>
            Public ReadOnly Property H21_X_Motor_PID_intermediate_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 33)
                End Get
            End Property

            ''' <summary> 					Y 					H21:Motor PID N2 notch filter gain </summary>
            Public ReadOnly Property H21_Y_Motor_PID_N2_notch_filter_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 33)
                End Get
            End Property

            ''' <summary> X					Y					H22:Motor PID intermediate term </summary>
            Public ReadOnly Property H22_X_Motor_PID_intermediate_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 34)
                End Get
            End Property

            ''' <summary> 					Y					H22:Motor PID D1 notch filter gain </summary>
            Public ReadOnly Property H22_Y_Motor_PID_D1_notch_filter_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 34)
                End Get
            End Property

            ''' <summary> X					Y					H23:Motor PID intermediate term </summary>
            Public ReadOnly Property H23_X_Motor_PID_intermediate_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 35)
                End Get
            End Property

            ''' <summary> 					Y					H23:Motor PID D2 notch filter gain </summary>
            Public ReadOnly Property H23_Y_Motor_PID_D2_notch_filter_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 35)
                End Get
            End Property

            ''' <summary> X					Y					H24:Motor ESA GS scale gain </summary>
            Public ReadOnly Property H24_X_Motor_ESA_GS_scale_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 36)
                End Get
            End Property

            ''' <summary> X					Y					H24:Motor ESA H0 gain </summary>
            Public ReadOnly Property H24_Y_Motor_ESA_H0_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 36)
                End Get
            End Property

            ''' <summary> D					H25				previous net commanded position (YH1D of DXH[motor]) </summary>
            Private ReadOnly Property Previous_net_commanded_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_net_commanded_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 37)
                End Get
            End Property

            ''' <summary> X					H26				H26:Motor ESA H1 gain (Deia[motor].H1) </summary>
            Public ReadOnly Property H26_X_Motor_ESA_H1_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 38)
                End Get
            End Property

            ''' <summary> 					H26				H26:Motor ESA K0 gain (Deia[motor].K0) </summary>
            Public ReadOnly Property H26_Y_Motor_ESA_K0_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 38)
                End Get
            End Property

            ''' <summary> X					H27 			H27:Motor ESA UK1 term (Deia[motor].UK1) </summary>
            Public ReadOnly Property H27_X_Motor_ESA_UK1_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 39)
                End Get
            End Property

            ''' <summary> 					H27 			H27:Motor ESA K1 gain (Deia[motor].K1) </summary>
            Public ReadOnly Property H27_Y_Motor_ESA_K1_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 39)
                End Get
            End Property

            ''' <summary> X					H28 			H28:Motor ESA UK2 term (Deia[motor].UK2) </summary>
            Public ReadOnly Property H28_X_Motor_ESA_UK2_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 40)
                End Get
            End Property

            ''' <summary> 					H28 			H28:Motor ESA K2 gain (Deia[motor].K2) </summary>
            Public ReadOnly Property H28_Y_Motor_ESA_K2_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 40)
                End Get
            End Property

            ''' <summary> X					H29 			H29:Motor ESA UK3 term (Deia[motor].UK3) </summary>
            Public ReadOnly Property H29_X_Motor_ESA_UK3_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 41)
                End Get
            End Property

            ''' <summary> 					H29 			H29:Motor ESA K3 gain (Deia[motor].K3) </summary>
            Public ReadOnly Property H29_Y_Motor_ESA_K3_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 41)
                End Get
            End Property

            ''' <summary> X					H2A 			H2A:Motor ESA UL1 term (Deia[motor].UL1) </summary>
            Public ReadOnly Property H2A_X_Motor_ESA_UL1_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 42)
                End Get
            End Property

            ''' <summary> 					H2A 			H2A:Motor ESA L1 gain (Deia[motor].L1) </summary>
            Public ReadOnly Property H2A_Y_Motor_ESA_L1_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 42)
                End Get
            End Property

            ''' <summary> X					H2B 			H2B:Motor ESA UL2 term (Deia[motor].UL2) </summary>
            Public ReadOnly Property H2B_X_Motor_ESA_UL2_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 43)
                End Get
            End Property

            ''' <summary> 					H2B 			H2B:Motor ESA L2 gain (Deia[motor].L2) </summary>
            Public ReadOnly Property H2B_Y_Motor_ESA_L2_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 43)
                End Get
            End Property

            ''' <summary> X					H2C 			H2C:Motor ESA UL3 term (Deia[motor].UL3) </summary>
            Public ReadOnly Property H2C_X_Motor_ESA_UL3_term(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 44)
                End Get
            End Property

            ''' <summary> 					H2C 			H2C:Motor ESA L3 gain (Deia[motor].L3) </summary>
            Public ReadOnly Property H2C_Y_Motor_ESA_L3_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 44)
                End Get
            End Property

            ''' <summary> X					Y					H2D:Motor ESA KS scale gain (Deia[motor].KS) </summary>
            Public ReadOnly Property H2D_X_Motor_ESA_KS_scale_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 45)
                End Get
            End Property

            ''' <summary> 					Y					H2D:Motor jog move delay time (DelayTime of DXD[motor]) </summary>
            Public ReadOnly Property H2D_Y_Motor_jog_move_delay_time(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 45)
                End Get
            End Property

            ''' <summary> X					Y					H2E:Motor PID filter result (X of Od[motor]) </summary>
            Public ReadOnly Property H2E_X_Motor_PID_filter_result(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 46)
                End Get
            End Property

            ''' <summary> 					Y					H2E:Motor PID command output limit (Y of Od[motor]) </summary>
            Public ReadOnly Property H2E_Y_Motor_PID_command_output_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 46)
                End Get
            End Property

            ''' <summary> X					Y					H2F:Motor flag address (Ctrl[motor]) </summary>
            Public ReadOnly Property H2F_X_Motor_flag_address(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 47)
                End Get
            End Property

            ''' <summary> 					Y					H2F:Motor flag control bits (CtrlWord of Ctrl[motor]) </summary>
            Public ReadOnly Property H2F_Y_Motor_flag_control_bits(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 47)
                End Get
            End Property

            ''' <summary> X					Y	"Motor[1].Servo.Ctrl" 		motor servo status control bits </summary>
            Private ReadOnly Property Motor_servo_status_control_bits(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Motor_servo_status_control_bits
                Get
                    ' Example: motor 1 servo status control bits are at X:176.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 48)
                End Get
            End Property

            ''' <summary> 					Y					H30:Motor phase address pointer (Phyld of DXH[motor]) </summary>
            Public ReadOnly Property H30_Y_Motor_phase_address_pointer(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 48)
                End Get
            End Property

            ''' <summary> X					Y					H31:Motor block execution pointer (DataPtr of DXD[motor]) </summary>
            Public ReadOnly Property H31_X_Motor_block_execution_pointer(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 49)
                End Get
            End Property

            ''' <summary> 					Y					H31:Motor friction feedforward gain </summary>
            Public ReadOnly Property H31_Y_Motor_friction_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 49)
                End Get
            End Property

            ''' <summary> X					Y					H32:Motor number of commutation cycles </summary>
            Public ReadOnly Property H32_X_Motor_number_of_commutation_cycles(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 50)
                End Get
            End Property

            ''' <summary> 			Y				H32:Motor previous phase position </summary>
            Public ReadOnly Property H32_Y_Motor_previous_phase_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 50)
                End Get
            End Property

            ''' <summary> X					Y					H33:Motor B phase bias </summary>
            Public ReadOnly Property H33_X_Motor_B_phase_bias(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 51)
                End Get
            End Property

            ''' <summary> 					Y					H33:Motor A phase bias </summary>
            Public ReadOnly Property H33_Y_Motor_A_phase_bias(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 51)
                End Get
            End Property

            ''' <summary> X					Y					Present_phase_position </summary>
            Private ReadOnly Property Present_phase_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_phase_position
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 52)
                End Get
            End Property
            ''' <summary> X					Y					H35:Motor counts per Ixx70 commutation cycles </summary>
            Public ReadOnly Property H35_X_Motor_counts_per_Ixx70_commutation_cycles(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 53)
                End Get
            End Property

            ''' <summary> 					Y					H35:Motor phase offset
            ''' Phase offset(i.e.-the position of desired phase position 
            ''' of zero relative to the feedback sensor)
            ''' is part of the commutation cycle parameters which must 
            ''' be set during commutation initialization. This phase offset 
            ''' is found using the commutation phase-finding routine, </summary>
            Public ReadOnly Property H35_Y_Motor_phase_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 53)
                End Get
            End Property

            ''' <summary> X					Y					H36:Motor ADC mask word </summary>
            Public ReadOnly Property H36_X_Motor_ADC_mask_word(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 54)
                End Get
            End Property

            ''' <summary> 					Y					H36:Motor ADC address </summary>
            Public ReadOnly Property H36_Y_Motor_ADC_address(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 54)
                End Get
            End Property

            ''' <summary> X					Y					H37:Motor slip gain </summary>
            Public ReadOnly Property H37_X_Motor_slip_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 55)
                End Get
            End Property

            ''' <summary> 					Y					H37:Motor estimated rotor magnetization current </summary>
            Public ReadOnly Property H37_Y_Motor_estimated_rotor_magnetization_current(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 55)
                End Get
            End Property

            ''' <summary> X					Y					H38:Motor commanded quadrature current </summary>
            Public ReadOnly Property H38_X_Motor_commanded_quadrature_current(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 56)
                End Get
            End Property

            ''' <summary> 					Y					Commanded_direct_current </summary>
            Private ReadOnly Property Commanded_direct_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Commanded_direct_current
                Get
                    ' These four current entries pass (8, 16, True) to the constructor, where the
                    ' entries around them pass only type and address. This one sits at Y offset
                    ' 63, the same word as H3F_Y_Motor_Quadrature_torque_command_bias.
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 63, 8, 16, True)
                End Get
            End Property

            ''' <summary> X					Y					Commanded_quadrature_current </summary>
            Private ReadOnly Property Commanded_quadrature_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Commanded_quadrature_current
                Get
                    ' Same X word as H38_X_Motor_commanded_quadrature_current at offset 56; only
                    ' this member adds the (8, 16, True) arguments.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 56, 8, 16, True)
                End Get
            End Property

            ''' <summary> X					Y					Actual_quadrature_current </summary>
            Private ReadOnly Property Actual_quadrature_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Actual_quadrature_current
                Get
                    ' Actual quadrature and actual direct current share offset 57 as X and Y.
                    ' Example: motor 1 gives X:185 and Y:185.
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 57, 8, 16, True)
                End Get
            End Property

            ''' <summary> 					Y					Actual_direct_current </summary>
            Private ReadOnly Property Actual_direct_current(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Actual_direct_current
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 57, 8, 16, True)
                End Get
            End Property

            ''' <summary> X					D					H3A:Motor current loop back path proportional gain </summary>
            Public ReadOnly Property H3A_X_Motor_current_loop_back_path_proportional_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 58)
                End Get
            End Property

            ''' <summary> 					D					H3A:Motor current loop forward path proportional gain </summary>
            Public ReadOnly Property H3A_Y_Motor_current_loop_forward_path_proportional_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 58)
                End Get
            End Property

            ''' <summary> X					Y					H3B:Motor commutation table pointer </summary>
            Public ReadOnly Property H3B_X_Motor_commutation_table_pointer(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 59)
                End Get
            End Property

            ''' <summary> D					Y					H3B:Motor current loop integral gain </summary>
            Public ReadOnly Property H3B_Y_Motor_current_loop_integral_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 59)
                End Get
            End Property

            ''' <summary> X					Y					H3C:Motor quadrature current loop integrator output </summary>
            Public ReadOnly Property H3C_X_Motor_quadrature_current_loop_integrator_output(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 60)
                End Get
            End Property

            ''' <summary> 					Y					H3C:Motor direct current loop integrator output </summary>
            Public ReadOnly Property H3C_Y_Motor_direct_current_loop_integrator_output(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 60)
                End Get
            End Property

            ''' <summary> X					Y					H3D:Motor commutation table pointer offset </summary>
            Public ReadOnly Property H3D_X_Motor_commutation_table_pointer_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 61)
                End Get
            End Property

            ''' <summary> 					Y					H3D:Motor PWM scale factor </summary>
            Public ReadOnly Property H3D_Y_Motor_PWM_scale_factor(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 61)
                End Get
            End Property

            ''' <summary> X					Y					H3E:Motor command output address </summary>
            Public ReadOnly Property H3E_X_Motor_command_output_address(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 62)
                End Get
            End Property

            ''' <summary> 					Y					H3E:Motor delay compensation gain </summary>
            Public ReadOnly Property H3E_Y_Motor_delay_compensation_gain(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 62)
                End Get
            End Property

            ''' <summary> X					Y					H3F:Motor Quadrature torque command bias </summary>
            Public ReadOnly Property H3F_Y_Motor_Quadrature_torque_command_bias(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 63)
                End Get
            End Property

            ''' <summary> X					Y					H40:Motor fatal following error limit </summary>
            Public ReadOnly Property H40_X_Motor_fatal_following_error_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 64)
                End Get
            End Property

            ''' <summary> 					Y					H40:Motor status bits </summary>
            Public ReadOnly Property H40_Y_Motor_status_bits(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 64)
                End Get
            End Property

            ''' <summary> L					L					H41:Motor jog speed </summary>
            Public ReadOnly Property H41_L_Motor_jog_speed(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Example: motor 1 jog speed is L:193, and motor 2 is L:321.
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 65)
                End Get
            End Property

            ''' <summary> L					L					H42:Motor jog max acceleration </summary>
            Public ReadOnly Property H42_L_Motor_jog_max_acceleration(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 66)
                End Get
            End Property

            ''' <summary> X					Y					H43:Motor jog/home S curve time </summary>
            Public ReadOnly Property H43_X_Motor_jog_home_S_curve_time(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 67)
                End Get
            End Property

            ''' <summary> 					Y					H43:Motor jog/home acceleration time </summary>
            Public ReadOnly Property H43_Y_Motor_jog_home_acceleration_time(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 67)
                End Get
            End Property

            ''' <summary> L					L					H44:Motor limit abort acceleration </summary>
            Public ReadOnly Property H44_L_Motor_limit_abort_acceleration(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 68)
                End Get
            End Property

            ''' <summary> X					Y					H45:Motor in position band </summary>
            Public ReadOnly Property H45_X_Motor_in_position_band(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 69)
                End Get
            End Property

            ''' <summary> 					Y					H45:Motor warning following error limit </summary>
            Public ReadOnly Property H45_Y_Motor_warning_following_error_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 69)
                End Get
            End Property

            ''' <summary> D					D					H46:Motor target velocity </summary>
            Public ReadOnly Property H46_D_Motor_target_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 70)
                End Get
            End Property

            ''' <summary> D					D					H47:Motor target position </summary>
            Public ReadOnly Property H47_D_Motor_target_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 71)
                End Get
            End Property

            ''' <summary> D					D					H48:Motor delta target position </summary>
            Public ReadOnly Property H48_D_Motor_delta_target_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 72)
                End Get
            End Property

            ''' <summary> L					D					H49:Motor delta position </summary>
            Public ReadOnly Property H49_L_Motor_delta_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 73)
                End Get
            End Property

            ''' <summary> L					D					H4A:Motor maximum velocity </summary>
            Public ReadOnly Property H4A_L_Motor_maximum_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 74)
                End Get
            End Property

            ''' <summary> L					D					H4B:Motor maximum acceleration </summary>
            Public ReadOnly Property H4B_L_Motor_maximum_acceleration(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 75)
                End Get
            End Property

            ''' <summary> D					D					H4C:Motor position bias </summary>
            Public ReadOnly Property H4C_D_Motor_position_bias(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 76)
                End Get
            End Property

            ''' <summary> X					D					H4D:Motor home offset position </summary>
            Public ReadOnly Property H4D_X_Motor_home_offset_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 77)
                End Get
            End Property

            ''' <summary> 					Y					H4D:Motor I variable bits </summary>
            Public ReadOnly Property H4D_Y_Motor_I_variable_bits(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 77)
                End Get
            End Property

            ''' <summary> X					Y.					H4E:Motor phase finding parameters </summary>
            Public ReadOnly Property H4E_X_Motor_phase_finding_parameters(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 78)
                End Get
            End Property

            ''' <summary> 					Y					H4E:Motor encoder home capture position offset </summary>
            Public ReadOnly Property H4E_Y_Motor_encoder_home_capture_position_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 78)
                End Get
            End Property

            ''' <summary> L					D					H4F:Motor X, U, A, B, C axis coefficient </summary>
            Public ReadOnly Property H4F_L_Motor_X_U_A_B_C_Axis_coefficient(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 79)
                End Get
            End Property

            ''' <summary> L					D					H50:Motor Y, V axis coefficient </summary>
            Public ReadOnly Property H50_L_Motor_Y_V_Axis_coefficient(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 80)
                End Get
            End Property

            ''' <summary> L					D					H51:Motor Z, W axis coefficient </summary>
            Public ReadOnly Property H51_L_Motor_Z_W_Axis_coefficient(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 81)
                End Get
            End Property

            ''' <summary> L					D					H52:Motor axis offset </summary>
            Public ReadOnly Property H52_L_Motor_axis_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 82)
                End Get
            End Property

            ''' <summary> X					Y					H53:Motor in position scan counter </summary>
            Public ReadOnly Property H53_X_Motor_in_position_scan_counter(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 83)
                End Get
            End Property

            ''' <summary> 					Y					H53:Motor in position number of scans </summary>
            Public ReadOnly Property H53_Y_Motor_in_position_number_of_scans(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 83)
                End Get
            End Property

            ''' <summary> X					Y					H54:Motor power-on phase position offset </summary>
            Public ReadOnly Property H54_X_Motor_power_on_phase_position_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 84)
                End Get
            End Property

            ''' <summary> 					Y					H54:Motor multiple resolver gear ratios </summary>
            Public ReadOnly Property H54_Y_Motor_multiple_resolver_gear_ratios(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 84)
                End Get
            End Property

            ''' <summary> X					Y					H55:Motor power-on phase position format </summary>
            Public ReadOnly Property H55_X_Motor_power_on_phase_position_format(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 85)
                End Get
            End Property

            ''' <summary> 					Y					H55:Motor power-on phase position address </summary>
            Public ReadOnly Property H55_Y_Motor_power_on_phase_position_address(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 85)
                End Get
            End Property

            ''' <summary> X					Y					H56:Motor power-on servo position format </summary>
            Public ReadOnly Property H56_X_Motor_power_on_servo_position_format(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 86)
                End Get
            End Property

            ''' <summary> 					Y					H56:Motor power-on servo position address </summary>
            Public ReadOnly Property H56_Y_Motor_power_on_servo_position_address(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 86)
                End Get
            End Property

            ''' <summary> D					D					H57:Motor variable jog position/distance </summary>
            Public ReadOnly Property H57_D_Motor_variable_jog_position_distance(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 87)
                End Get
            End Property

            ''' <summary> X					Y					H58:Motor I2T time value </summary>
            Public ReadOnly Property H58_X_Motor_I2T_time_value(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 88)
                End Get
            End Property

            ''' <summary> 					Y					H58:Motor trigger capture position </summary>
            Public ReadOnly Property H58_Y_Motor_trigger_capture_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 88)
                End Get
            End Property

            ''' <summary> X					Y					H59:Motor continuous current limit </summary>
            Public ReadOnly Property H59_X_Motor_continuous_current_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 89)
                End Get
            End Property

            ''' <summary> 					Y					H59:Motor integrated current limit </summary>
            Public ReadOnly Property H59_Y_Motor_integrated_current_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 89)
                End Get
            End Property

            ''' <summary> D					Y					H5A:Motor integrated current value </summary>
            Public ReadOnly Property H5A_D_Motor_integrated_current_value(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 90)
                End Get
            End Property

            ''' <summary> L					L					H5B:Motor homing speed </summary>
            Public ReadOnly Property H5B_L_Motor_homing_speed(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.L, 128 + 128 * (motor - 1) + 91)
                End Get
            End Property

            ''' <summary> D					D					H5C:Motor positive software position limit </summary>
            Public ReadOnly Property H5C_D_Motor_positive_software_position_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Example: motor 1 positive and negative software limits are D:220 and D:221.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 92)
                End Get
            End Property

            ''' <summary> D					D					H5D:Motor negative software position limit </summary>
            Public ReadOnly Property H5D_D_Motor_negative_software_position_limit(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 93)
                End Get
            End Property

            ''' <summary> D					D					H5E:Motor position rollover range </summary>
            Public ReadOnly Property H5E_D_Motor_position_rollover_range(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 94)
                End Get
            End Property

            ''' <summary> X					Y					H5F:Motor backlash slew rate </summary>
            Public ReadOnly Property H5F_X_Motor_backlash_slew_rate(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 95)
                End Get
            End Property

            ''' <summary> 					Y					H5F:Motor backlash hysteresis </summary>
            Public ReadOnly Property H5F_Y_Motor_backlash_hysteresis(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 95)
                End Get
            End Property

            ''' <summary> D					D					H60:Motor backlash saved position </summary>
            Public ReadOnly Property H60_D_Motor_backlash_saved_position(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 96)
                End Get
            End Property

            ''' <summary> X					Y					H61:Motor backlash size </summary>
            Public ReadOnly Property H61_X_Motor_backlash_size(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 97)
                End Get
            End Property

            ''' <summary> 					Y					H61:Motor present backlash </summary>
            Public ReadOnly Property H61_Y_Motor_present_backlash(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.Y, 128 + 128 * (motor - 1) + 97)
                End Get
            End Property

            ''' <summary> X					Y					H62:Motor software position limit offset </summary>
            Public ReadOnly Property H62_X_Motor_software_position_limit_offset(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.X, 128 + 128 * (motor - 1) + 98)
                End Get
            End Property

            ''' <summary> D					D					H63:Reserved for future use </summary>
            Public ReadOnly Property H63_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 99)
                End Get
            End Property

            ''' <summary> D					D					H64:Reserved for future use </summary>
            Public ReadOnly Property H64_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 100)
                End Get
            End Property

            ''' <summary> D					D					H65:Reserved for future use </summary>
            Public ReadOnly Property H65_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 101)
                End Get
            End Property

            ''' <summary> D					D					H66:Reserved for future use </summary>
            Public ReadOnly Property H66_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 102)
                End Get
            End Property

            ''' <summary> D					D					H67:Reserved for future use </summary>
            Public ReadOnly Property H67_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 103)
                End Get
            End Property

            ''' <summary> D					D					H68:Reserved for future use </summary>
            Public ReadOnly Property H68_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 104)
                End Get
            End Property

            ''' <summary> D					D					H69:Reserved for future use </summary>
            Public ReadOnly Property H69_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 105)
                End Get
            End Property

            ''' <summary> D					D					H6A:Reserved for future use </summary>
            Public ReadOnly Property H6A_D_Reserved_for_future_use(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 106)
                End Get
            End Property

            ''' <summary> D					D					H6B:Motor spline table </summary>
            Public ReadOnly Property H6B_D_Motor_spline_table(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' No member covers offsets 108 to 110; the next entry is at 111.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 107)
                End Get
            End Property

            ''' <summary> D					D					H6F:Motor filtered velocity </summary>
            Public ReadOnly Property H6F_D_Motor_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 111)
                End Get
            End Property

            ''' <summary> D					D					H70:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H70_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 112)
                End Get
            End Property

            ''' <summary> D					D					H71:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H71_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 113)
                End Get
            End Property

            ''' <summary> D					D					H72:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H72_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 114)
                End Get
            End Property

            ''' <summary> D					D					H73:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H73_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 115)
                End Get
            End Property

            ''' <summary> D					D					H74:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H74_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 116)
                End Get
            End Property

            ''' <summary> D					D					H75:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H75_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 117)
                End Get
            End Property

            ''' <summary> D					D					H76:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H76_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 118)
                End Get
            End Property

            ''' <summary> D					D					H77:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H77_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 119)
                End Get
            End Property

            ''' <summary> D					D					H78:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H78_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 120)
                End Get
            End Property

            ''' <summary> D					D					H79:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H79_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 121)
                End Get
            End Property

            ''' <summary> D					D					H7A:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H7A_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 122)
                End Get
            End Property

            ''' <summary> D					D					H7B:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H7B_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 123)
                End Get
            End Property

            ''' <summary> D					D					H7C:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H7C_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 124)
                End Get
            End Property

            ''' <summary> D					D					H7D:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H7D_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 125)
                End Get
            End Property

            ''' <summary> D					D					H7E:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H7E_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 126)
                End Get
            End Property

            ''' <summary> D					D					H7F:Motor position history for filtered velocity </summary>
            Public ReadOnly Property H7F_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As MemoryPmacAddress
                Get
                    ' Offset 127 is the last word of the block. Offset 128 would be offset 0 of
                    ' the next motor.
                    Return New MemoryPmacAddress(PmacAddressTypes.D, 128 + 128 * (motor - 1) + 127)
                End Get
            End Property

            ''' <summary> 										Y:or X:or D:			Motor_reference_position </summary
            Public ReadOnly Property Motor_reference_position(ByVal motor As Short) As MemoryPmacAddress Implements IMotorRegisters.Motor_reference_position
                Get
                    ' The turbo map gives no reference position location: the result has type None
                    ' and address 0, as in the older table.
                    Return New MemoryPmacAddress(PmacAddressTypes.None, 0)
                End Get
            End Property
        End Class
    End Class

End Class
