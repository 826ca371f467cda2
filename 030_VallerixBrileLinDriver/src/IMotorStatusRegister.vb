Public Interface IMotorStatusRegister

    'Motor activated
    'Amplifier enabled
    'Fatal following error
    'Amplifier fault error
    'Phasing search active
    'Phasing reference error

    ReadOnly Property MotorActivated() As Boolean
    ''' <summary>
    ''' All flags are read-only. Decoding them from the controller is left to the
    ''' implementation.
    ''' </summary>
    ReadOnly Property AmplifierEnabled() As Boolean
    ReadOnly Property FatalFollowingError() As Boolean
    ReadOnly Property AmplifierFaultError() As Boolean
    ReadOnly Property PhasingSearchActive() As Boolean
    ReadOnly Property PhasingReferenceError() As Boolean

End Interface
