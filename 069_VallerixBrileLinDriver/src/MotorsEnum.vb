' Motors M1 to M32. The values are implicit and start at 0, so M1 = 0 and M32 = 31.
Namespace Vallerix.BrileLin.Driver

  Public Enum MotorsEnum
    M1
    M2
    M3
    M4
    M5
    M6
    M7
    M8
    M9
    M10
    M11
    M12
    M13
    M14
    M15
    M16
    M17
    M18
    M19
    M20
    M21
    M22
    M23
    M24
    M25
    M26
    M27
    M28
    M29
    M30
    M31
    M32
  End Enum

End Namespace
