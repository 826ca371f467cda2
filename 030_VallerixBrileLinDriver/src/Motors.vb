''' <summary>
''' Dictionary from MotorsEnum to Motor, adding only a parameterless constructor.
''' </summary>
Public Class Motors
    Inherits Dictionary(Of MotorsEnum, Motor)

    Sub New()
        MyBase.New()
    End Sub

End Class
