' Protocol choices P0 to P3, plus Unknown at -1.
Namespace Vallerix.BrileLin.Driver.Communication

  Public Enum Protocols
    Unknown = -1
    P0 = 0
    P1 = 1
    P2 = 2
    P3 = 3
  End Enum

End Namespace
