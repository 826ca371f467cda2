Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
''' <summary>
''' CMM interface for axes.
''' </summary>
Public Interface IAxes

    ''' <summary>
    ''' Axes indexer.
    ''' </summary>
    ''' <param name="axis">Specifies an axis via the CMC interface.</param>
    Default ReadOnly Property Axes(ByVal axis As CmcAxes) As Axis

    ''' <summary>
    ''' Get the number of axes in the CMM.
    ''' </summary>
    ReadOnly Property Count() As Integer

End Interface
End Namespace
