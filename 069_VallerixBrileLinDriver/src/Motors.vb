' Dictionary of Motor objects keyed by motor enum value, adding nothing of its own.
Namespace Vallerix.BrileLin.Driver
Public Class Motors
    Inherits Dictionary(Of MotorsEnum, Motor)

    Public Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
