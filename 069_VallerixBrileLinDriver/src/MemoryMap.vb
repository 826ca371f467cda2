Option Explicit On
Option Strict On

Namespace Vallerix.BrileLin.Driver
''' <summary>
''' Turns register names into address strings such as "D:$0020": a one-letter memory prefix, a
''' colon, a dollar sign and a zero-padded uppercase hex number. The ComClass attribute exposes the
''' public members to COM under the three GUIDs declared below.
''' </summary>
<ComClass(MemoryMap.ClassId, MemoryMap.InterfaceId, MemoryMap.EventsId)> _
Public Class MemoryMap

    ''' <summary>
    ''' These GUIDs identify the COM class, its interface and its event interface. Existing COM
    ''' registrations and clients are bound to these values, so changing any of them makes this a
    ''' different COM type for those clients.
    ''' </summary>
    Public Const ClassId As String = "0DDF39C5-9F61-4b7d-BCE9-689E74E7BF82"
    ''' <summary>
    ''' COM clients see MemoryMap's public members, such as MotorRegisters and the two register-map
    ''' fields, through the interface this GUID names. Adding or removing a public member changes
    ''' what is published under an unchanged identifier.
    ''' </summary>
    Public Const InterfaceId As String = "22CC054D-1AE2-4a38-9635-503F2C28F7F1"
    ''' <summary>
    ''' MemoryMap declares no events, so the event interface registered under this GUID has no
    ''' members to raise.
    ''' </summary>
    Public Const EventsId As String = "1000D8B0-3A36-4fce-977E-EC006FD7B139"

    ''' <summary>
    ''' Set only in the constructor. It must not be Nothing: the constructor does not check it, and
    ''' MotorRegisters would throw NullReferenceException on its first read of CpuType.
    ''' </summary>
    Private _controller As Controller

    ''' <summary>
    ''' Only the reference is stored; CpuType is not read here, so it may be set on the controller
    ''' after this object is built.
    ''' </summary>
    Public Sub New(ByRef controller As Controller)
        ' The parameter is ByRef but is only read here, so the caller's variable is never
        ' reassigned. The field keeps a reference to the same Controller object, and
        ' MotorRegisters later reads CpuType from that object rather than from a value captured
        ' now.
        _controller = controller
        ' Both layouts are built up front so MotorRegisters can switch between them on every call
        ' without allocating. Neither map has fields, and every address is computed from the motor
        ' argument alone.
        Pmac1MotorRegisters = New Pmac1.MotorRegisters()
        ' Neither nested MotorRegisters constructor takes the controller, so the order of these
        ' assignments relative to _controller does not matter. The same two instances are returned
        ' on every read of MotorRegisters until a caller replaces a field.
        PmacTurboMotorRegisters = New PmacTurbo.MotorRegisters()
    End Sub

    ''' <summary>
    ''' These are public fields, so callers can reassign them, and MotorRegisters returns whatever
    ''' each one currently holds, including Nothing. The public H-prefixed registers are reachable
    ''' through these fields, which the IMotorRegisters result does not offer.
    ''' </summary>
    Public Pmac1MotorRegisters As Pmac1.MotorRegisters
    ''' <summary>
    ''' This field holds the 128-register layout, whose addresses print with six hex digits, such as
    ''' "D:$000080". Pmac1MotorRegisters prints four, such as "D:$0020", so code comparing strings
    ''' across the two maps must not assume one width.
    ''' </summary>
    Public PmacTurboMotorRegisters As PmacTurbo.MotorRegisters

    ''' <summary>
    ''' CpuType is read on every access, not at construction, so a later change of the controller's
    ''' CPU type makes the next call return the other map. The result is typed as IMotorRegisters,
    ''' which reaches only the privately implemented interface members. The public H-prefixed
    ''' registers need the concrete field.
    ''' </summary>
    Public ReadOnly Property MotorRegisters() As IMotorRegisters
        Get
            ' Selection rests on the numeric order of eCpuType. Any CpuType whose value is greater
            ' than Pmac1 gets the 128-register turbo map, and Pmac1 or any member with a lower
            ' value gets the 60-register map. A new CPU type added to the enum gets its layout
            ' from where its value falls relative to Pmac1.
            If _controller.CpuType > eCpuType.Pmac1 Then
                ' Through this result, the Item member for motor 1 is "D:$000080", the first
                ' address of a 128-register block.
                Return PmacTurboMotorRegisters
            Else
                ' Through this result, the Item member for motor 1 is "D:$0020", offset 32 of a
                ' 60-register block. The same motor number therefore yields a different address
                ' depending on CpuType at the moment of the call.
                Return Pmac1MotorRegisters
            End If
        End Get
    End Property

    ''' <summary>
    ''' Pmac1 and PmacTurbo hold no members of their own. They only separate two classes that share
    ''' the name MotorRegisters. Because MemoryMap also has a property of that name, the nested
    ''' types must be written as Pmac1.MotorRegisters or PmacTurbo.MotorRegisters.
    ''' </summary>
    Public Class Pmac1
        ''' <summary>
        ''' In this map the Hxx part of a public name equals the address for motor 1 (H31 is 49, H3B
        ''' is 59), so other motors add 60 * (motor - 1) to it. Offsets run from 32 to 91, exactly
        ''' 60 values, so an offset outside that range would land in a neighbouring motor's block.
        ''' </summary>
        Public Class MotorRegisters
            Implements IMotorRegisters

            ' The nonturbo memory map layout is based on 60 registers per 
            ' motor. TurboPmac and PmacIV is based on a different layout
            ' which as 128 registers per motor.

            Private ReadOnly Property [get](ByVal motor As Short) As String Implements IMotorRegisters.Item
                Get
                    ' Motor numbers are one-based. Motor 1 gives 32, returned as "D:$0020", and
                    ' motor 2 gives 92, "D:$005C". The arithmetic is Integer rather than Short, so
                    ' large motor numbers do not overflow. Motor 0 gives -28, which X4 renders as
                    ' the two's-complement "FFFFFFE4" instead of a four-digit address.
                    Return "D:" & "$" & Format(32 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Interface members are implemented by private properties, so code holding a
            ''' Pmac1.MotorRegisters reference cannot call them by name. They are reachable only
            ''' through IMotorRegisters, for example via MemoryMap.MotorRegisters. Motor 2 gives 33
            ''' + 60 = 93, "D:$005D".
            ''' </summary>
            Private ReadOnly Property Present_desired_jerk_residual(ByVal motor As Short) _
            As String Implements IMotorRegisters.Present_desired_jerk_residual
                Get
                    ' In the turbo map the same member sits at offset 1, so motor 1 there gives
                    ' "D:$000081" rather than the "D:$0021" computed here.
                    Return "D:" & "$" & Format(33 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' For the interface members at offsets 32 to 46 in this class, the turbo map uses the
            ''' same member at this offset minus 32. Offset 34 here becomes 2 there, and motor 1
            ''' reads "D:$000082". From offset 47 onward no shift of that kind holds.
            ''' </summary>
            Private ReadOnly Property Present_desired_jerk(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_jerk
                Get
                    Return "D:" & "$" & Format(34 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 10 gives 35 + 540 = 575, "D:$023F". Motor 1 gives "D:$0023", and the turbo map
            ''' gives offset 3, "D:$000083".
            ''' </summary>
            Private ReadOnly Property Present_desired_acceleration_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_acceleration_residual
                Get
                    Return "D:" & "$" & Format(35 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Each residual member sits one offset below its whole-value partner: jerk at 33 and
            ''' 34, acceleration at 35 and 36, velocity at 37 and 38, position at 39 and 40.
            ''' </summary>
            Private ReadOnly Property Present_desired_acceleration(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_acceleration
                Get
                    ' Motor 3 gives 36 + 120 = 156, "D:$009C".
                    Return "D:" & "$" & Format(36 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Here the member is a D: entry, and motor 1 gives "D:$0025". The turbo map gives it
            ''' an X: prefix at offset 5, so code reading the address must take the prefix from the
            ''' returned string instead of assuming one per member.
            ''' </summary>
            Private ReadOnly Property Present_desired_velocity_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_velocity_residual
                Get
                    Return "D:" & "$" & Format(37 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property Present_desired_velocity(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_velocity
                Get
                    ' Motor 5 gives 38 + 240 = 278, "D:$0116".
                    Return "D:" & "$" & Format(38 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 39 + 180 = 219, "D:$00DB". The turbo map keeps the D: prefix at offset
            ''' 7.
            ''' </summary>
            Private ReadOnly Property Present_desired_position_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_position_residual
                Get
                    Return "D:" & "$" & Format(39 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property Present_desired_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_position
                Get
                    ' Motor 2 gives 40 + 60 = 100, "D:$0064".
                    Return "D:" & "$" & Format(40 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property Position_feedback_pointer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Position_feedback_pointer
                Get
                    ' X and Y entries may share one number. X:41 here and Y:41 in
                    ' Position_scaling_factor are separate registers, so the prefix is part of the
                    ' address and must be kept with the number. Motor 2 gives 41 + 60 = 101,
                    ' "X:$0065".
                    Return "X:" & "$" & Format(41 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 41 + 120 = 161, "Y:$00A1". Position_feedback_pointer gives "X:$00A1"
            ''' for the same motor, so only the prefix tells the two apart.
            ''' </summary>
            Private ReadOnly Property Position_scaling_factor(ByVal motor As Short) As String _
            Implements IMotorRegisters.Position_scaling_factor
                Get
                    Return "Y:" & "$" & Format(41 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$002A". Its Y: partner at offset 42 is
            ''' Previous_actual_source_position_value, and the turbo map keeps the pair together at
            ''' offset 10.
            ''' </summary>
            Private ReadOnly Property Master_handwheel_register_pointer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Master_handwheel_register_pointer
                Get
                    Return "X:" & "$" & Format(42 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 42 + 60 = 102, "Y:$0066".
            ''' </summary>
            Private ReadOnly Property Previous_actual_source_position_value(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_actual_source_position_value
                Get
                    Return "Y:" & "$" & Format(42 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property Present_actual_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_actual_position
                Get
                    ' Motor 8 gives 43 + 420 = 463, "D:$01CF".
                    Return "D:" & "$" & Format(43 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$002C". The turbo map has this member at offset 12, which keeps the
            ''' shift of 32.
            ''' </summary>
            Private ReadOnly Property Master_handwheel_scale_factor(ByVal motor As Short) As String _
            Implements IMotorRegisters.Master_handwheel_scale_factor
                Get
                    Return "X:" & "$" & Format(44 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 7 gives 44 + 360 = 404, "Y:$0194", three hex digits padded to four.
            ''' </summary>
            Private ReadOnly Property Previous_master_handwheel_source_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_master_handwheel_source_position
                Get
                    Return "Y:" & "$" & Format(44 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property Present_master_handwheel_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_master_handwheel_position
                Get
                    ' Motor 6 gives 45 + 300 = 345, "D:$0159".
                    Return "D:" & "$" & Format(45 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$002E", and the turbo map's offset 14 gives "X:$00008E" for the
            ''' same member.
            ''' </summary>
            Private ReadOnly Property Feedpot_time_base_pointer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Feedpot_time_base_pointer
                Get
                    Return "X:" & "$" & Format(46 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 46 + 60 = 106, "Y:$006A". Offset 46 is the last one at which the shift
            ''' of 32 to the turbo map holds.
            ''' </summary>
            Private ReadOnly Property Servo_extension_timer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Servo_extension_timer
                Get
                    Return "Y:" & "$" & Format(46 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offset 47 is the first interface member that leaves the shift of 32. The turbo map
            ''' has it at 37, not at 15.
            ''' </summary>
            Private ReadOnly Property Previous_net_commanded_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_net_commanded_position
                Get
                    ' Motor 3 gives 47 + 120 = 167, "D:$00A7".
                    Return "D:" & "$" & Format(47 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$0030". The turbo map has this member at offset 15 with the same
            ''' prefix.
            ''' </summary>
            Private ReadOnly Property PID_velocity_feedforward_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_velocity_feedforward_gain
                Get
                    Return "X:" & "$" & Format(48 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' This Y: entry becomes an X: entry at offset 26 in the turbo map, so this member's
            ''' prefix depends on the layout. Motor 1 gives "Y:$0030".
            ''' </summary>
            Private ReadOnly Property Previous_desired_velocity(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_desired_velocity
                Get
                    Return "Y:" & "$" & Format(48 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$0031". The Y: register at 49 is the Default property
            ''' H31_Y_Previous_velocity_position, which the interface does not reach.
            ''' </summary>
            Private ReadOnly Property Velocity_loop_position_address(ByVal motor As Short) As String _
            Implements IMotorRegisters.Velocity_loop_position_address
                Get
                    Return "X:" & "$" & Format(49 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' This is the Default property of Pmac1.MotorRegisters, so regs(motor) on a reference
            ''' of this concrete type returns the Y:49 address, e.g. "Y:$0031" for motor 1. The
            ''' interface Item member is implemented by the private [get] property and is not
            ''' reached this way.
            ''' </summary>
            Default Public ReadOnly Property H31_Y_Previous_velocity_position(ByVal motor As Short) As String
                Get
                    ' Motor 2 gives 49 + 60 = 109, "Y:$006D".
                    Return "Y:" & "$" & Format(49 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 50 + 60 = 110, "X:$006E".
            ''' </summary>
            Private ReadOnly Property Acceleration_feedforward_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.Acceleration_feedforward_gain
                Get
                    Return "X:" & "$" & Format(50 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "Y:$0032". The turbo map keeps the Y: prefix for this member but moves
            ''' it to offset 28.
            ''' </summary>
            Private ReadOnly Property Velocity_loop_scale_factor(ByVal motor As Short) As String _
            Implements IMotorRegisters.Velocity_loop_scale_factor
                Get
                    Return "Y:" & "$" & Format(50 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 51 + 120 = 171, "X:$00AB". The turbo map has this member at offset 29.
            ''' </summary>
            Private ReadOnly Property Present_actual_velocity(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_actual_velocity
                Get
                    Return "X:" & "$" & Format(51 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' This Y: entry becomes X: at offset 18 in the turbo map. Motor 1 gives "Y:$0033".
            ''' </summary>
            Private ReadOnly Property PID_derivative_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_derivative_gain
                Get
                    Return "Y:" & "$" & Format(51 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$0034". Offset 52 also holds PID_position_error_limit as its Y:
            ''' register.
            ''' </summary>
            Private ReadOnly Property PID_deadband_size(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_deadband_size
                Get
                    Return "X:" & "$" & Format(52 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property PID_position_error_limit(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_position_error_limit
                Get
                    ' Motor 2 gives 52 + 60 = 112, "Y:$0070".
                    Return "Y:" & "$" & Format(52 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' This X: entry becomes Y: at offset 26 in the turbo map, where it shares the number
            ''' with Previous_desired_velocity. Motor 1 gives "X:$0035".
            ''' </summary>
            Private ReadOnly Property PID_deadband_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_deadband_gain
                Get
                    Return "X:" & "$" & Format(53 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' This Y: entry becomes X: at offset 31 in the turbo map. Motor 2 gives 53 + 60 = 113,
            ''' "Y:$0071".
            ''' </summary>
            Private ReadOnly Property PID_integral_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_integral_gain
                Get
                    Return "Y:" & "$" & Format(53 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$0036". The turbo map has this member at offset 32 with the same
            ''' prefix.
            ''' </summary>
            Private ReadOnly Property PID_integrated_error_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_integrated_error_residual
                Get
                    Return "X:" & "$" & Format(54 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 5 gives 54 + 240 = 294, "Y:$0126".
            ''' </summary>
            Private ReadOnly Property PID_integration_limit(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_integration_limit
                Get
                    Return "Y:" & "$" & Format(54 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Public members without Implements, like this one, are not part of IMotorRegisters.
            ''' They are reachable only through a reference typed as Pmac1.MotorRegisters. Motor 1
            ''' gives "D:$0037", matching the H37 in the name.
            ''' </summary>
            Public ReadOnly Property H37_D_Integrated_error(ByVal motor As Short) As String
                Get
                    ' Motor 3 gives 55 + 120 = 175, "D:$00AF".
                    Return "D:" & "$" & Format(55 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' The proportional gain is an X: register here and a Y: register at offset 25 in the
            ''' turbo map.
            ''' </summary>
            Private ReadOnly Property PID_proportional_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_proportional_gain
                Get
                    ' Motor 4 gives 56 + 180 = 236, "X:$00EC". H38_Y below uses the same offset 56
                    ' as a public member.
                    Return "X:" & "$" & Format(56 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 56 + 60 = 116, "Y:$0074".
            ''' </summary>
            Public ReadOnly Property H38_Y_Filter_output_DAC_limit(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(56 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$0039". Offset 57 holds only this D: entry.
            ''' </summary>
            Public ReadOnly Property H39_D_Filter_intermediate_values(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(57 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offset 58 has only this X: entry and no Y: partner in the class. Motor 2 gives 58 +
            ''' 60 = 118, "X:$0076".
            ''' </summary>
            Public ReadOnly Property H3A_X_Filter_result(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(58 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$003B". The Y: register at 59 is H3B_Y_Notch_filter_N2_gain.
            ''' </summary>
            Public ReadOnly Property H3B_X_Notch_filter_D2_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(59 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 59 + 120 = 179, "Y:$00B3".
            ''' </summary>
            Public ReadOnly Property H3B_Y_Notch_filter_N2_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(59 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offset 60 equals the stride yet stays inside the motor's block. Motor 2 gives 60 +
            ''' 60 = 120, "X:$0078", within that motor's range of 92 to 151.
            ''' </summary>
            Public ReadOnly Property H3C_X_Notch_filter_D1_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(60 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 60 + 180 = 240, "Y:$00F0".
            ''' </summary>
            Public ReadOnly Property H3C_Y_Notch_filter_N1_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(60 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Interface members do not form a contiguous range; this one sits among public entries
            ''' at offset 61. Motor 4 gives 61 + 180 = 241, "X:$00F1".
            ''' </summary>
            Private ReadOnly Property Motor_servo_status_control_bits(ByVal motor As Short) As String _
            Implements IMotorRegisters.Motor_servo_status_control_bits
                Get
                    Return "X:" & "$" & Format(61 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' This property shares offset 61 with the interface member
            ''' Motor_servo_status_control_bits. Motor 2 gives 61 + 60 = 121, "Y:$0079".
            ''' </summary>
            Public ReadOnly Property H3D_Y_Phase_address_pointer(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(61 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$003E". Its Y: partner at 62 is
            ''' H3E_Y_Number_of_commutation_cycles_per_rev.
            ''' </summary>
            Public ReadOnly Property H3E_X_0_7_Phase_offset(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(62 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 62 + 120 = 182, "Y:$00B6".
            ''' </summary>
            Public ReadOnly Property H3E_Y_Number_of_commutation_cycles_per_rev(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(62 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 63 + 60 = 123, "X:$007B".
            ''' </summary>
            Public ReadOnly Property H3F_X_Magnetization_current(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(63 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "Y:$003F".
            ''' </summary>
            Public ReadOnly Property H3F_Y_Previous_phase_position(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(63 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 5 gives 64 + 240 = 304, "X:$0130".
            ''' </summary>
            Public ReadOnly Property H40_X_Slip_frequency(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(64 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "Y:$0040".
            ''' </summary>
            Public ReadOnly Property H40_Y_Counts_per_Ix70_commutation_cycles(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(64 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offset 65 holds only this D: entry. Motor 2 gives 65 + 60 = 125, "D:$007D".
            ''' </summary>
            Public ReadOnly Property H41_D_Present_phase_position(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(65 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "X:$0042". Its Y: partner at 66 is H42_Y_Phase_advance_gain.
            ''' </summary>
            Public ReadOnly Property H42_X_Phase_advance(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(66 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 66 + 120 = 186, "Y:$00BA".
            ''' </summary>
            Public ReadOnly Property H42_Y_Phase_advance_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(66 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 67 + 60 = 127, "X:$007F".
            ''' </summary>
            Public ReadOnly Property H43_X_Slip_Gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(67 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "Y:$0043".
            ''' </summary>
            Public ReadOnly Property H43_Y_Phased_DAC_amplitude(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(67 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 68 + 180 = 248, "X:$00F8".
            ''' </summary>
            Public ReadOnly Property H44_X_Command_output_address(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(68 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "Y:$0044".
            ''' </summary>
            Public ReadOnly Property H44_Y_Velocity_Phase_Advance_Gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(68 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 69 + 60 = 129, "X:$0081".
            ''' </summary>
            Public ReadOnly Property H45_X_Filter_command_value(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(69 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "Y:$0045".
            ''' </summary>
            Public ReadOnly Property H45_Y_Command_torque_internal_offset(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(69 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offset 70 holds only this D: entry. Motor 3 gives 70 + 120 = 190, "D:$00BE".
            ''' </summary>
            Public ReadOnly Property H46_D_Compensation_correction(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(70 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            Private ReadOnly Property Following_error(ByVal motor As Short) As String _
            Implements IMotorRegisters.Following_error
                Get
                    ' Motor 1 gives "D:$0047", and motor 2 gives 71 + 60 = 131, "D:$0083".
                    Return "D:" & "$" & Format(71 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offset 72 has only this X: entry, and the D: register before it is Following_error.
            ''' Motor 1 gives "X:$0048".
            ''' </summary>
            Public ReadOnly Property H48_X_Friction_feedforward_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(72 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 73 to 91 carry reserved names but still lie inside this motor's block. Every
            ''' property computes its address from its own literal offset, with no shared table, so
            ''' changing one entry's offset moves no other entry.
            ''' </summary>
            Public ReadOnly Property H49_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    ' Motor 2 gives 73 + 60 = 133, "D:$0085".
                    Return "D:" & "$" & Format(73 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$004A".
            ''' </summary>
            Public ReadOnly Property H4A_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(74 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 75 + 120 = 195, "D:$00C3".
            ''' </summary>
            Public ReadOnly Property H4B_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(75 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$004C".
            ''' </summary>
            Public ReadOnly Property H4C_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(76 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 77 + 60 = 137, "D:$0089".
            ''' </summary>
            Public ReadOnly Property H4D_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(77 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 78 + 180 = 258, "D:$0102".
            ''' </summary>
            Public ReadOnly Property H4E_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(78 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$004F".
            ''' </summary>
            Public ReadOnly Property H4F_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(79 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 80 + 60 = 140, "D:$008C".
            ''' </summary>
            Public ReadOnly Property H50_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(80 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$0051".
            ''' </summary>
            Public ReadOnly Property H51_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(81 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 82 + 120 = 202, "D:$00CA".
            ''' </summary>
            Public ReadOnly Property H52_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(82 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$0053".
            ''' </summary>
            Public ReadOnly Property H53_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(83 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 84 + 60 = 144, "D:$0090".
            ''' </summary>
            Public ReadOnly Property H54_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(84 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 5 gives 85 + 240 = 325, "D:$0145".
            ''' </summary>
            Public ReadOnly Property H55_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(85 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$0056".
            ''' </summary>
            Public ReadOnly Property H56_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(86 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 87 + 60 = 147, "D:$0093".
            ''' </summary>
            Public ReadOnly Property H57_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(87 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives "D:$0058".
            ''' </summary>
            Public ReadOnly Property H58_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(88 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 89 + 120 = 209, "D:$00D1".
            ''' </summary>
            Public ReadOnly Property H59_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(89 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 90 + 60 = 150, "D:$0096".
            ''' </summary>
            Public ReadOnly Property H5A_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(90 + ((motor - 1) * 60), "X4")
                End Get
            End Property

            ''' <summary>
            ''' Four hex digits hold this offset up to motor 1091, which gives 91 + 65400 = 65491,
            ''' "$FFD3". Motor 1092 gives 65551, printed as the five digits "$1000F".
            ''' </summary>
            Public ReadOnly Property H5B_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    ' Offset 91 is the last in the block. Motor 1 ends at $005B and motor 2's Item
                    ' address is $005C, one above it. X4 sets only a minimum width, so larger
                    ' values get more digits rather than being cut. Motor 32 ends at 1951,
                    ' "$079F".
                    Return "D:" & "$" & Format(91 + ((motor - 1) * 60), "X4")
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' The turbo block formula is 128 + 128 * (motor - 1) + offset, which equals 128 * motor +
    ''' offset. Unlike the 60-register map, no address here falls below 128 for any motor of 1 or
    ''' more.
    ''' </summary>
    Public Class PmacTurbo
        ''' <summary>
        ''' Unlike the 60-register map, the Hxx part of each public name here is the offset inside
        ''' the motor's block, not an absolute address: H05 is offset 5 and H7F is offset 127. Every
        ''' entry must stay within 0 to 127, because 128 is the start of the next motor's block.
        ''' </summary>
        Public Class MotorRegisters
            Implements IMotorRegisters

            ''' <summary>
            ''' Because this Item implementation is private, its address is reachable only through
            ''' IMotorRegisters. For motor 1 offset 0 gives "D:$000080", the first address of the
            ''' block.
            ''' </summary>
            Private ReadOnly Property [get](ByVal motor As Short) As String Implements IMotorRegisters.Item
                Get
                    ' 128 + 128 * (motor - 1) equals 128 * motor, so motor 1 starts at $000080 and
                    ' motor 2 at $000100. Motor numbers are one-based here as well: motor 0 gives
                    ' offset 0, and a negative motor number gives a negative value that X6 prints
                    ' as eight hex digits, e.g. -128 as "FFFFFF80".
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 0, "X6")
                End Get
            End Property

            ''' <summary>
            ''' The 60-register map has this member at 33, so its motor-1 address there is
            ''' "D:$0021", against "D:$000081" here.
            ''' </summary>
            Private ReadOnly Property Present_desired_jerk_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_jerk_residual
                Get
                    ' Motor 8 gives 1024 + 1 = 1025, "D:$000401".
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 1, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 2 = 130, "D:$000082".
            ''' </summary>
            Private ReadOnly Property Present_desired_jerk(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_jerk
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 2, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 3 = 259, "D:$000103".
            ''' </summary>
            Private ReadOnly Property Present_desired_acceleration_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_acceleration_residual
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 3, "X6")
                End Get
            End Property

            Private ReadOnly Property Present_desired_acceleration(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_acceleration
                Get
                    ' Motor 1 gives 128 + 4 = 132, "D:$000084".
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 4, "X6")
                End Get
            End Property

            Private ReadOnly Property Present_desired_velocity_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_velocity_residual
                Get
                    ' The same interface member can carry a different prefix in each layout. This
                    ' one is X: here but D: in the 60-register map, and it shares offset 5 with
                    ' the Y: entry below. Callers should pass the returned string on whole rather
                    ' than rebuild it from the number.
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 5, "X6")
                End Get
            End Property

            ''' <summary>
            ''' This is the Default property of PmacTurbo.MotorRegisters. Indexing a reference of
            ''' this concrete type as regs(motor) returns this Y: address at offset 5, e.g. 128 + 5
            ''' = 133, "Y:$000085" for motor 1, not the private Item implementation above.
            ''' </summary>
            Default Public ReadOnly Property H05_Y_Motor_backlash_size(ByVal motor As Short) As String
                Get
                    ' Motor 2 gives 256 + 5 = 261, "Y:$000105".
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 5, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 6 = 390, "D:$000186".
            ''' </summary>
            Private ReadOnly Property Present_desired_velocity(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_velocity
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 6, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 7 = 135, "D:$000087".
            ''' </summary>
            Private ReadOnly Property Present_desired_position_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_position_residual
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 7, "X6")
                End Get
            End Property

            Private ReadOnly Property Present_desired_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_desired_position
                Get
                    ' Motor 1 gives 128 + 8 = 136, "D:$000088". The same member is at 40 in the
                    ' 60-register map, "D:$0028" for motor 1.
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 8, "X6")
                End Get
            End Property

            Private ReadOnly Property Position_feedback_pointer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Position_feedback_pointer
                Get
                    ' Motor 1 gives 128 + 9 = 137, "X:$000089". The Y: register at the same offset
                    ' is Position_scaling_factor.
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 9, "X6")
                End Get
            End Property
            ''' <summary>
            ''' Motor 2 gives 256 + 9 = 265, "Y:$000109". The 60-register map has this member as
            ''' Y:41.
            ''' </summary>
            Private ReadOnly Property Position_scaling_factor(ByVal motor As Short) As String _
            Implements IMotorRegisters.Position_scaling_factor
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 9, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 10 = 138, "X:$00008A". Its Y: partner at offset 10 is
            ''' Previous_actual_source_position_value, the same pairing as at 42 in the other map.
            ''' </summary>
            Private ReadOnly Property Master_handwheel_register_pointer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Master_handwheel_register_pointer
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 10, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 10 = 522, "Y:$00020A".
            ''' </summary>
            Private ReadOnly Property Previous_actual_source_position_value(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_actual_source_position_value
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 10, "X6")
                End Get
            End Property

            Private ReadOnly Property Present_actual_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_actual_position
                Get
                    ' Motor 2 gives 256 + 11 = 267, "D:$00010B".
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 11, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 12 = 140, "X:$00008C".
            ''' </summary>
            Private ReadOnly Property Master_handwheel_scale_factor(ByVal motor As Short) As String _
            Implements IMotorRegisters.Master_handwheel_scale_factor
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 12, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 12 = 268, "Y:$00010C".
            ''' </summary>
            Private ReadOnly Property Previous_master_handwheel_source_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_master_handwheel_source_position
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 12, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 13 = 141, "D:$00008D". Offset 13 holds only this D: entry.
            ''' </summary>
            Private ReadOnly Property Present_master_handwheel_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_master_handwheel_position
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 13, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 14 = 398, "X:$00018E".
            ''' </summary>
            Private ReadOnly Property Feedpot_time_base_pointer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Feedpot_time_base_pointer
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 14, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 14 = 142, "Y:$00008E".
            ''' </summary>
            Private ReadOnly Property Servo_extension_timer(ByVal motor As Short) As String _
            Implements IMotorRegisters.Servo_extension_timer
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 14, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 15 = 143, "X:$00008F". The 60-register map has this member at
            ''' 48.
            ''' </summary>
            Private ReadOnly Property PID_velocity_feedforward_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_velocity_feedforward_gain
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 15, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 15 = 271, "Y:$00010F".
            ''' </summary>
            Public ReadOnly Property H0F_Y_Motor_servo_loop_closure_extension(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 15, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 16 holds only this D: entry. Motor 1 gives 128 + 16 = 144, "D:$000090".
            ''' </summary>
            Public ReadOnly Property H10_D_Motor_compensation_position_correction(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 16, "X6")
                End Get
            End Property

            Private ReadOnly Property Following_error(ByVal motor As Short) As String _
            Implements IMotorRegisters.Following_error
                Get
                    ' Motor 4 gives 512 + 17 = 529, "D:$000211". The same member is at offset 71
                    ' in the 60-register map.
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 17, "X6")
                End Get
            End Property


            ''' <summary>
            ''' This X: entry is Y:51 in the 60-register map. Motor 1 gives 128 + 18 = 146,
            ''' "X:$000092".
            ''' </summary>
            Private ReadOnly Property PID_derivative_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_derivative_gain
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 18, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 18 = 274, "Y:$000112".
            ''' </summary>
            Public ReadOnly Property H12_Y_Motor_PID_intermediate_value(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 18, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 19 = 147, "X:$000093". Its Y: partner at 19 is
            ''' Acceleration_feedforward_gain.
            ''' </summary>
            Public ReadOnly Property H13_X_Motor_PID_intermediate_value(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 19, "X6")
                End Get
            End Property

            Private ReadOnly Property Acceleration_feedforward_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.Acceleration_feedforward_gain
                Get
                    ' Acceleration_feedforward_gain is a Y: register in this layout but X: in the
                    ' 60-register map. Interface members also come in a different order here, so
                    ' offsets cannot be carried between the two maps by a fixed shift.
                    ' Present_desired_position moves from 40 to 8, but Following_error moves from
                    ' 71 to 17.
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 19, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 20 = 148, "X:$000094".
            ''' </summary>
            Public ReadOnly Property H14_X_Motor_ESA_UT2_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 20, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 20 = 404, "Y:$000194".
            ''' </summary>
            Public ReadOnly Property H14_Y_Motor_ESA_T2_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 20, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 21 = 277, "X:$000115".
            ''' </summary>
            Public ReadOnly Property H15_X_Motor_ESA_UT3_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 21, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 21 = 149, "Y:$000095".
            ''' </summary>
            Public ReadOnly Property H15_Y_Motor_ESA_T3_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 21, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 22 = 150, "X:$000096".
            ''' </summary>
            Public ReadOnly Property H16_X_Motor_ESA_UT4_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 22, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 22 = 278, "Y:$000116".
            ''' </summary>
            Public ReadOnly Property H16_Y_Motor_ESA_T4_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 22, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 23 = 151, "X:$000097".
            ''' </summary>
            Public ReadOnly Property H17_X_Motor_ESA_UR1_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 23, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 5 gives 640 + 23 = 663, "Y:$000297".
            ''' </summary>
            Public ReadOnly Property H17_Y_Motor_ESA_R1_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 23, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 24 = 152, "X:$000098".
            ''' </summary>
            Public ReadOnly Property H18_X_Motor_ESA_UR2_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 24, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 24 = 280, "Y:$000118".
            ''' </summary>
            Public ReadOnly Property H18_Y_Motor_ESA_R2_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 24, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 25 = 153, "X:$000099". Its Y: partner at 25 is the interface
            ''' member PID_proportional_gain.
            ''' </summary>
            Public ReadOnly Property H19_X_Motor_ESA_UR3_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 25, "X6")
                End Get
            End Property

            ''' <summary>
            ''' In the 60-register map this member is X:56, so both its prefix and its offset differ
            ''' between layouts.
            ''' </summary>
            Private ReadOnly Property PID_proportional_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_proportional_gain
                Get
                    ' Motor 2 gives 256 + 25 = 281, "Y:$000119". The X: register at offset 25 is
                    ' the public H19 entry, so one number can hold an interface member and a
                    ' public member.
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 25, "X6")
                End Get
            End Property

            ''' <summary>
            ''' This X: entry is Y:48 in the 60-register map. Motor 1 gives 128 + 26 = 154,
            ''' "X:$00009A".
            ''' </summary>
            Private ReadOnly Property Previous_desired_velocity(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_desired_velocity
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 26, "X6")
                End Get
            End Property

            ''' <summary>
            ''' This Y: entry is X:53 in the 60-register map. Motor 2 gives 256 + 26 = 282,
            ''' "Y:$00011A".
            ''' </summary>
            Private ReadOnly Property PID_deadband_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_deadband_gain
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 26, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 27 = 155, "X:$00009B".
            ''' </summary>
            Private ReadOnly Property Velocity_loop_position_address(ByVal motor As Short) As String _
            Implements IMotorRegisters.Velocity_loop_position_address
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 27, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 27 = 411, "Y:$00019B". This member keeps its Y: prefix from the
            ''' 60-register map, where it is at 52.
            ''' </summary>
            Private ReadOnly Property PID_position_error_limit(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_position_error_limit
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 27, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 28 = 156, "X:$00009C".
            ''' </summary>
            Private ReadOnly Property PID_deadband_size(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_deadband_size
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 28, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 28 = 284, "Y:$00011C".
            ''' </summary>
            Private ReadOnly Property Velocity_loop_scale_factor(ByVal motor As Short) As String _
            Implements IMotorRegisters.Velocity_loop_scale_factor
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 28, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 29 = 157, "X:$00009D". The 60-register map has this member at
            ''' 51.
            ''' </summary>
            Private ReadOnly Property Present_actual_velocity(ByVal motor As Short) As String _
            Implements IMotorRegisters.Present_actual_velocity
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 29, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 29 = 541, "Y:$00021D".
            ''' </summary>
            Public ReadOnly Property H1D_Y_Motor_previous_velocity_loop_source_position(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 29, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 30 holds only this D: entry. Motor 1 gives 128 + 30 = 158, "D:$00009E".
            ''' </summary>
            Public ReadOnly Property H1E_D_Motor_PID_integrated_position_error(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 30, "X6")
                End Get
            End Property

            ''' <summary>
            ''' This X: entry is Y:53 in the 60-register map.
            ''' </summary>
            Private ReadOnly Property PID_integral_gain(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_integral_gain
                Get
                    ' Motor 2 gives 256 + 31 = 287, "X:$00011F".
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 31, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 31 = 159, "Y:$00009F".
            ''' </summary>
            Private ReadOnly Property PID_integration_limit(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_integration_limit
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 31, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 32 = 160, "X:$0000A0".
            ''' </summary>
            Private ReadOnly Property PID_integrated_error_residual(ByVal motor As Short) As String _
            Implements IMotorRegisters.PID_integrated_error_residual
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 32, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 32 = 288, "Y:$000120".
            ''' </summary>
            Public ReadOnly Property H20_Y_Motor_PID_N1_notch_filter_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 32, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 33 = 161, "X:$0000A1". H21_X, H22_X and H23_X carry the same
            ''' descriptive name but are three separate registers at 33, 34 and 35.
            ''' </summary>
            Public ReadOnly Property H21_X_Motor_PID_intermediate_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 33, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 33 = 417, "Y:$0001A1".
            ''' </summary>
            Public ReadOnly Property H21_Y_Motor_PID_N2_notch_filter_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 33, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 34 = 162, "X:$0000A2".
            ''' </summary>
            Public ReadOnly Property H22_X_Motor_PID_intermediate_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 34, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 34 = 290, "Y:$000122".
            ''' </summary>
            Public ReadOnly Property H22_Y_Motor_PID_D1_notch_filter_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 34, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 35 = 163, "X:$0000A3".
            ''' </summary>
            Public ReadOnly Property H23_X_Motor_PID_intermediate_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 35, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 6 gives 768 + 35 = 803, "Y:$000323".
            ''' </summary>
            Public ReadOnly Property H23_Y_Motor_PID_D2_notch_filter_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 35, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 36 = 164, "X:$0000A4".
            ''' </summary>
            Public ReadOnly Property H24_X_Motor_ESA_GS_scale_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 36, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 36 = 292, "Y:$000124".
            ''' </summary>
            Public ReadOnly Property H24_Y_Motor_ESA_H0_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 36, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 37 is a D: entry taken by this interface member, so no H25 property exists.
            ''' Motor 1 gives 128 + 37 = 165, "D:$0000A5".
            ''' </summary>
            Private ReadOnly Property Previous_net_commanded_position(ByVal motor As Short) As String _
            Implements IMotorRegisters.Previous_net_commanded_position
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 37, "X6")
                End Get
            End Property


            ''' <summary>
            ''' Motor 1 gives 128 + 38 = 166, "X:$0000A6".
            ''' </summary>
            Public ReadOnly Property H26_X_Motor_ESA_H1_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 38, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 38 = 422, "Y:$0001A6".
            ''' </summary>
            Public ReadOnly Property H26_Y_Motor_ESA_K0_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 38, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 39 = 167, "X:$0000A7".
            ''' </summary>
            Public ReadOnly Property H27_X_Motor_ESA_UK1_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 39, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 39 = 295, "Y:$000127".
            ''' </summary>
            Public ReadOnly Property H27_Y_Motor_ESA_K1_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 39, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 40 = 168, "X:$0000A8".
            ''' </summary>
            Public ReadOnly Property H28_X_Motor_ESA_UK2_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 40, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 40 = 552, "Y:$000228".
            ''' </summary>
            Public ReadOnly Property H28_Y_Motor_ESA_K2_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 40, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 41 = 169, "X:$0000A9".
            ''' </summary>
            Public ReadOnly Property H29_X_Motor_ESA_UK3_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 41, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 41 = 297, "Y:$000129".
            ''' </summary>
            Public ReadOnly Property H29_Y_Motor_ESA_K3_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 41, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 42 = 170, "X:$0000AA".
            ''' </summary>
            Public ReadOnly Property H2A_X_Motor_ESA_UL1_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 42, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 42 = 426, "Y:$0001AA".
            ''' </summary>
            Public ReadOnly Property H2A_Y_Motor_ESA_L1_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 42, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 43 = 171, "X:$0000AB".
            ''' </summary>
            Public ReadOnly Property H2B_X_Motor_ESA_UL2_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 43, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 43 = 299, "Y:$00012B".
            ''' </summary>
            Public ReadOnly Property H2B_Y_Motor_ESA_L2_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 43, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 44 = 172, "X:$0000AC".
            ''' </summary>
            Public ReadOnly Property H2C_X_Motor_ESA_UL3_term(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 44, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 5 gives 640 + 44 = 684, "Y:$0002AC".
            ''' </summary>
            Public ReadOnly Property H2C_Y_Motor_ESA_L3_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 44, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 45 = 173, "X:$0000AD".
            ''' </summary>
            Public ReadOnly Property H2D_X_Motor_ESA_KS_scale_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 45, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 45 = 301, "Y:$00012D".
            ''' </summary>
            Public ReadOnly Property H2D_Y_Motor_jog_move_delay_time(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 45, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 46 = 174, "X:$0000AE".
            ''' </summary>
            Public ReadOnly Property H2E_X_Motor_PID_filter_result(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 46, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 46 = 430, "Y:$0001AE".
            ''' </summary>
            Public ReadOnly Property H2E_Y_Motor_PID_command_output_limit(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 46, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 47 = 175, "X:$0000AF".
            ''' </summary>
            Public ReadOnly Property H2F_X_Motor_flag_address(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 47, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 47 = 303, "Y:$00012F".
            ''' </summary>
            Public ReadOnly Property H2F_Y_Motor_flag_control_bits(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 47, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 48 = 176, "X:$0000B0", and motor 3 gives 384 + 48 = 432,
            ''' "X:$0001B0". In the 60-register map the same member is at 61, so motor 1 there is
            ''' "X:$003D".
            ''' </summary>
            Private ReadOnly Property Motor_servo_status_control_bits(ByVal motor As Short) As String _
            Implements IMotorRegisters.Motor_servo_status_control_bits
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 48, "X6")
                End Get
            End Property

            ''' <summary>
            ''' This property shares offset 48 with the interface member
            ''' Motor_servo_status_control_bits. Motor 2 gives 256 + 48 = 304, "Y:$000130".
            ''' </summary>
            Public ReadOnly Property H30_Y_Motor_phase_address_pointer(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 48, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 49 = 177, "X:$0000B1". The H31 in this name is an offset, while
            ''' H31 in the 60-register map names the absolute motor-1 address Y:$0031.
            ''' </summary>
            Public ReadOnly Property H31_X_Motor_block_execution_pointer(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 49, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 49 = 305, "Y:$000131".
            ''' </summary>
            Public ReadOnly Property H31_Y_Motor_friction_feedforward_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 49, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 50 = 178, "X:$0000B2".
            ''' </summary>
            Public ReadOnly Property H32_X_Motor_number_of_commutation_cycles(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 50, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 50 = 434, "Y:$0001B2".
            ''' </summary>
            Public ReadOnly Property H32_Y_Motor_previous_phase_position(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 50, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 51 = 179, "X:$0000B3".
            ''' </summary>
            Public ReadOnly Property H33_X_Motor_B_phase_bias(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 51, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 51 = 307, "Y:$000133".
            ''' </summary>
            Public ReadOnly Property H33_Y_Motor_A_phase_bias(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 51, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 52 holds only this D: entry. Motor 1 gives 128 + 52 = 180, "D:$0000B4".
            ''' </summary>
            Public ReadOnly Property H34_D_Motor_present_phase_position(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 52, "X6")
                End Get
            End Property


            ''' <summary>
            ''' Motor 1 gives 128 + 53 = 181, "X:$0000B5".
            ''' </summary>
            Public ReadOnly Property H35_X_Motor_counts_per_Ixx70_commutation_cycles(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 53, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 53 = 309, "Y:$000135".
            ''' </summary>
            Public ReadOnly Property H35_Y_Motor_phase_offset(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 53, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 54 = 182, "X:$0000B6".
            ''' </summary>
            Public ReadOnly Property H36_X_Motor_ADC_mask_word(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 54, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 54 = 566, "Y:$000236".
            ''' </summary>
            Public ReadOnly Property H36_Y_Motor_ADC_address(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 54, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 55 = 183, "X:$0000B7".
            ''' </summary>
            Public ReadOnly Property H37_X_Motor_slip_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 55, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 55 = 311, "Y:$000137".
            ''' </summary>
            Public ReadOnly Property H37_Y_Motor_estimated_rotor_magnetization_current(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 55, "X6")
                End Get
            End Property

            ''' <summary>
            ''' H38_X and H38_Y carry the same descriptive name but are separate registers at offset
            ''' 56. Motor 1 gives 128 + 56 = 184, "X:$0000B8".
            ''' </summary>
            Public ReadOnly Property H38_X_Motor_commanded_quadrature_current(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 56, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 56 = 440, "Y:$0001B8".
            ''' </summary>
            Public ReadOnly Property H38_Y_Motor_commanded_quadrature_current(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 56, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 57 = 185, "X:$0000B9".
            ''' </summary>
            Public ReadOnly Property H39_X_Motor_actual_quadrature_current(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 57, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 57 = 313, "Y:$000139".
            ''' </summary>
            Public ReadOnly Property H39_Y_Motor_actual_direct_current(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 57, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 58 = 186, "X:$0000BA".
            ''' </summary>
            Public ReadOnly Property H3A_X_Motor_current_loop_back_path_proportional_gain(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 58, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 58 = 314, "Y:$00013A".
            ''' </summary>
            Public ReadOnly Property H3A_Y_Motor_current_loop_forward_path_proportional_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 58, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 59 = 187, "X:$0000BB".
            ''' </summary>
            Public ReadOnly Property H3B_X_Motor_commutation_table_pointer(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 59, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 59 = 443, "Y:$0001BB".
            ''' </summary>
            Public ReadOnly Property H3B_Y_Motor_current_loop_integral_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 59, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 60 = 188, "X:$0000BC".
            ''' </summary>
            Public ReadOnly Property H3C_X_Motor_quadrature_current_loop_integrator_output(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 60, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 60 = 316, "Y:$00013C".
            ''' </summary>
            Public ReadOnly Property H3C_Y_Motor_direct_current_loop_integrator_output(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 60, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 61 = 189, "X:$0000BD".
            ''' </summary>
            Public ReadOnly Property H3D_X_Motor_commutation_table_pointer_offset(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 61, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 5 gives 640 + 61 = 701, "Y:$0002BD".
            ''' </summary>
            Public ReadOnly Property H3D_Y_Motor_PWM_scale_factor(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 61, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 62 = 190, "X:$0000BE".
            ''' </summary>
            Public ReadOnly Property H3E_X_Motor_command_output_address(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 62, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 62 = 318, "Y:$00013E".
            ''' </summary>
            Public ReadOnly Property H3E_Y_Motor_delay_compensation_gain(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 62, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 63 = 191, "X:$0000BF".
            ''' </summary>
            Public ReadOnly Property H3F_X_Motor_Quadrature_torque_command_value(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 63, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 63 = 319, "Y:$00013F".
            ''' </summary>
            Public ReadOnly Property H3F_Y_Motor_Quadrature_torque_command_bias(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 63, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 64 = 192, "X:$0000C0".
            ''' </summary>
            Public ReadOnly Property H40_X_Motor_fatal_following_error_limit(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 64, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 64 = 448, "Y:$0001C0".
            ''' </summary>
            Public ReadOnly Property H40_Y_Motor_status_bits(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 64, "X6")
                End Get
            End Property

            ''' <summary>
            ''' In this map each address number is used either by a single D or L entry or by an X
            ''' and Y pair, never by both kinds. Offset 65 is L only, while offset 64 carries an X
            ''' and a Y register. Motor 1 here gives 128 + 65 = 193, "L:$0000C1".
            ''' </summary>
            Public ReadOnly Property H41_L_Motor_jog_speed(ByVal motor As Short) As String
                Get
                    ' Motor 2 gives 256 + 65 = 321, "L:$000141".
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 65, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 66 = 194, "L:$0000C2".
            ''' </summary>
            Public ReadOnly Property H42_L_Motor_jog_max_acceleration(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 66, "X6")
                End Get
            End Property


            ''' <summary>
            ''' Motor 1 gives 128 + 67 = 195, "X:$0000C3".
            ''' </summary>
            Public ReadOnly Property H43_X_Motor_jog_home_S_curve_time(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 67, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 67 = 323, "Y:$000143".
            ''' </summary>
            Public ReadOnly Property H43_Y_Motor_jog_home_acceleration_time(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 67, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 68 is another L-only entry. Motor 1 gives 128 + 68 = 196, "L:$0000C4".
            ''' </summary>
            Public ReadOnly Property H44_L_Motor_limit_abort_acceleration(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 68, "X6")
                End Get
            End Property


            ''' <summary>
            ''' Motor 1 gives 128 + 69 = 197, "X:$0000C5".
            ''' </summary>
            Public ReadOnly Property H45_X_Motor_in_position_band(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 69, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 69 = 325, "Y:$000145".
            ''' </summary>
            Public ReadOnly Property H45_Y_Motor_warning_following_error_limit(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 69, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 70, 71 and 72 are consecutive D entries. Motor 1 gives 128 + 70 = 198,
            ''' "D:$0000C6".
            ''' </summary>
            Public ReadOnly Property H46_D_Motor_target_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 70, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 71 = 327, "D:$000147".
            ''' </summary>
            Public ReadOnly Property H47_D_Motor_target_position(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 71, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 72 = 200, "D:$0000C8".
            ''' </summary>
            Public ReadOnly Property H48_D_Motor_delta_target_position(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 72, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 73, 74 and 75 are consecutive L registers, none with an X or Y partner.
            ''' Motor 1 gives 128 + 73 = 201, "L:$0000C9".
            ''' </summary>
            Public ReadOnly Property H49_L_Motor_delta_position(ByVal motor As Short) As String
                Get
                    ' Motor 2 gives 256 + 73 = 329, "L:$000149".
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 73, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 74 = 202, "L:$0000CA".
            ''' </summary>
            Public ReadOnly Property H4A_L_Motor_maximum_velocity(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 74, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 75 = 459, "L:$0001CB".
            ''' </summary>
            Public ReadOnly Property H4B_L_Motor_maximum_acceleration(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 75, "X6")
                End Get
            End Property


            ''' <summary>
            ''' Motor 1 gives 128 + 76 = 204, "D:$0000CC".
            ''' </summary>
            Public ReadOnly Property H4C_D_Motor_position_bias(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 76, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 77 = 205, "X:$0000CD".
            ''' </summary>
            Public ReadOnly Property H4D_X_Motor_home_offset_position(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 77, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 77 = 333, "Y:$00014D".
            ''' </summary>
            Public ReadOnly Property H4D_Y_Motor_I_variable_bits(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 77, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 78 = 206, "X:$0000CE".
            ''' </summary>
            Public ReadOnly Property H4E_X_Motor_phase_finding_parameters(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 78, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 78 = 590, "Y:$00024E".
            ''' </summary>
            Public ReadOnly Property H4E_Y_Motor_encoder_home_capture_position_offset(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 78, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 79 to 82 are four consecutive L entries. Motor 1 gives 128 + 79 = 207,
            ''' "L:$0000CF".
            ''' </summary>
            Public ReadOnly Property H4F_L_Motor_X_U_A_B_C_Axis_coefficient(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 79, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 80 = 336, "L:$000150".
            ''' </summary>
            Public ReadOnly Property H50_L_Motor_Y_V_Axis_coefficient(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 80, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 81 = 209, "L:$0000D1".
            ''' </summary>
            Public ReadOnly Property H51_L_Motor_Z_W_Axis_coefficient(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 81, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 82 = 466, "L:$0001D2".
            ''' </summary>
            Public ReadOnly Property H52_L_Motor_axis_offset(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 82, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 83 = 211, "X:$0000D3".
            ''' </summary>
            Public ReadOnly Property H53_X_Motor_in_position_scan_counter(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 83, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 83 = 339, "Y:$000153".
            ''' </summary>
            Public ReadOnly Property H53_Y_Motor_in_position_number_of_scans(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 83, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 84 = 212, "X:$0000D4".
            ''' </summary>
            Public ReadOnly Property H54_X_Motor_power_on_phase_position_offset(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 84, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 84 = 340, "Y:$000154".
            ''' </summary>
            Public ReadOnly Property H54_Y_Motor_multiple_resolver_gear_ratios(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 84, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 85 = 213, "X:$0000D5".
            ''' </summary>
            Public ReadOnly Property H55_X_Motor_power_on_phase_position_format(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 85, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 85 = 469, "Y:$0001D5".
            ''' </summary>
            Public ReadOnly Property H55_Y_Motor_power_on_phase_position_address(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 85, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 86 = 214, "X:$0000D6".
            ''' </summary>
            Public ReadOnly Property H56_X_Motor_power_on_servo_position_format(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 86, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 86 = 342, "Y:$000156".
            ''' </summary>
            Public ReadOnly Property H56_Y_Motor_power_on_servo_position_address(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 86, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 87 = 215, "D:$0000D7".
            ''' </summary>
            Public ReadOnly Property H57_D_Motor_variable_jog_position_distance(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 87, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 88 = 216, "X:$0000D8".
            ''' </summary>
            Public ReadOnly Property H58_X_Motor_I2T_time_value(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 88, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 88 = 344, "Y:$000158".
            ''' </summary>
            Public ReadOnly Property H58_Y_Motor_trigger_capture_position(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 88, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 89 = 217, "X:$0000D9".
            ''' </summary>
            Public ReadOnly Property H59_X_Motor_continuous_current_limit(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 89, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 89 = 601, "Y:$000259".
            ''' </summary>
            Public ReadOnly Property H59_Y_Motor_integrated_current_limit(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 89, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 90 = 218, "D:$0000DA".
            ''' </summary>
            Public ReadOnly Property H5A_D_Motor_integrated_current_value(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 90, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 91 is an L entry between D entries at 90 and 92. Motor 1 gives 128 + 91 =
            ''' 219, "L:$0000DB".
            ''' </summary>
            Public ReadOnly Property H5B_L_Motor_homing_speed(ByVal motor As Short) As String
                Get
                    Return "L:" & "$" & Format(128 + (128 * (motor - 1)) + 91, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 92 to 94 are consecutive D entries. Motor 1 gives 128 + 92 = 220,
            ''' "D:$0000DC".
            ''' </summary>
            Public ReadOnly Property H5C_D_Motor_positive_software_position_limit(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 92, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 93 = 349, "D:$00015D".
            ''' </summary>
            Public ReadOnly Property H5D_D_Motor_negative_software_position_limit(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 93, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 94 = 222, "D:$0000DE".
            ''' </summary>
            Public ReadOnly Property H5E_D_Motor_position_rollover_range(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 94, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 95 = 223, "X:$0000DF".
            ''' </summary>
            Public ReadOnly Property H5F_X_Motor_backlash_slew_rate(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 95, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 95 = 351, "Y:$00015F".
            ''' </summary>
            Public ReadOnly Property H5F_Y_Motor_backlash_hysteresis(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 95, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 96 = 224, "D:$0000E0".
            ''' </summary>
            Public ReadOnly Property H60_D_Motor_backlash_saved_position(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 96, "X6")
                End Get
            End Property

            ''' <summary>
            ''' H61_X and the Default property H05_Y carry the same descriptive name but are
            ''' distinct registers, X:97 and Y:5. Motor 1 gives 128 + 97 = 225, "X:$0000E1".
            ''' </summary>
            Public ReadOnly Property H61_X_Motor_backlash_size(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 97, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 97 = 353, "Y:$000161".
            ''' </summary>
            Public ReadOnly Property H61_Y_Motor_present_backlash(ByVal motor As Short) As String
                Get
                    Return "Y:" & "$" & Format(128 + (128 * (motor - 1)) + 97, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 98 has only this X: entry and no Y: partner. Motor 1 gives 128 + 98 = 226,
            ''' "X:$0000E2".
            ''' </summary>
            Public ReadOnly Property H62_X_Motor_software_position_limit_offset(ByVal motor As Short) As String
                Get
                    Return "X:" & "$" & Format(128 + (128 * (motor - 1)) + 98, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 99 to 106 are reserved D entries. Motor 1 gives 128 + 99 = 227, "D:$0000E3".
            ''' </summary>
            Public ReadOnly Property H63_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 99, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 100 = 356, "D:$000164".
            ''' </summary>
            Public ReadOnly Property H64_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 100, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 101 = 229, "D:$0000E5".
            ''' </summary>
            Public ReadOnly Property H65_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 101, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 102 = 486, "D:$0001E6".
            ''' </summary>
            Public ReadOnly Property H66_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 102, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 103 = 231, "D:$0000E7".
            ''' </summary>
            Public ReadOnly Property H67_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 103, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 104 = 360, "D:$000168".
            ''' </summary>
            Public ReadOnly Property H68_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 104, "X6")
                End Get
            End Property


            ''' <summary>
            ''' Motor 1 gives 128 + 105 = 233, "D:$0000E9".
            ''' </summary>
            Public ReadOnly Property H69_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 105, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 106 = 362, "D:$00016A".
            ''' </summary>
            Public ReadOnly Property H6A_D_Reserved_for_future_use(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 106, "X6")
                End Get
            End Property

            ''' <summary>
            ''' The next entry is at offset 111 ($6F), so offsets 108 to 110 ($6C to $6E) have no
            ''' property in this class.
            ''' </summary>
            Public ReadOnly Property H6B_D_Motor_spline_table(ByVal motor As Short) As String
                Get
                    ' Motor 1 gives 128 + 107 = 235, "D:$0000EB".
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 107, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offset 111 follows the gap after 107. Motor 1 gives 128 + 111 = 239, "D:$0000EF".
            ''' </summary>
            Public ReadOnly Property H6F_D_Motor_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 111, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Offsets 112 to 127 are sixteen D entries with one descriptive name, told apart only
            ''' by offset. Motor 1 gives 128 + 112 = 240, "D:$0000F0".
            ''' </summary>
            Public ReadOnly Property H70_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 112, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 113 = 369, "D:$000171".
            ''' </summary>
            Public ReadOnly Property H71_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 113, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 114 = 242, "D:$0000F2".
            ''' </summary>
            Public ReadOnly Property H72_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 114, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 115 = 499, "D:$0001F3".
            ''' </summary>
            Public ReadOnly Property H73_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 115, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 116 = 244, "D:$0000F4".
            ''' </summary>
            Public ReadOnly Property H74_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 116, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 117 = 373, "D:$000175".
            ''' </summary>
            Public ReadOnly Property H75_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 117, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 118 = 246, "D:$0000F6".
            ''' </summary>
            Public ReadOnly Property H76_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 118, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 4 gives 512 + 119 = 631, "D:$000277".
            ''' </summary>
            Public ReadOnly Property H77_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 119, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 120 = 248, "D:$0000F8".
            ''' </summary>
            Public ReadOnly Property H78_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 120, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 121 = 377, "D:$000179".
            ''' </summary>
            Public ReadOnly Property H79_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 121, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 122 = 250, "D:$0000FA".
            ''' </summary>
            Public ReadOnly Property H7A_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 122, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 3 gives 384 + 123 = 507, "D:$0001FB".
            ''' </summary>
            Public ReadOnly Property H7B_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 123, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 124 = 252, "D:$0000FC".
            ''' </summary>
            Public ReadOnly Property H7C_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 124, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 2 gives 256 + 125 = 381, "D:$00017D".
            ''' </summary>
            Public ReadOnly Property H7D_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 125, "X6")
                End Get
            End Property

            ''' <summary>
            ''' Motor 1 gives 128 + 126 = 254, "D:$0000FE".
            ''' </summary>
            Public ReadOnly Property H7E_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 126, "X6")
                End Get
            End Property

            ''' <summary>
            ''' The largest Short motor number, 32767, gives 128 * 32767 + 127 = 4194303, "$3FFFFF".
            ''' Six digits therefore hold this offset for every positive motor number.
            ''' </summary>
            Public ReadOnly Property H7F_D_Motor_position_history_for_filtered_velocity(ByVal motor As Short) As String
                Get
                    ' Offset 127 is the last in the block. Motor 1 ends at $0000FF and motor 2
                    ' begins at $000100, so any offset of 128 or more would address the next
                    ' motor. X6 sets only a minimum width: motor 32 ends at 4223, "$00107F".
                    Return "D:" & "$" & Format(128 + (128 * (motor - 1)) + 127, "X6")
                End Get
            End Property

        End Class
    End Class
End Class
End Namespace
