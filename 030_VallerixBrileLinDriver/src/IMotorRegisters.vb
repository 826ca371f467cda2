''' <summary>
''' Maps a Short motor number to controller memory locations: each read-only property takes the
''' motor and returns the MemoryPmacAddress for one named quantity of that motor. Callers choose a
''' register by property name and motor index and never compute addresses themselves. The interface
''' sets no motor range, makes no check on the argument and does no reading or writing. What a zero,
''' negative or out-of-range motor gives back therefore depends wholly on the implementing class.
''' </summary>
Public Interface IMotorRegisters

    ''' <summary>
    ''' From here on, each value and its matching residual has its own property. A caller that needs
    ''' both parts of one quantity must fetch two addresses for the same motor.
    ''' </summary>
    ReadOnly Property Time_left_in_move(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_jerk_residual(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_jerk(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_acceleration_residual(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_acceleration(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_velocity_residual(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_velocity(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_position_residual(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_desired_position(ByVal motor As Short) As MemoryPmacAddress
    ''' <summary>
    ''' Pointer and scale-factor entries are returned as plain MemoryPmacAddress values, the same
    ''' type as state values, so the type alone does not show how a caller should read what sits
    ''' there.
    ''' </summary>
    ReadOnly Property Position_feedback_pointer(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Position_scaling_factor(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Master_handwheel_register_pointer(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Previous_actual_source_position_value(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_actual_position(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Master_handwheel_scale_factor(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Previous_master_handwheel_source_position(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_master_handwheel_position(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Feedpot_time_base_pointer(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Servo_extension_timer(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Previous_net_commanded_position(ByVal motor As Short) As MemoryPmacAddress
    ''' <summary>
    ''' Tuning gains and limits sit beside live state values and share one return type, so nothing
    ''' here keeps a caller from treating either kind the same way.
    ''' </summary>
    ReadOnly Property PID_velocity_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Previous_desired_velocity(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Velocity_loop_position_address(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Acceleration_feedforward_gain(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Velocity_loop_scale_factor(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_actual_velocity(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_derivative_gain(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_deadband_size(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_position_error_limit(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_deadband_gain(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_integral_gain(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_integrated_error_residual(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_integration_limit(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property PID_proportional_gain(ByVal motor As Short) As MemoryPmacAddress
    ''' <summary>
    ''' One address covers the whole set of status and control bits; picking out single bits is left
    ''' to the caller.
    ''' </summary>
    ReadOnly Property Motor_servo_status_control_bits(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Following_error(ByVal motor As Short) As MemoryPmacAddress
    ''' <summary>
    ''' The current entries come as commanded and actual pairs, each asked for separately with the
    ''' same motor argument.
    ''' </summary>
    ReadOnly Property Commanded_quadrature_current(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Actual_quadrature_current(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Commanded_direct_current(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Actual_direct_current(ByVal motor As Short) As MemoryPmacAddress
    ReadOnly Property Present_phase_position(ByVal motor As Short) As MemoryPmacAddress

    ''' <summary>
    ''' A parameterised property, read as Motor_reference_position(n) with a Short motor number.
    ''' </summary>
    ReadOnly Property Motor_reference_position(ByVal motor As Short) As MemoryPmacAddress

End Interface
