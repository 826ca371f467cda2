' Arithmetic operation choices, valued from None = 0 up to Exponentiation = 5.
Namespace Vallerix.BrileLin.Driver

  Public Enum DataMathOperations
    None
    Addition
    Multiplication
    Subtraction
    Division
    Exponentiation
  End Enum

End Namespace
