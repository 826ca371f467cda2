Partial Public Class MemoryMap
    Partial Public Class PmacPower

        ''' <summary>
        ''' The other motor registers for Ppower CPU types. A residual has no element of its own on
        ''' this CPU (its values are not split in two words), so it names the element of its value.
        ''' </summary>
        Partial Public Class MotorRegisters
            ''' <summary>
            ''' Each getter builds the text Motor[x].&lt;element&gt;.a, with x turned into decimal
            ''' digits by the &amp; operator, and wraps it in a new MemoryPmacAddress on every read.
            ''' For x = 3 this one gives Motor[3].TimeLeft.a. No range check is made on x, so any
            ''' Short, negative ones included, goes into the text as it is.
            ''' </summary>
            Public ReadOnly Property Time_left_in_move(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Time_left_in_move
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].TimeLeft.a")
                End Get
            End Property
            ''' <summary>
            ''' Uses the same element as Present_desired_jerk below: for x = 1 both give
            ''' Motor[1].DesJerk.a.
            ''' </summary>
            Public ReadOnly Property Present_desired_jerk_residual(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_jerk_residual
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesJerk.a")
                End Get
            End Property
            Public ReadOnly Property Present_desired_jerk(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_jerk
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesJerk.a")
                End Get
            End Property
            ''' <summary>
            ''' Shares Motor[x].DesAcc.a with Present_desired_acceleration, following the residual
            ''' rule of this class.
            ''' </summary>
            Public ReadOnly Property Present_desired_acceleration_residual(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_acceleration_residual
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesAcc.a")
                End Get
            End Property
            Public ReadOnly Property Present_desired_acceleration(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_acceleration
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesAcc.a")
                End Get
            End Property
            ''' <summary>
            ''' Motor[x].DesVel.a is returned by three properties here: this residual,
            ''' Present_desired_velocity and Previous_desired_velocity.
            ''' </summary>
            Public ReadOnly Property Present_desired_velocity_residual(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_velocity_residual
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesVel.a")
                End Get
            End Property
            Public ReadOnly Property Present_desired_velocity(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_velocity
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesVel.a")
                End Get
            End Property
            ''' <summary>
            ''' Points at Motor[x].DesPos.a, the element of the desired position value itself.
            ''' </summary>
            Public ReadOnly Property Present_desired_position_residual(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_desired_position_residual
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesPos.a")
                End Get
            End Property
            ''' <summary>
            ''' Uses element pEnc. Velocity_loop_position_address below uses the distinct element
            ''' pEnc2, so the two are read from separate places.
            ''' </summary>
            Public ReadOnly Property Position_feedback_pointer(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Position_feedback_pointer
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].pEnc.a")
                End Get
            End Property
            ''' <summary>
            ''' Element PosSf. Its velocity-loop counterpart below is Pos2Sf.
            ''' </summary>
            Public ReadOnly Property Position_scaling_factor(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Position_scaling_factor
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].PosSf.a")
                End Get
            End Property
            ''' <summary>
            ''' Element pMasterEnc. The handwheel scale factor and positions below use MasterPosSf
            ''' and MasterPos.
            ''' </summary>
            Public ReadOnly Property Master_handwheel_register_pointer(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Master_handwheel_register_pointer
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].pMasterEnc.a")
                End Get
            End Property
            ''' <summary>
            ''' Maps to element ActPos. The word previous in the name has no separate element of its
            ''' own here.
            ''' </summary>
            Public ReadOnly Property Previous_actual_source_position_value(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_actual_source_position_value
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].ActPos.a")
                End Get
            End Property
            Public ReadOnly Property Master_handwheel_scale_factor(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Master_handwheel_scale_factor
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].MasterPosSf.a")
                End Get
            End Property
            ''' <summary>
            ''' The previous and present handwheel positions both give Motor[x].MasterPos.a, so for
            ''' x = 2 each returns Motor[2].MasterPos.a.
            ''' </summary>
            Public ReadOnly Property Previous_master_handwheel_source_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_master_handwheel_source_position
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].MasterPos.a")
                End Get
            End Property
            Public ReadOnly Property Present_master_handwheel_position(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_master_handwheel_position
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].MasterPos.a")
                End Get
            End Property
            ''' <summary>
            ''' Element pDesTimeBase. Like every address in this class it lies under Motor[x]; none
            ''' here addresses anything outside the motor.
            ''' </summary>
            Public ReadOnly Property Feedpot_time_base_pointer(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Feedpot_time_base_pointer
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].pDesTimeBase.a")
                End Get
            End Property
            ''' <summary>
            ''' Element Stime, directly under Motor[x].
            ''' </summary>
            Public ReadOnly Property Servo_extension_timer(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Servo_extension_timer
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Stime.a")
                End Get
            End Property
            ''' <summary>
            ''' The servo gains (Kvff, Kaff, Kvfb, Kbreak, Ki, Kp) and the elements IntegRes, MaxInt
            ''' and BreakPosErr sit one level deeper, under Motor[x].Servo. The other elements sit
            ''' directly under Motor[x].
            ''' </summary>
            Public ReadOnly Property PID_velocity_feedforward_gain(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_velocity_feedforward_gain
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.Kvff.a")
                End Get
            End Property
            ''' <summary>
            ''' Returns the same Motor[x].DesVel.a as Present_desired_velocity, so the previous and
            ''' present desired velocity read one element.
            ''' </summary>
            Public ReadOnly Property Previous_desired_velocity(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Previous_desired_velocity
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].DesVel.a")
                End Get
            End Property
            Public ReadOnly Property Velocity_loop_position_address(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Velocity_loop_position_address
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].pEnc2.a")
                End Get
            End Property
            ''' <summary>
            ''' Element Servo.Kaff, beside the Servo.Kvff of the velocity feedforward gain above.
            ''' </summary>
            Public ReadOnly Property Acceleration_feedforward_gain(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Acceleration_feedforward_gain
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.Kaff.a")
                End Get
            End Property
            ''' <summary>
            ''' Element Pos2Sf, paired with pEnc2 above as PosSf is paired with pEnc.
            ''' </summary>
            Public ReadOnly Property Velocity_loop_scale_factor(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Velocity_loop_scale_factor
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Pos2Sf.a")
                End Get
            End Property
            ''' <summary>
            ''' Element ActVel. For x = 4 the text is Motor[4].ActVel.a.
            ''' </summary>
            Public ReadOnly Property Present_actual_velocity(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Present_actual_velocity
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].ActVel.a")
                End Get
            End Property
            ''' <summary>
            ''' This property returns element Servo.Kvfb, so code that writes a derivative gain
            ''' through the interface writes that element.
            ''' </summary>
            Public ReadOnly Property PID_derivative_gain(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_derivative_gain
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.Kvfb.a")
                End Get
            End Property
            ''' <summary>
            ''' Deadband size maps to Servo.BreakPosErr, and deadband gain further down maps to
            ''' Servo.Kbreak.
            ''' </summary>
            Public ReadOnly Property PID_deadband_size(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_deadband_size
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.BreakPosErr.a")
                End Get
            End Property
            ''' <summary>
            ''' Element FatalFeLimit sits directly under Motor[x], not under Servo like the other
            ''' PID properties.
            ''' </summary>
            Public ReadOnly Property PID_position_error_limit(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_position_error_limit
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].FatalFeLimit.a")
                End Get
            End Property
            Public ReadOnly Property PID_deadband_gain(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_deadband_gain
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.Kbreak.a")
                End Get
            End Property
            ''' <summary>
            ''' Element Servo.Ki. The proportional gain below uses Servo.Kp.
            ''' </summary>
            Public ReadOnly Property PID_integral_gain(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integral_gain
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.Ki.a")
                End Get
            End Property
            ''' <summary>
            ''' Unlike the other residuals in this class, this one has an element of its own,
            ''' Servo.IntegRes, which no other property here shares.
            ''' </summary>
            Public ReadOnly Property PID_integrated_error_residual(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integrated_error_residual
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.IntegRes.a")
                End Get
            End Property
            ''' <summary>
            ''' Element Servo.MaxInt, the only integration limit element named here.
            ''' </summary>
            Public ReadOnly Property PID_integration_limit(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_integration_limit
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.MaxInt.a")
                End Get
            End Property
            Public ReadOnly Property PID_proportional_gain(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.PID_proportional_gain
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].Servo.Kp.a")
                End Get
            End Property
            ''' <summary>
            ''' The address names the whole ServoCtrl element. No single bit within it is selected
            ''' here.
            ''' </summary>
            Public ReadOnly Property Motor_servo_status_control_bits(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Motor_servo_status_control_bits
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].ServoCtrl.a")
                End Get
            End Property
            ''' <summary>
            ''' Element PosError. For x = 1 the text is Motor[1].PosError.a.
            ''' </summary>
            Public ReadOnly Property Following_error(ByVal x As Short) As MemoryPmacAddress Implements IMotorRegisters.Following_error
                Get
                    Return New MemoryPmacAddress("Motor[" & x & "].PosError.a")
                End Get
            End Property
        End Class
    End Class
End Class
