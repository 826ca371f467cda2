' Address kinds Y, X, D and L, valued 0 to 3 in declaration order.
Namespace Vallerix.BrileLin.Driver

  Public Enum PmacAddressTypes
    Y
    X
    D
    L
  End Enum

End Namespace
