''' <summary>
''' Holds six Double maxima for the machine report: positioning and measuring velocity and
''' acceleration, plus rotary positioning velocity and acceleration. Each property simply stores and
''' returns its backing field, with no rounding or checks. ReportMachine fills all six in one run
''' and then reads them back through TypeDescriptor as name and value pairs, so any public property
''' added here appears in the report.
''' </summary>
Public Class ReportMachineData
    Private pMaxPosVel As Double
    Private pMaxPosAcc As Double
    Private pMaxMesVel As Double
    Private pMaxMesAcc As Double
    Private pMaxPosRotVel As Double
    Private pMaxPosRotAcc As Double

    Public Property MaxPosVel() As Double
        Get
            Return pMaxPosVel
        End Get
        Set(ByVal Value As Double)
            pMaxPosVel = Value
        End Set
    End Property

    Public Property MaxPosAcc() As Double
        Get
            Return pMaxPosAcc
        End Get
        Set(ByVal Value As Double)
            pMaxPosAcc = Value
        End Set
    End Property

    Public Property MaxMesVel() As Double
        Get
            Return pMaxMesVel
        End Get
        Set(ByVal Value As Double)
            pMaxMesVel = Value
        End Set
    End Property

    Public Property MaxMesAcc() As Double
        Get
            Return pMaxMesAcc
        End Get
        Set(ByVal Value As Double)
            pMaxMesAcc = Value
        End Set
    End Property

    Public Property MaxPosRotVel() As Double
        Get
            Return pMaxPosRotVel
        End Get
        Set(ByVal Value As Double)
            pMaxPosRotVel = Value
        End Set
    End Property

    Public Property MaxPosRotAcc() As Double
        Get
            Return pMaxPosRotAcc
        End Get
        Set(ByVal Value As Double)
            pMaxPosRotAcc = Value
        End Set
    End Property

End Class
