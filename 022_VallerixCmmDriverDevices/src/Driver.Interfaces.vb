' Declares the contracts for probe points and for the collections of axes, motors, LEDs and
' temperature sensors, together with enums for milling, fourth-axis type, rotary units, probe
' interfaces, move types, hardware limits, homing references and home sequences. TBus implements
' ITBus, so the two must change together.
Imports Vallerix.Cmm.Driver.Devices.IO

Public Interface IProbePoint
    Property X() As Double
    Property Y() As Double
    Property Z() As Double
    Property R() As Double
    Property X2() As Double
    Property Y2() As Double
    Property PHS_A() As Double
    Property PHS_B() As Double
    Property I() As Double
    Property J() As Double
    Property K() As Double
    Property MoveID() As Integer
    Property PointID() As Integer
    Property TimeStamp() As Integer
    ''' <summary>
    ''' ToStringFields and ToString are both part of the contract, so each implementer must supply
    ''' them.
    ''' </summary>
    Function ToStringFields() As String
    Function ToString() As String
End Interface

Public Enum MillingModes
    DISABLED = 0
    VELOCITY_CONTROLLED = 1
    VOLTAGE_OUTPUT = 2
End Enum

''' <summary>
''' The concrete variants come in pairs (rotary table, twin drive, milling, dual scale). Undefined
''' is -1, which keeps it apart from None.
''' </summary>
Public Enum Axis4Type
    Undefined = -1
    None = 0

    RotaryTable = 1
    RotaryTableWithClamp = 2

    TwinDriveX = 3
    TwinDriveY = 4

    MillingVelocityControlled = 5
    MillingVoltageOutput = 6

    DualScaleX = 7
    DualScaleY = 8
End Enum

Public Enum RotaryAxisUnit
    Undefined = 0
    Revolutions = 1
    Degrees = 2
    DegreesModulo360 = 3
End Enum

#Region "I2.0 Devices.Controller.Axes : Vallerix.Cmm.Driver.Devices"
Public Interface IAxes
    Default ReadOnly Property Item(ByVal axis As CmcAxes) As Axis
    ReadOnly Property Count() As Integer
End Interface
#End Region

Public Enum ProbeInterfaceTypes
    None = 0
    PI200_PI7_PI800 = 1
    Vallerix_PI200 = 2
End Enum

''' <summary>
''' The members have no explicit values, so they are numbered 0 to 3 in declaration order;
''' reordering them changes the stored numbers.
''' </summary>
Public Enum CncMoveTypes
    Positioning
    Measuring
    RotaryPositive
    RotaryNegative
End Enum

''' <summary>
''' Unknown is -1, which keeps the uninitialized state apart from None.
''' </summary>
Public Enum HardwareLimitConfigurations
    'Not initialized
    Unknown = -1

    'No Hardware limits present
    None = 0

    Standard = 1
    Inverted = 2

    HomeFlag = 3

    EXELimit = 4 'Flag is extra EXE-Limit, no homing flag available
End Enum

Public Enum HomingReferenceMarkConfigurations
    Unknown = -1                        'Not initialized
    Mark = 0                            'only reference scanning marks
    MarkLimit = 1                       'references scanning marks, limits are used as stops
    MarkHomeFlag = 2                    'references scanning marks, limits are stops, homeflags are not used
    HomeFlag = 3                        'reference by homing flags on position absolut limits
    HomeMapping = 4                     'referencing by homing flags with position mapping on limits (reversed coordinate system)
End Enum


''' <summary>
''' The combined sequences are numbered 1 to 9, and the single-axis entries start at 21.
''' </summary>
Public Enum HomeSequences
    z_x_y = 1
    z_y_x = 2
    z_xy = 3
    xy = 4
    x_y = 5
    y_x = 6
    y_z_x = 7
    y_x_z = 8
    x_y_z = 9

    x = 21
    y = 22
    z = 23
    r = 24
End Enum

#Region "I2.0 Devices.Controller.Motors : Vallerix.Cmm.Driver.Devices"
Public Interface IMotors
    Default ReadOnly Property Item(ByVal motor As CmcMotors) As Motor
    ReadOnly Property Count() As Integer
    ReadOnly Property MaxNumber() As Integer
End Interface
#End Region

Public Interface ILEDs
    Default ReadOnly Property Item(ByVal sensor As Integer) As LED
    ReadOnly Property Count() As Integer
    ReadOnly Property MaxNumber() As Integer
End Interface

''' <summary>
''' Add is part of the contract so that the implementer can track MaxNumber while sensors are added;
''' ID and ErrorNumber come from the bus, not from one sensor.
''' </summary>
Public Interface ITBus
    Default ReadOnly Property Item(ByVal sensor As Integer) As TemperatureSensor
    ReadOnly Property ID() As Integer
    ReadOnly Property Count() As Integer
    ReadOnly Property MaxNumber() As Integer

    Sub Add(ByVal key As Integer, ByVal tmpsensor As TemperatureSensor)

    ReadOnly Property ErrorNumber() As Double

    ReadOnly Property Values() As System.Collections.Generic.Dictionary(Of Integer, TemperatureSensor).ValueCollection
End Interface
