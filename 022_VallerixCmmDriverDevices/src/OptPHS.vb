''' <summary>
''' Exposes PHS option settings as properties, each mapped to one P, M or Q controller variable
''' through the inherited SendQuery and SendAssignment calls. Every getter calls SendQuery on each
''' access and every setter writes straight through, with no cached state. Boolean properties turn
''' the numeric reply into True or False by different rules: Enabled tests for a value above zero,
''' others test for equality with 1, and CollisionProtected inverts the stored value. No member
''' depends on another, so they can be called in any order.
''' </summary>
Public Class OptPHS
    Inherits CmcHelper

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

    Public Property Enabled() As Boolean
        Get
            ' Any P1009 value above 0 reads as enabled; the setter writes the strings 1 or 0.
            If SendQuery("P1009") > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SendAssignment("P1009", "1")
            Else
                SendAssignment("P1009", "0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This and the numeric properties below each pass a single controller variable through
    ''' unchanged, with no guard, range check or conversion.
    ''' </summary>
    Public Property ScaleRes() As Double
        Get
            Return SendQuery("P195")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P195", Value)
        End Set
    End Property

    Public Property DesiredPosition_A() As Double
        Get
            Return SendQuery("P191")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P191", value)
        End Set
    End Property

    Public Property DesiredPosition_B() As Double
        Get
            Return SendQuery("P192")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P192", value)
        End Set
    End Property

    Public Property JoystickVelocityFastMaximum() As Double
        Get
            Return SendQuery("P962")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P962", value)
        End Set
    End Property

    Public Property JoystickVelocitySlowMaximum() As Double
        Get
            Return SendQuery("P963")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P963", value)
        End Set
    End Property

    Public Property CNCPositioningAccelerationMaximum() As Double
        Get
            Return SendQuery("P1001")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1001", Value)
        End Set
    End Property

    Public Property CNCPositioningVelocityMaximum() As Double
        Get
            Return SendQuery("P1000")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1000", Value)
        End Set
    End Property


    Public Property TargetSmall() As Double
        Get
            Return SendQuery("P1015")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1015", Value)
        End Set
    End Property

    Public Property TargetBig() As Double
        Get
            Return SendQuery("P1014")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1014", Value)
        End Set
    End Property

    Public Property RegTime() As Double
        Get
            Return SendQuery("P1016")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1016", Value)
        End Set
    End Property

    Public ReadOnly Property Home() As Boolean
        Get
            ' Only an M859 value of exactly 1 reads as True, unlike Enabled, which accepts any
            ' value above 0.
            If SendQuery("M859") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property Semaphore() As Boolean
        Get
            ' Reads M873 as True only for exactly 1 and writes 1 or 0 back. The getter and setter
            ' are separate calls, so a read followed by a write is not atomic here.
            If SendQuery("M873") = 1 Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal value As Boolean)
            If value Then
                SendAssignment("M873", 1)
            Else
                SendAssignment("M873", 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the I10 bit of the PHS. By using move t="value"
    ''' </summary>
    Public Property MoveTimeExt() As Boolean
        Get
            ' True only for P982 = 1; the setter writes 1 or 0.
            If SendQuery("P982") = 1 Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal bValue As Boolean)
            If bValue Then
                SendAssignment("P982", 1)
            Else
                SendAssignment("P982", 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Query the I11 bit of the PHS.
    ''' By using move t="value"; during motion this bit is 0, after motion bit is 1. 
    ''' </summary>
    Public Property CollisionProtected() As Boolean
        Get
            ' Inverted mapping: P1010 = 0 reads as protected, and setting True writes 0. Any
            ' non-zero value, not only 1, reads as unprotected.
            If SendQuery("P1010") = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal bValue As Boolean)
            If bValue Then
                SendAssignment("P1010", 0)
            Else
                SendAssignment("P1010", 1)
            End If
        End Set
    End Property

    Public Property OvertravelErrorDebounceCounterLevel() As Double
        Get
            Return SendQuery("P1335")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1335", Value)
        End Set
    End Property

    Public Property AxisEnableError() As Double
        Get
            Return SendQuery("Q1152")
        End Get
        Set(ByVal nValue As Double)
            SendAssignment("Q1152", nValue)
        End Set
    End Property

    ''' <summary>
    ''' Returns current following error value (see external position error limit).
    ''' </summary>
    Public ReadOnly Property FollowingError() As Double
        Get
            Return SendQuery("P961")
        End Get
    End Property

    ''' <summary>
    ''' Get or set the current temperature of the external company limit source.
    ''' </summary>
    Public Property Temperature() As Double
        Get
            Return SendQuery("P1105")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1105", Value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the value for the external temperature limit source (see P24).
    ''' </summary>
    Public Property OvertemperatureLimit() As Double
        Get
            Return SendQuery("P1047")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P1047", Value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the current state of the Overtemperature debouncing.
    ''' </summary>
    Public Property OvertemperatureErrorDebounceTime() As Double
        Get
            ' Returns by assigning to the property name, which VB treats as the getter's result.
            OvertemperatureErrorDebounceTime = SendQuery("Q1154")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("Q1154", Value)
        End Set
    End Property

End Class
