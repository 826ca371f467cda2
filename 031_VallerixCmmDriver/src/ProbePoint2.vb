' Represents one probe reading as a COM-visible 3D point with extra measurement values. The point
' can be built from sixteen raw integers from the driver, scaled per axis, or from values already
' in final units. Both constructors fill the inherited X/Y/Z fields plus R, D, E, three vector
' components and the move and point indices. ToStringFields gives a tab-separated header whose
' nine columns match the order of the row that ToString returns.
Imports Vallerix.Geometry

Namespace Vallerix.Cmm.Driver
''' <summary>
''' The attribute takes its three GUIDs from the constants below. Changing any of them gives the
''' class a different COM identity.
''' </summary>
<ComClass(ProbePoint2.ClassId, ProbePoint2.InterfaceId, ProbePoint2.EventsId)> _
Public Class ProbePoint2
    Inherits Point3D
    Implements IProbePoint

    Public Const ClassId As String = "4C7032C1-15E3-4e7b-915F-D7A5A1AD2D35"

#Region "GUIDs"
    Public Const InterfaceId As String = "848A23D5-DA58-446f-B7A2-6DE6EEA214A6"
    Public Const EventsId As String = "AA6DBF26-F7F1-4f08-AEE0-1AA5A57C07B8"
#End Region

#Region "Private Variables"
    Private _r As Double
    ''' <summary>
    ''' Neither constructor sets this, so it stays 0 until X2Y2 is assigned.
    ''' </summary>
    Private _x2y2 As Double
    Private _d, _e As Double
    Private _pv, _qv, _rv As Double
    Private _pointID, _moveID As Integer
    ''' <summary>
    ''' Filled only by the raw-integer constructor, as unscaled copies of r10 to r15.
    ''' </summary>
    Private _r10, _r11, _r12, _r13, _r14, _r15 As Double
#End Region

#Region "Internal Constructor"
    ''' <summary>
    ''' Inputs are in driver order. Coordinates use r0 to r2, the vector components r3 to r5, D r6,
    ''' R r7 and E r8, so R, D and E do not follow index order.
    ''' </summary>
    Public Sub New(ByVal x_scale As Double, ByVal y_scale As Double, ByVal z_scale As Double, _
                   ByVal r_scale As Double, ByVal d_scale As Double, ByVal e_scale As Double, _
                   ByVal r0 As Integer, ByVal r1 As Integer, ByVal r2 As Integer, ByVal r3 As Integer, _
                   ByVal r4 As Integer, ByVal r5 As Integer, ByVal r6 As Integer, ByVal r7 As Integer, _
                   ByVal r8 As Integer, ByVal r9 As Integer, ByVal r10 As Integer, ByVal r11 As Integer, _
                   ByVal r12 As Integer, ByVal r13 As Integer, ByVal r14 As Integer, ByVal r15 As Integer)
        MyBase.new()
        ' We are expecting 16 integers from the driver.
        ' r9 holds the move index in its high word and the point index in its low word.
        _x = r0 * x_scale
        _y = r1 * y_scale
        _z = r2 * z_scale
        ' R takes r7, not r6. For example, r6 = 10, r7 = 20 and r_scale = 0.5 give R = 10 and D =
        ' 10 * d_scale.
        _r = r7 * r_scale
        _d = r6 * d_scale
        _e = r8 * e_scale
        ' The vector components are copied without any scale factor.
        _pv = r3
        _qv = r4
        _rv = r5
        ' Integer division by 65536 keeps the high word. For example, r9 = &H30005 (196613) gives
        ' MoveID 3, and the mask on the next line gives PointID 5.
        _moveID = r9 \ &H10000
        _pointID = r9 And &HFFFF
        _r10 = r10
        _r11 = r11
        _r12 = r12
        _r13 = r13
        _r14 = r14
        _r15 = r15
    End Sub
#End Region

#Region "Public constructor"
    ''' <summary>
    ''' Values are stored as given, with no scaling. Note that pid comes before mid. The raw r10 to
    ''' r15 fields stay 0.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double, _
                   ByVal d As Double, ByVal e As Double, ByVal pv As Double, ByVal qv As Double, _
                   ByVal rv As Double, ByVal pid As Integer, ByVal mid As Integer)
        MyBase.New()
        _x = x
        _y = y
        _z = z
        _r = r
        _d = d
        _e = e
        _pv = pv
        _qv = qv
        _rv = rv
        _pointID = pid
        _moveID = mid
    End Sub
#End Region

#Region "Properties"

#Region "R"
    Public Property R() As Double Implements IProbePoint.R
        Get
            Return _r
        End Get
        Set(ByVal value As Double)
            _r = value
        End Set
    End Property
#End Region

#Region "D"
    Public Property D() As Double Implements IProbePoint.D
        Get
            Return _d
        End Get
        Set(ByVal value As Double)
            _d = value
        End Set
    End Property
#End Region

#Region "E"
    Public Property E() As Double Implements IProbePoint.E
        Get
            Return _e
        End Get
        Set(ByVal value As Double)
            _e = value
        End Set
    End Property
#End Region

#Region "Pv"
    ''' <summary>
    ''' A single field backs both the Pv and Iv interface members, so a write through either name
    ''' changes both.
    ''' </summary>
    Public Property Pv() As Double Implements IProbePoint.Pv, IProbePoint.Iv
        Get
            Return _pv
        End Get
        Set(ByVal value As Double)
            _pv = value
        End Set
    End Property
#End Region

#Region "Qv"
    Public Property Qv() As Double Implements IProbePoint.Qv, IProbePoint.Jv
        Get
            Return _qv
        End Get
        Set(ByVal value As Double)
            _qv = value
        End Set
    End Property
#End Region

#Region "Rv"
    ''' <summary>
    ''' Kv and Rv both map to this one field.
    ''' </summary>
    Public Property Rv() As Double Implements IProbePoint.Kv, IProbePoint.Rv
        Get
            Return _rv
        End Get
        Set(ByVal value As Double)
            _rv = value
        End Set
    End Property
#End Region

#Region "X2Y2"
    Public Property X2Y2() As Double Implements IProbePoint.X2Y2
        Get
            Return _x2y2
        End Get
        Set(ByVal value As Double)
            _x2y2 = value
        End Set
    End Property
#End Region

#Region "MoveID"
    Public Property MoveID() As Integer Implements IProbePoint.MoveID
        Get
            Return _moveID
        End Get
        Set(ByVal value As Integer)
            _moveID = value
        End Set
    End Property
#End Region


#Region "PointID"
    Public Property PointID() As Integer Implements IProbePoint.PointID
        Get
            Return _pointID
        End Get
        Set(ByVal value As Integer)
            _pointID = value
        End Set
    End Property
#End Region

#End Region

#Region "ToString"
    Public Function ToStringFields() As String Implements IProbePoint.ToStringFields
        Return "X" & ControlChars.Tab & _
            "Y" & ControlChars.Tab & _
            "Z" & ControlChars.Tab & _
            "R" & ControlChars.Tab & _
            "Pv" & ControlChars.Tab & _
            "Qv" & ControlChars.Tab & _
            "Rv" & ControlChars.Tab & _
            "Move ID" & ControlChars.Tab & _
            "Point ID"
    End Function

    ''' <summary>
    ''' Doubles are concatenated with &amp;, so their text follows the current culture. D, E and
    ''' X2Y2 are left out, which keeps the nine columns aligned with ToStringFields.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IProbePoint.ToString
        Return _x & ControlChars.Tab & _
            _y & ControlChars.Tab & _
            _z & ControlChars.Tab & _
            _r & ControlChars.Tab & _
            _pv & ControlChars.Tab & _
            _qv & ControlChars.Tab & _
            _rv & ControlChars.Tab & _
            _moveID & ControlChars.Tab & _
            _pointID
    End Function

#End Region

End Class
End Namespace
