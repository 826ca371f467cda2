' Exposes one register value as text, indexed by a Short motor number.
Namespace Vallerix.BrileLin.Driver

  Public Interface IMotorRegisters
    ReadOnly Property Time_left_in_move(ByVal motor As Short) As String
  End Interface

End Namespace
