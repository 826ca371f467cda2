''' <summary>
''' Exposes controller parameters for two axes, M11 and M12, as properties covering homing setup,
''' positions, offsets, and the home, joystick and CNC velocity and acceleration limits. Each getter
''' reads a named P variable through the inherited SendQuery or SendQueryInt, and each setter writes
''' it through SendAssignment, so every access is a round trip to the controller held by the base
''' helper. Every accessor first checks Controller.CpuType and does nothing for types ordered below
''' TURBO1. M11 and M12 properties come in pairs that differ only in the variable number.
''' </summary>
Public Class OptAvBoard
    Inherits CmcHelper

#Region "Konstructor"
    ''' <summary>
    ''' Hands the controller to CmcHelper, which supplies Controller and the query and assignment
    ''' calls used by every property below.
    ''' </summary>
    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub
#End Region

#Region "Achs-Parameter"


    ''' <summary>
    ''' M11AbsolutePositionInProcent
    ''' </summary>
    ''' <remarks>P1668</remarks>
    Public Property M11AbsolutePositionInProcent() As Boolean
        Get
            ' Below TURBO1, Return Nothing yields False for a Boolean, so callers cannot tell an
            ' unsupported controller from a cleared flag.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Only a reply above zero counts as True; 0 and negative replies both read False.
            Return (SendQueryInt("P1668") > 0)
        End Get
        Set(ByVal value As Boolean)
            ' Below TURBO1 the setter exits silently, writing nothing and raising no error, so a
            ' later read also gives the default.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            ' Booleans go out as the strings "1" and "0", which the > 0 test in the getter maps
            ' back to True and False.
            If value Then SendAssignment("P1668", "1") Else SendAssignment("P1668", "0")
        End Set
    End Property

    ''' <summary>
    ''' M12AbsolutePositionInProcent
    ''' </summary>
    ''' <remarks>P1648</remarks>
    Public Property M12AbsolutePositionInProcent() As Boolean
        Get
            ' P1648 is the M12 twin of P1668, 20 lower. Every M11/M12 pair in the 16xx block
            ' follows this offset, which helps when adding a new pair.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return (SendQueryInt("P1648") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            If value Then SendAssignment("P1648", "1") Else SendAssignment("P1648", "0")
        End Set
    End Property
    ''' <summary>
    '''    M11DesiredPosition
    ''' </summary>
    ''' <remarks>[P1667]</remarks>
    Public Property M11DesiredPosition() As Double
        Get
            ' For a Double, Nothing becomes 0.0, so an unsupported CPU reads as position 0.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The reply from SendQuery is returned as is, with no scaling or unit conversion in
            ' this class.
            Return SendQuery("P1667")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            ' SendAssignment receives the Double itself, whereas the Boolean setters pass strings;
            ' how the number is written out is up to SendAssignment.
            SendAssignment("P1667", value)
        End Set
    End Property
    ''' <summary>
    '''    M12DesiredPosition
    ''' </summary>
    ''' <remarks>[P1647]</remarks>
    Public Property M12DesiredPosition() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1647")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1647", value)
        End Set
    End Property
    ''' <summary>
    '''    M11KillAxisInEmergencyMode [P4138]
    ''' </summary>
    ''' <remarks>[P4138]</remarks>
    Public Property M11KillAxisInEmergencyMode() As Boolean
        Get
            ' The emergency-kill flags live in the P41xx and P42xx blocks, where the M12 variable
            ' is 100 above the M11 one rather than 20 below.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return (SendQueryInt("P4138") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            If value Then SendAssignment("P4138", "1") Else SendAssignment("P4138", "0")
        End Set
    End Property
    ''' <summary>
    '''    M12KillAxisInEmergencyMode [P4238]
    ''' </summary>
    ''' <remarks>[P4238]</remarks>
    Public Property M12KillAxisInEmergencyMode() As Boolean
        Get
            ' P4238 pairs with P4138 by the +100 rule; its reply is tested with > 0 like the other
            ' flags.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return (SendQueryInt("P4238") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            If value Then SendAssignment("P4238", "1") Else SendAssignment("P4238", "0")
        End Set
    End Property
    ''' <summary>
    '''    M11HomeType[P4166]
    ''' </summary>
    ''' <remarks>P4166]</remarks>
    Public Property M11HomeType() As Integer
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The reply goes through CShort although the property is Integer. A reply outside
            ' -32768 to 32767, for example 40000, throws OverflowException instead of being
            ' returned.
            Return CShort(SendQueryInt("P4166"))
        End Get
        Set(ByVal value As Integer)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            ' The setter accepts the full Integer range and sends it unchecked, so it can write
            ' values the getter cannot narrow back through CShort.
            SendAssignment("P4166", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomeType[P4266]
    ''' </summary>
    ''' <remarks>P4266]</remarks>
    Public Property M12HomeType() As Integer
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' P4266 is P4166 plus 100, and the same CShort narrowing and exception apply.
            Return CShort(SendQueryInt("P4266"))
        End Get
        Set(ByVal value As Integer)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P4266", value)
        End Set
    End Property

    ''' <summary>
    '''    M11HomeInputFlagUseFallingEdge[P4167]
    ''' </summary>
    ''' <remarks>[P4167]</remarks>
    Public Property M11HomeInputFlagUseFallingEdge() As Boolean
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The input-flag edge setting uses P4167; its M12 twin below is P4267.
            Return (SendQueryInt("P4167") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            ' True always writes "1" and False "0"; nothing is read back afterwards to confirm the
            ' controller accepted the value.
            If value Then SendAssignment("P4167", "1") Else SendAssignment("P4167", "0")
        End Set
    End Property
    ''' <summary>
    '''    M12HomeInputFlagUseFallingEdge[P4267]
    ''' </summary>
    ''' <remarks>[P4267]</remarks>
    Public Property M12HomeInputFlagUseFallingEdge() As Boolean
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return (SendQueryInt("P4267") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            If value Then SendAssignment("P4267", "1") Else SendAssignment("P4267", "0")
        End Set
    End Property

    ''' <summary>
    '''    M11HomeReferenceMarkUseFallingEdge
    ''' </summary>
    ''' <remarks>[P4168]</remarks>
    Public Property M11HomeReferenceMarkUseFallingEdge() As Boolean
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The reference-mark edge flag is P4168, next to the input-flag edge in P4167, and
            ' pairs with P4268 for M12.
            Return (SendQueryInt("P4168") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            If value Then SendAssignment("P4168", "1") Else SendAssignment("P4168", "0")
        End Set
    End Property
    ''' <summary>
    '''    M12HomeReferenceMarkUseFallingEdge
    ''' </summary>
    ''' <remarks>[P4268]</remarks>
    Public Property M12HomeReferenceMarkUseFallingEdge() As Boolean
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return (SendQueryInt("P4268") > 0)
        End Get
        Set(ByVal value As Boolean)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            If value Then SendAssignment("P4268", "1") Else SendAssignment("P4268", "0")
        End Set
    End Property

    ''' <summary>
    '''    M11HomeInput[P4165]
    ''' </summary>
    ''' <remarks>[P4165]</remarks>
    Public Property M11HomeInput() As Integer
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Narrowed with CShort like the home type, so replies above 32767 throw
            ' OverflowException.
            Return CShort(SendQueryInt("P4165"))
        End Get
        Set(ByVal value As Integer)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            ' The Integer is sent without a range check.
            SendAssignment("P4165", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomeInput[P4265]
    ''' </summary>
    ''' <remarks>[P4265]</remarks>
    Public Property M12HomeInput() As Integer
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return CShort(SendQueryInt("P4265"))
        End Get
        Set(ByVal value As Integer)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P4265", value)
        End Set
    End Property
    ''' <summary>
    '''    M11HomeFlag [P1660]
    ''' </summary>
    ''' <remarks>[P1660]</remarks>
    Public ReadOnly Property M11HomeFlag() As Boolean
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The Integer reply is converted to Boolean directly, so any nonzero value, including
            ' a negative one, reads True, unlike the > 0 test used by the other flags.
            Return SendQueryInt("P1660")
        End Get
    End Property
    ''' <summary>
    '''    M12HomeFlag [P1640]
    ''' </summary>
    ''' <remarks>[P1640]</remarks>
    Public ReadOnly Property M12HomeFlag() As Boolean
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Uses the same nonzero rule as M11HomeFlag; P1640 is 20 below P1660.
            Return SendQueryInt("P1640")
        End Get
    End Property
    ''' <summary>
    '''    M11HomeDirection
    ''' </summary>
    ''' <remarks>[P1664]</remarks>
    Public Property M11HomeDirection() As Short
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Here the property itself is Short, so CShort matches its type, though a reply
            ' outside the Short range still throws.
            Return CShort(SendQueryInt("P1664"))
        End Get
        Set(ByVal value As Short)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1664", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomeDirection
    ''' </summary>
    ''' <remarks>[P1644]</remarks>
    Public Property M12HomeDirection() As Short
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' P1644 follows the -20 rule from P1664.
            Return CShort(SendQueryInt("P1644"))
        End Get
        Set(ByVal value As Short)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1644", value)
        End Set
    End Property

    ''' <summary>
    '''    M11HomePostMove
    ''' </summary>
    ''' <remarks>[P1652]</remarks>
    Public Property M11HomePostMove() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Post-move, offset, velocity and acceleration values pass as raw Doubles in both
            ' directions with no limit checks in this class, so a negative maximum is sent as
            ' given.
            Return SendQuery("P1652")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1652", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomePostMove
    ''' </summary>
    ''' <remarks>[P1632]</remarks>
    Public Property M12HomePostMove() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1632")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1632", value)
        End Set
    End Property
    ''' <summary>
    '''    M11Offset
    ''' </summary>
    ''' <remarks>[P1651]</remarks>
    Public Property M11Offset() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' P1651 is the lowest M11 number in this group and P1631 its M12 twin.
            Return SendQuery("P1651")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1651", value)
        End Set
    End Property
    ''' <summary>
    '''    M12Offset
    ''' </summary>
    ''' <remarks>[P1631]</remarks>
    Public Property M12Offset() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1631")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1631", value)
        End Set
    End Property

#End Region

#Region "Velocities-Beschleunigungen"

#Region "Home-Geschwindigkeiten/-Beschleunigungen"

    ''' <summary>
    '''    M11HomeAccelerationMaximum
    ''' </summary>
    ''' <remarks>[P1659]</remarks>
    Public Property M11HomeAccelerationMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Within the velocity and acceleration regions, M11 numbers run downward from P1659
            ' through P1653 and M12 from P1639 through P1633, one variable per setting.
            Return SendQuery("P1659")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1659", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomeAccelerationMaximum
    ''' </summary>
    ''' <remarks>[P1639]</remarks>
    Public Property M12HomeAccelerationMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1639")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1639", value)
        End Set
    End Property
    ''' <summary>
    '''    M11HomeVelocityMaximum
    ''' </summary>
    ''' <remarks>[P1658]</remarks>
    Public Property M11HomeVelocityMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The home velocity limit is P1658, one below the home acceleration in P1659.
            Return SendQuery("P1658")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1658", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomeVelocityMaximum
    ''' </summary>
    ''' <remarks>[P1638]</remarks>
    Public Property M12HomeVelocityMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1638")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1638", value)
        End Set
    End Property

#End Region

#Region "Joystick-Geschwindigkeiten/-Beschleunigungen"

    ''' <summary>
    '''    M11JoystickAccelerationMaximum
    ''' </summary>
    ''' <remarks>[P1657]</remarks>
    Public Property M11JoystickAccelerationMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' Joystick limits use their own variables, P1657 and P1656 for M11, so changing them
            ' leaves the home and CNC limits untouched.
            Return SendQuery("P1657")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1657", value)
        End Set
    End Property
    ''' <summary>
    '''    M12JoystickAccelerationMaximum
    ''' </summary>
    ''' <remarks>[P1637]</remarks>
    Public Property M12JoystickAccelerationMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1637")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1637", value)
        End Set
    End Property
    ''' <summary>
    '''    M11JoystickVelocityMaximum
    ''' </summary>
    ''' <remarks>[P1656]</remarks>
    Public Property M11JoystickVelocityMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1656")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1656", value)
        End Set
    End Property
    ''' <summary>
    '''    M12JoystickVelocityMaximum
    ''' </summary>
    ''' <remarks>[P1636]</remarks>
    Public Property M12JoystickVelocityMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' P1636 is the M12 joystick velocity, 20 below P1656.
            Return SendQuery("P1636")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1636", value)
        End Set
    End Property

#End Region

#Region "CNC-Geschwindigkeiten/-Beschleunigungen"

    ''' <summary>
    '''    M11CNCAccelerationMaximum
    ''' </summary>
    ''' <remarks>[P1655]</remarks>
    Public Property M11CNCAccelerationMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The CNC acceleration limit is P1655 for M11 and P1635 for M12.
            Return SendQuery("P1655")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1655", value)
        End Set
    End Property
    ''' <summary>
    '''    M12CNCAccelerationMaximum
    ''' </summary>
    ''' <remarks>[P1635]</remarks>
    Public Property M12CNCAccelerationMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1635")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1635", value)
        End Set
    End Property
    ''' <summary>
    '''    M11CNCVelocityMaximum
    ''' </summary>
    ''' <remarks>[P1654]</remarks>
    Public Property M11CNCVelocityMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' The CNC velocity limit is P1654, the next slot down.
            Return SendQuery("P1654")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1654", value)
        End Set
    End Property
    ''' <summary>
    '''    M11HomeVelocitySlow
    ''' </summary>
    ''' <remarks>[P1653]</remarks>
    Public Property M11HomeVelocitySlow() As Double
        Get
            ' M11HomeVelocitySlow sits in the CNC region but uses P1653, continuing the descending
            ' numbers after the CNC velocity in P1654.
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            Return SendQuery("P1653")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1653", value)
        End Set
    End Property
    ''' <summary>
    '''    M12CNCVelocityMaximum
    ''' </summary>
    ''' <remarks>[P1634]</remarks>
    Public Property M12CNCVelocityMaximum() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' P1634 pairs with P1654 by the -20 rule.
            Return SendQuery("P1634")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            SendAssignment("P1634", value)
        End Set
    End Property
    ''' <summary>
    '''    M12HomeVelocitySlow
    ''' </summary>
    ''' <remarks>[P1633]</remarks>
    Public Property M12HomeVelocitySlow() As Double
        Get
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Return Nothing
            ' P1633 is the M12 twin of P1653 and the lowest number in the M12 series.
            Return SendQuery("P1633")
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType < BrileLin.Driver.PmacTypes.TURBO1 Then Exit Property
            ' Like every setter here, this one writes only on TURBO1 or later CPU types, and
            ' otherwise the call returns without effect.
            SendAssignment("P1633", value)
        End Set
    End Property
#End Region

#End Region

End Class
