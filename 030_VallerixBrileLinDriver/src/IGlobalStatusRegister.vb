''' <summary>
''' Exposes two read-only global status flags: missing clocks and data gathering.
''' </summary>
Public Interface IGlobalStatusRegister

    ReadOnly Property NoClocks() As Boolean
    ReadOnly Property DataGatheringFunctionOn() As Boolean

End Interface
