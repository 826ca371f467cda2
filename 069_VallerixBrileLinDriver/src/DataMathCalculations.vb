' Calculation choices: None = 0, Differentiation = 1, in declaration order.
Namespace Vallerix.BrileLin.Driver

  Public Enum DataMathCalculations
    None
    Differentiation
  End Enum

End Namespace
