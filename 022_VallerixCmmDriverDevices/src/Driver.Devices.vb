' Declares the enums shared by the controller devices: operating modes, program phases, axes,
' motors, axis loop types, error codes, user types, scan planes, CAA, squareness and dual-scale
' modes, and probe types. Most values are fixed integer codes that are exchanged with the
' controller, so changing a number changes what is sent or how a reply is read.
Imports System.Math
Imports Vallerix.Cmm.Driver.Devices.Axis4Type
Imports Vallerix.Cmm.Driver.Devices.IO
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.Cmm.Driver.Devices.CAAModes
Imports Vallerix.Cmm.Driver.Devices.CAARequirements
Imports Vallerix.Cmm.Driver.Devices.CAASquarenessMode

Public Enum CmcModes
    Emergency = 0
    Joystick = 1
    CNC = 2
    Home = 3
    Stepping = 4
    Milling = 5
    Manual = 9
    UserStop = 10
    EnableSpindle = 11
    DisableSpindle = 12
    Dummy = 15
    Scan = 16
    CalibrationProbe = 17
    HomeProbe = 18
    ScanRotary = 19
    ResetPHS = 20
    CNCPHS = 21
    HomePHS = 22
    JoystickPHS = 23
    CNCM12 = 25
    HomeM12 = 26
    HomeM11 = 28
    CNCM11 = 29
    RotaryBrakeOpen = 30
    RotaryBrakeClose = 31
    CNCOptical = 40
    CNCImage = 41
    JoystickOptical = 42
    HomeOptical = 45
    CNCPause = 54
    ServoPower = 57
    ReconfigureSecondaryAxis = 58
    CalibrationMatrix = 59
    ActivateHwLimits = 72
End Enum

''' <summary>
''' NotAvailable sits below the phase codes at -1, and the codes skip from 14 to 19.
''' </summary>
Public Enum CmcPhases
    NotAvailable = -1
    Progdeaktiv = 0
    InitProg = 1
    GoStartPos = 2
    GoFirstMove = 3
    CalcEndPoint = 4
    LostKontakt = 5
    Prog_Run = 6
    S_MoveZ_40G = 7
    S_MovePX_40G = 8
    S_MovePY_40G = 9
    S_MoveNX_40G = 10
    S_MoveNY_40G = 11
    S_Solve_Matrix = 12
    S_Matrix = 13
    S_Scan = 14
    Prog_Restart = 19
    CNCScannen = 20
    GScannen = 21
    ProbeChange = 22
    TakePoint = 23
End Enum

''' <summary>
''' The V entries repeat the base axes with an offset: VX to VR are X to R plus 20, and VM11 and
''' VM12 are M11 and M12 plus 30.
''' </summary>
Public Enum CmcAxes
    None = 0
    X = 1
    Y = 2
    Z = 3
    R = 4
    U = 5
    V = 6
    W = 7
    A = 8
    D = 9
    E = 10
    M11 = 11
    M12 = 12
    VX = 21
    VY = 22
    VZ = 23
    VR = 24
    VM11 = 41
    VM12 = 42
End Enum

''' <summary>
''' The motor numbers repeat CmcAxes for 0 to 12 and add PITABLE as 13.
''' </summary>
Public Enum CmcMotors
    None = 0
    X = 1
    Y = 2
    Z = 3
    R = 4
    U = 5
    V = 6
    W = 7
    A = 8
    D = 9
    E = 10
    M11 = 11
    M12 = 12
    PITABLE = 13
End Enum

''' <summary>
''' The values above Unknown are distinct powers of two, so they can be combined bitwise and tested
''' with And.
''' </summary>
Public Enum CmcAxisType
    Unknown = 0
    PositionLoop = 1
    VelocityLoop = 2
    CurrentLoop = 4
    IncrementalEncoder = 8
    EXT = 16
End Enum

''' <summary>
''' The codes are not declared in numeric order (PHSSwLimit 22 comes before Messtaster 21), and
''' several numbers such as 23, 27 to 29 and 34 are unused.
''' </summary>
Public Enum CmcErrors
    NoError = 0
    OperatorStop = 1
    Kollision = 2
    NoProbeHit = 3
    EmergencyNotAUS = 4
    EmergencyEnschalter = 5
    InternalError = 6
    Schleppfehler = 7
    SchneiderLimit = 8
    SoftwareEndlagen = 9
    Tasteroffen = 10
    TasteroffenMetromec = 11
    EXEFail = 12
    Powerfail = 13
    ServoFault = 14
    PICSError = 15
    NoAir = 16
    ToLongMoveZ = 17
    PHSnotRef = 18
    FehlerPHS = 19
    PHSZielfenster = 20
    PHSSwLimit = 22
    Messtaster = 21
    Tastpunkt = 24
    MesstasterScannen = 25
    InitialisierungMesstaster = 26
    PMACRuntimeError = 30
    PMACTimereEntryError = 31
    ErrorInitCmm = 32
    UnknownCommand = 33
    FehlerAC2Karte = 35
    FehlerMacrokommunikation = 36
    ErrorDAQ = 37
    ErrorProbeSwitch = 40
    LimitsExceeded = 41
End Enum

''' <summary>
''' Values of Cmc.UserType (P1021).
''' </summary>
Public Enum CmcUserTypes As Short
    Standard = 0
    Service = 1
End Enum

''' <summary>
''' The Stepping.ScanPlane setter writes these values to P156 as integers.
''' </summary>
Public Enum ScanPlanes
    xy = 1
    xz = 2
    yz = 3
End Enum

''' <summary>
''' Negative values mark states that are not usable. Each ACTIVE value is its LOADED counterpart
''' plus 2, for example LOADED_BASIC 1 and ACTIVE_BASIC 3.
''' </summary>
Public Enum CAAModes
    UNDEFINED = -2
    NOT_ALLOWED = -1
    DISABLED = 0
    LOADED_BASIC = 1
    LOADED_FULL = 2
    ACTIVE_BASIC = 3
    ACTIVE_FULL = 4
End Enum

Public Enum CAARequirements
    REQUIRES_COMPATIBLE_CONTROLLER_TYPE = 0
    REQUIRES_CONTROLLER_FIRMWARE_UPGRADE_FOR_CONTROLLERBASED_CAA = 1
    REQUIRES_CONNECTION_TYPE_ETHERNET = 2
    REQUIRES_DPRAM_BUFFERS_ENABLED = 3
End Enum

Public Enum CAASquarenessMode
    DISABLED = 0
    CHAIN_YXZ = 1
    CHAIN_XYZ = 2
    CHAIN_XZY = 3
End Enum

Public Enum DualScaleModes
    DISABLED = 0
    ENABLED = 1
    DUAL_Y_SCALE = 2
    DUAL_X_SCALE = 3
End Enum

Public Enum ProbeType
    None = 0
    TP2 = 2
    TP6 = 6
    TP7 = 7
    TP20 = 20
    Optisch = 51
    TP200 = 200
    TP800 = 800
    SP2 = 1002
    LSPX = 1011
    SP25 = 1025
    Micro_Epsilon = 1026
    SP80 = 1080
    SP600_1mm = 1600
    SP600_2mm = 1602
    Uepsilon = 2001
    OTM3_10mm = 2010
    ORS_Wolf_Beck = 2015
    Phoenix_Wenzel = 2016
    Knotenpunkt_Laser = 2017
    Datapix_10mm = 2018
    DennyLaser_10mm = 2019
End Enum
