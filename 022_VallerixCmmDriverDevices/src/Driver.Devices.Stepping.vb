''' <summary>
''' Exposes the scan and stepping settings as properties, and each get or set calls the inherited
''' CmcHelper query or assignment for one controller variable. The class holds no fields, so every
''' read asks the controller again. The scan plane uses P156 through the integer query, and
''' acceleration, velocity, width, height and depth use P158 to P162.
''' </summary>
Public Class Stepping
    Inherits CmcHelper

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

    Public Property ScanPlane() As ScanPlanes
        Get
            ' The integer from P156 is returned as ScanPlanes, so a controller value outside 1 to
            ' 3 comes back as an unnamed enum value.
            Return SendQueryInt("P156")
        End Get
        Set(ByVal value As ScanPlanes)
            SendAssignment("P156", CInt(value))
        End Set
    End Property

    Public Property ScanAcc() As Double
        Get
            Return SendQuery("P158")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P158", value)
        End Set
    End Property

    Public Property ScanVel() As Double
        Get
            Return SendQuery("P159")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P159", value)
        End Set
    End Property

    Public Property SteppingWidth() As Double
        Get
            Return SendQuery("P160")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P160", value)
        End Set
    End Property

    ''' <summary>
    ''' P161 is read through this read-only property and written through the write-only
    ''' SteppinHeight below, so the two directions use different names.
    ''' </summary>
    Public ReadOnly Property SteppingHeight() As Double
        Get
            Return SendQuery("P161")
        End Get
    End Property

    Public WriteOnly Property SteppinHeight() As Double
        Set(ByVal value As Double)
            SendAssignment("P161", value)
        End Set
    End Property

    Public Property SteppingDepth() As Double
        Get
            Return SendQuery("P162")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P162", value)
        End Set
    End Property

End Class
