''' <summary>
''' Enumerations shared by the driver: control-character codes, motor indexes, controller models,
''' gathering states, math operations, plot modes, address kinds and plot tick marks.
''' </summary>
Public Enum CtrlChars
    ''' <summary>
    ''' Each value is the letter's position in the alphabet, which is the ASCII code that Ctrl plus
    ''' that letter produces; for example, Ctrl+C is 3.
    ''' </summary>
    A = 1
    B = 2
    C = 3
    D = 4
    E = 5
    F = 6
    G = 7
    H = 8
    I = 9
    K = 11
    M = 13
    O = 15
    P = 16
    Q = 17
    R = 18
    S = 19
    T = 20
    V = 22
    W = 23
    X = 24
    Y = 25
    Z = 26
End Enum

Public Enum MotorsEnum
    ''' <summary>
    ''' Values start at 0, so each member equals its number minus one: M1 is 0 and M32 is 31.
    ''' </summary>
    M1
    M2
    M3
    M4
    M5
    M6
    M7
    M8
    M9
    M10
    M11
    M12
    M13
    M14
    M15
    M16
    M17
    M18
    M19
    M20
    M21
    M22
    M23
    M24
    M25
    M26
    M27
    M28
    M29
    M30
    M31
    M32
End Enum

Public Enum PmacTypes
    Unknown = -1
    PMAC1
    PMAC2
    PMACUL
    TURBO1
    TURBO2
    TURBOU
    PPMAC
End Enum

Public Enum DataGatheringStates
    CONTINUOS_MODE = -1
    IDLE = 0
    DEFINITION = 1
    WAIT = 2
    STARTED = 3
    STOPPED = 4
    UPLOAD = 5
    UPLOADING = 6
    UPLOADED = 7
    ''' <summary>
    ''' Counts the states 0 to 7; CONTINUOS_MODE lies outside that range at -1.
    ''' </summary>
    MAX_NUMBER_STATES = 8
End Enum

Public Enum DataMathOperations
    None = 0
    Addition = 1
    Multiplication = 2
    Subtraction = 3
    Division = 4
    Exponentiation = 5
    Differentiation = 6
    Constant = 7
    FFT = 8
    PSD = 9
End Enum

Public Enum PlotTypes
    FIXED_TIME = 0
    FIXED_SAMPLE_RATE = 1
    CONTINUOUS_MODE = 2
    TRIGGERED_MODE = 3
End Enum

Public Enum PmacAddressTypes
    None = 0
    Y = 1
    X = 2
    D = 3
    L = 4
    DP = 5
    u32 = 6
    s32 = 7
    u24 = 8
    s24 = 9
    f32 = 10
    f64 = 11
    ixx = 12
    [var] = 13
End Enum

Public Enum TickMark
    Dot
    Plus
    Cross
    Triangle
    Square
    Caret
    Bowtie
    Diamond
    X
    UpTriangle
    FilledSquare
    Star
    FilledDiamond
    FilledStar
    Point
    Seventy
    Hexagon
End Enum
