Namespace Global.Vallerix.Cmm.Driver.Interface.v400

    ''' <summary>
    ''' The motors of a machine keyed by motor number.
    ''' </summary>
    Public Interface IMotors
        Default ReadOnly Property Item(ByVal motor As Devices.CmcMotors) As Devices.Motor
        ReadOnly Property Count As Integer
        ReadOnly Property MaxNumber As Integer
    End Interface

End Namespace
