''' <summary>
''' The axes of one Cmc keyed by axis number. Each Axis adds itself when it is created.
''' </summary>
Public Class Axes
    Inherits Dictionary(Of CmcAxes, Axis)
End Class
