Public Interface IMotorRegisters

    ''' <summary>
    ''' A parameterised property, read as Motor_reference_position(n) with a Short motor number.
    ''' </summary>
    ReadOnly Property Motor_reference_position(ByVal motor As Short) As MemoryPmacAddress

End Interface
