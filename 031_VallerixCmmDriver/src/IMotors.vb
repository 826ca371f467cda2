Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
''' <summary>
''' CMM interface for all motors.
''' </summary>
Public Interface IMotors

    ''' <summary>
    ''' Motors indexer.
    ''' </summary>
    ''' <param name="motor">Specifies a motor via the CMC interface.</param>
    Default ReadOnly Property Motors(ByVal motor As CmcMotors) As Motor

    ''' <summary>
    ''' Get the number of motors in the CMM.
    ''' </summary>
    ReadOnly Property Count() As Integer

End Interface
End Namespace
