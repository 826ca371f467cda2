Namespace Vallerix.Cmm.Driver
''' <summary>
''' Exposes the joystick-mode parameters, live deflection and axis readouts, and the probe switch.
''' No value is cached, and every access queries the controller.
''' </summary>
<Microsoft.VisualBasic.ComClass(Joystick.ClassId, Joystick.InterfaceId, Joystick.EventsId)> Public Class Joystick
    Inherits CmcHelper

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "0401D5AA-F34E-4dd7-B92E-C3AD3D3F180B"
    Public Const InterfaceId As String = "8D43B99C-3B95-4ddd-AAEC-AA5BE26C348A"
    Public Const EventsId As String = "B056841E-FEAF-411b-BF10-615382C7EA54"
#End Region

    Public Sub New(ByRef controller As BrileLin.Driver.Controller)
        MyBase.New(controller)
    End Sub

#Region "COM Interface Functions"
    <System.Runtime.InteropServices.DispId(1)> Public Property VelOverride() As Boolean
        Get
            ' Only exactly 1 is true. An empty or non-numeric reply gives 0 and reads as false.
            If Val(Send("P121")) = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' IIf yields 1 or 0, so the command is "P121=1" or "P121=0", the form the getter tests
            ' for.
            Send("P121=" & IIf(value, 1, 0))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(2)> Public Property SAcc() As Double
        Get
            Dim value As Double = Val(Send("P123"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P123=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(3)> Public Property BackMoveTime() As Double
        Get
            Dim value As Double = Val(Send("P124"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P124=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(4)> Public Property Acc() As Double
        Get
            Dim value As Double = Val(Send("P200"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P200=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(5)> Public Property Acc2() As Double
        Get
            Dim value As Double = Val(Send("P203"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P203=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(6)> Public Property Vel1() As Double
        Get
            Dim value As Double = Val(Send("P201"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P201=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(7)> Public Property Vel2() As Double
        Get
            Dim value As Double = Val(Send("P202"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P202=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(8)> Public Property ADGain() As Double
        Get
            Dim value As Double = Val(Send("P205"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P205=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(9)> Public Property Window() As Double
        Get
            Dim value As Double = Val(Send("P206"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P206=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(10)> Public Property RedDistSWLimit() As Double
        Get
            Dim value As Double = Val(Send("P210"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P210=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(11)> Public Property BackMoveDist() As Double
        Get
            Dim value As Double = Val(Send("P213"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P213=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(12)> Public Property StopDistProbeHit() As Double
        Get
            Dim value As Double = Val(Send("P214"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P214=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' These limits are stored apart from the VelOverride flag in P121. Setting them does not
    ''' switch the override on or off.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(13)> Public Property MinVelOverride() As Double
        Get
            Dim value As Double = Val(Send("P458"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P458=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(14)> Public Property MaxVelOverride() As Double
        Get
            Dim value As Double = Val(Send("P459"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P459=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' The four assignment members use consecutive parameters P235 to P238 in the order X, Y, Z, R.
    ''' The deflection members (P461 to P464) and the axes members (P225 to P228) keep the same
    ''' order.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(15)> Public Property XAssingnment() As Double
        Get
            Dim value As Double = Val(Send("P235"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P235=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(16)> Public Property YAssingnment() As Double
        Get
            Dim value As Double = Val(Send("P236"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P236=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(17)> Public Property ZAssingnment() As Double
        Get
            Dim value As Double = Val(Send("P237"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P237=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(18)> Public Property RAssingnment() As Double
        Get
            Dim value As Double = Val(Send("P238"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P238=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' This back-move pair, P967 and P968, is separate from the CNC pair P965 and P966.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(19)> Public Property BackmoveAcc() As Double
        Get
            Dim value As Double = Val(Send("P967"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P967=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(20)> Public Property BackMoveVel() As Double
        Get
            Dim value As Double = Val(Send("P968"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P968=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Read-only. Each access is a separate controller round trip, so reading all four axes takes
    ''' four requests, and the values do not come from the same instant.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(21)> Public ReadOnly Property JoystickDeflectionX() As Double
        Get
            Return Val(Send("P461"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(22)> Public ReadOnly Property JoystickDeflectionY() As Double
        Get
            Return Val(Send("P462"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(23)> Public ReadOnly Property JoystickDeflectionZ() As Double
        Get
            Return Val(Send("P463"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(24)> Public ReadOnly Property JoystickDeflectionR() As Double
        Get
            Return Val(Send("P464"))
        End Get
    End Property

    ''' <summary>
    ''' Read-only and fetched on every access, in the same way as the deflection members.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(25)> Public ReadOnly Property JoystickAxesX() As Double
        Get
            Return Val(Send("P225"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(26)> Public ReadOnly Property JoystickAxesY() As Double
        Get
            Return Val(Send("P226"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(27)> Public ReadOnly Property JoystickAxesZ() As Double
        Get
            Return Val(Send("P227"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(28)> Public ReadOnly Property JoystickAxesR() As Double
        Get
            Return Val(Send("P228"))
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(29)> Public Property ProbeOnOff() As Boolean
        Get
            ' This member uses M916 instead of a P parameter, and it follows the same convention:
            ' exactly 1 means on and anything else means off.
            If Val(Send("M916")) = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Written as 1 or 0 so the value matches the test in the getter.
            Send("M916=" & IIf(value, 1, 0))
        End Set
    End Property
#End Region

End Class
End Namespace
