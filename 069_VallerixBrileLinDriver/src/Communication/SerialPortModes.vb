' Serial port modes SPM0 to SPM3, plus Unknown at -1.
Namespace Vallerix.BrileLin.Driver.Communication

  Public Enum SerialPortModes
    Unknown = -1
    SPM0 = 0
    SPM1 = 1
    SPM2 = 2
    SPM3 = 3
  End Enum

End Namespace
