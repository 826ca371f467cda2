' CPU types returned by IController.CpuType, with Unknown at -1.
Namespace Vallerix.BrileLin.Driver

  Public Enum PmacTypes
    Unknown = -1
    PMAC1 = 0
    PMAC2 = 1
    PMACUL = 2
    TURBO1 = 3
    TURBO2 = 4
    TURBOU = 5
  End Enum

End Namespace
