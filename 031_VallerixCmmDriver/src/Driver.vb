Imports Vallerix.Services
Imports Vallerix.Geometry
Imports System.Runtime.InteropServices
Imports Vallerix.Diagnostics
Imports System.IO.Ports
Namespace Vallerix.Cmm.Driver
    ''' <summary>
    ''' running modes
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CmcModes
        ''' <summary>
        ''' internal use only
        ''' </summary>
        Emergency = 0
        ''' <summary> 
        ''' macro SETUP
        ''' </summary>
        Joystick = 1
        ''' <summary>
        ''' macro START_1
        ''' </summary>
        CNC = 2
        ''' <summary>
        ''' macro ANFAHRREF
        ''' </summary>
        Home = 3
        ''' <summary>
        ''' not used
        ''' </summary>
        Stepping = 4
        ''' <summary>
        ''' not used 
        ''' </summary>
        Milling = 5
        ''' <summary>
        ''' macro ANFAHRREFKP without Active probe
        ''' </summary>
        CNCProbeDeactivated = 7
        ''' <summary>
        ''' macro START_1KP with active probe
        ''' </summary>
        CNCProbeActivated = 8
        ''' <summary>
        ''' not used 
        ''' </summary>
        Manual = 9
        ''' <summary>
        ''' not used 
        ''' </summary>
        Dummy = 15
        ''' <summary>
        ''' macro SCANAUSWERT
        ''' </summary>
        Scan = 16
        ''' <summary>
        ''' macro KALIBRATION
        ''' </summary>
        CalibrationProbe = 17
        ''' <summary>
        ''' not used 
        ''' </summary>
        HomeProbe = 18
        ''' <summary>
        ''' not used 
        ''' </summary>
        ScanRotary = 19
        ''' <summary>
        ''' not used 
        ''' </summary>
        ResetPHS = 20
        ''' <summary>
        ''' macro STARTPHS 
        ''' </summary>
        CNCPHS = 21
        ''' <summary>
        ''' macro ANFAHRREFPHS
        ''' </summary>
        HomePHS = 22
        ''' <summary>
        ''' macro SETUPPHS
        ''' </summary>
        JoystickPHS = 23
        ''' <summary>
        ''' macro STARTOPT 
        ''' </summary>
        CNCOptical = 40
        ''' <summary>
        ''' macro ANFAHRREFOPT
        ''' </summary>
        CNCImage = 41
        ''' <summary>
        ''' macro SETUPOPT
        ''' </summary>
        JoystickOptical = 42
        ''' <summary>
        ''' macro GETIMAGEPARAMETER
        ''' </summary>
        HomeOptical = 45
        ''' <summary>
        ''' experimental values
        ''' </summary>
        [Override] = 255
    End Enum
    ''' <summary>
    ''' move types
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CncMoveTypes
        ''' <summary>
        ''' fast positioning moves using G0
        ''' </summary>
        Positioning
        ''' <summary>
        ''' measure moves using G1
        ''' </summary>
        Measuring
        ''' <summary>
        ''' positive rotary rotation
        ''' </summary>
        RotaryPositive
        ''' <summary>
        ''' negative rotary rotation
        ''' </summary>
        RotaryNegative
    End Enum
    ''' <summary>
    ''' cmm axis
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CmcAxes

        ''' <summary>
        ''' no axis
        ''' </summary>
        None = 0

        ''' <summary>
        ''' cartesian X 
        ''' </summary>
        X = 1

        ''' <summary>
        ''' cartesian Y
        ''' </summary>
        Y = 2

        ''' <summary>
        ''' cartesian Z 
        ''' </summary>
        Z = 3

        ''' <summary>
        ''' radial, additional rotary rotation
        ''' </summary>
        R = 4

        ''' <summary>
        ''' cartesian distance path (P120)
        ''' </summary>
        D = 9

        ''' <summary>
        ''' sperical path (P121)
        ''' </summary>
        E = 10

        ''' <summary>
        ''' surface vector X 
        ''' </summary>
        VX = 21

        ''' <summary>
        ''' surface vector Y
        ''' </summary>
        VY = 22

        ''' <summary>
        ''' surface vector Z
        ''' </summary>
        VZ = 23

        ''' <summary>
        ''' surface distance (P113)
        ''' </summary>
        VR = 24
    End Enum
    ''' <summary>
    ''' scanning planes
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ScanPlanes

        ''' <summary>
        ''' xy plane
        ''' </summary>
        xy = 1

        ''' <summary>
        ''' zx plane
        ''' </summary>
        xz = 2

        ''' <summary>
        ''' yz plane
        ''' </summary>
        yz = 3
    End Enum
    ''' <summary>
    ''' usable motors 
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CmcMotors

        ''' <summary>
        ''' unknown
        ''' </summary>
        None = 0

        ''' <summary>
        ''' cartesian X 
        ''' </summary>
        X = 1

        ''' <summary>
        ''' cartesian Y
        ''' </summary>
        Y = 2

        ''' <summary>
        ''' cartesian Z 
        ''' </summary>
        Z = 3

        ''' <summary>
        ''' radial, additional rotary rotation
        ''' </summary>
        R = 4

        ''' <summary>
        ''' on supported hardware
        ''' </summary>
        U = 5

        ''' <summary>
        ''' on supported hardware
        ''' </summary>
        V = 6

        ''' <summary>
        ''' on supported hardware
        ''' </summary>
        W = 7

        ''' <summary>
        ''' always rotary table
        ''' </summary>
        A = 8

        ''' <summary>
        ''' unused
        ''' </summary>
        D = 9

        ''' <summary>
        ''' unused
        ''' </summary>
        E = 10
    End Enum
    ''' <summary>
    ''' Probe types= Index entries for models
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ProbeType
        ''' <summary>
        ''' unknown probe type
        ''' </summary>
        None = 0
        ''' <summary>
        ''' translates to triggerpoint F-2 µm, end measure.
        ''' </summary>
        TP2 = 2
        ''' <summary>
        ''' translates to triggerpoint F-6 µm, end measure.
        ''' </summary>
        TP6 = 6
        ''' <summary>
        ''' translates to triggerpoint F-7 µm, end measure.
        ''' </summary>
        TP7 = 7
        ''' <summary>
        ''' translates to triggerpoint F-20 µm, end measure.
        ''' </summary>
        TP20 = 20
        ''' <summary>
        ''' translates
        ''' </summary>
        Optisch = 51
        ''' <summary>
        ''' translates to triggerpoint F-200 µm, end measure.
        ''' </summary>
        TP200 = 200
        ''' <summary>
        ''' translates to triggerpoint F-410 µm, end measure.
        ''' </summary>
        TP800 = 800
        ''' <summary>
        ''' not used
        ''' </summary>
        SP2 = 1002
        ''' <summary>
        ''' not used
        ''' </summary>
        SP6001 = 1600
        ''' <summary>
        ''' not used
        ''' </summary>
        SP6002 = 1602

        ''' <summary>
        ''' The values in this enum are not sequential. A new probe type needs an explicit value,
        ''' because an implicit one would take the previous value plus one, which is 2011 after
        ''' OTM310. Existing numbers must not change, since they are the index entries named in the
        ''' summary.
        ''' </summary>
        OTM310 = 2010
    End Enum
    ''' <summary>
    ''' CMM models
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CmcTypes As Short
        ''' <summary>
        ''' OTM 310, Z800
        ''' </summary>
        WPC2000
        ''' <summary>
        ''' OTM 300VA
        ''' </summary>
        WPC2010
        ''' <summary>
        ''' DZL9520 Mitutoyo
        ''' </summary>
        WPC2020
        ''' <summary>
        ''' DZL9520 Wenzel, DZL12925 Wenzel, sensoring
        ''' </summary>
        WPC2030
        ''' <summary>
        ''' prismo 7
        ''' </summary>
        WPC2040
    End Enum
    ''' <summary>
    ''' hardware zero switches GCode ``G28``
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum HomingReferenceMarkConfigurations

        ''' <summary>
        ''' unknown
        ''' </summary>
        Unknown = -1

        ''' <summary>
        ''' ``-1`` zeros direct mark
        ''' </summary>
        Mark = 0

        ''' <summary>
        ''' ``-1`` zeros mark with block stop
        ''' </summary>
        MarkLimit = 1

        ''' <summary>
        ''' ``.5`` zeros mark as soon pressed externl flag
        ''' </summary>
        MarkHomeFlag = 2

        ''' <summary>
        ''' ``0`` zeros direct external flag
        ''' </summary>
        HomeFlag = 3
    End Enum

    ''' <summary>
    ''' depending on Hardware configuration
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum HardwareLimitConfigurations

        ''' <summary>
        ''' unknown
        ''' </summary>
        Unknown = -1

        ''' <summary>
        ''' unused
        ''' </summary>
        None = 0


        ''' <summary>
        ''' Standard
        ''' 
        ''' use this as default
        ''' </summary>
        Standard = 1

        ''' <summary>
        '''  inverted active low (depending on hardware)
        ''' </summary>
        Inverted = 2

        ''' <summary>
        ''' limit switches inverted
        ''' </summary>
        HomeFlag = 3

        ''' <summary>
        ''' DZL 9520
        ''' </summary>
        EXELimit = 4
    End Enum
    ''' <summary>
    ''' sequence in z_x_y movements
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum HomeSequences
        ''' <summary>
        ''' Members are matched by numeric value, so reordering or renumbering changes which
        ''' sequence a stored or transmitted value selects. No member has the value 0, so an
        ''' uninitialised HomeSequences field holds a value that matches none of these names.
        ''' </summary>
        z_x_y = 1
        z_y_x = 2
        z_xy = 3
        xy = 4
        x_y = 5
        y_x = 6
    End Enum
    ''' <summary>
    ''' -1 indicates not available status
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CmcPhases

        ''' <summary>
        ''' -1
        ''' </summary>
        NotAvailable = -1

        ''' <summary>
        ''' 0
        ''' </summary>
        Progdeaktiv = 0

        ''' <summary>
        ''' 1
        ''' </summary>
        InitProg = 1

        ''' <summary>
        ''' 2
        ''' </summary>
        GoStartPos = 2

        ''' <summary>
        ''' 3
        ''' </summary>
        GoFirstMove = 3

        ''' <summary>
        ''' 4
        ''' </summary>
        CalcEndPoint = 4

        ''' <summary>
        ''' 5
        ''' </summary>
        LostKontakt = 5


        ''' <summary>
        ''' 6
        ''' </summary>
        Prog_Run = 6

        ''' <summary>
        ''' 7
        ''' </summary>
        S_MoveZ_40G = 7


        ''' <summary>
        ''' 8
        ''' </summary>
        S_MovePX_40G = 8

        ''' <summary>
        ''' 9
        ''' </summary>
        S_MovePY_40G = 9


        ''' <summary>
        ''' 10
        ''' </summary>
        S_MoveNX_40G = 10


        ''' <summary>
        ''' 11
        ''' </summary>
        S_MoveNY_40G = 11


        ''' <summary>
        ''' 12
        ''' </summary>
        S_Solve_Matrix = 12


        ''' <summary>
        ''' 19
        ''' </summary>
        Prog_Restart = 19
    End Enum
    ''' <summary>
    ''' error codes
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CmcErrors
        ''' <summary>
        ''' no error
        ''' </summary>
        NoError = 0
        ''' <summary>
        ''' manual abort, stop key pressed
        ''' </summary>
        OperatorStop = 1
        ''' <summary>
        ''' stop during measure as soon probe touchs workpiece
        ''' </summary>
        Kollision = 2
        ''' <summary>
        ''' no trigger point hit end of measure
        ''' </summary>
        NoProbeHit = 3
        ''' <summary>
        ''' cmm power off
        ''' </summary>
        EmergencyNotAUS = 4
        ''' <summary>
        ''' probe does not retreat after measure, another try should resolve 
        ''' metromec and Heidenhain probe
        ''' </summary>
        EmergencyEnschalter = 5
        ''' <summary>
        ''' VALLERIX Server internal error check logging
        ''' </summary>
        InternalError = 6
        ''' <summary>
        ''' probe does not retreat after measure, another try should resolve
        ''' metromec probe
        ''' </summary>
        Schleppfehler = 7
        ''' <summary>
        ''' Schneider App confirm message
        ''' </summary>
        SchneiderLimit = 8
        ''' <summary>
        ''' task out of valid limits
        ''' </summary>
        SoftwareEndlagen = 9
        ''' <summary>
        ''' operator left CMM
        ''' </summary>
        Tasteroffen = 10
        ''' <summary>
        ''' operator leftr CMM, metromec probe
        ''' </summary>
        TasteroffenMetromec = 11
        ''' <summary>
        ''' EXE fail and not retreated to start point 
        ''' </summary>
        EXEFail = 12
        ''' <summary>
        ''' from kernel service application when  PMAC power is off
        ''' </summary>
        Powerfail = 13
        ''' <summary>
        ''' macro EMERGSTOP fehleranlauf
        ''' </summary>
        ServoFault = 14
        ''' <summary>
        ''' macro EMERGSTOP PICS error
        ''' </summary>
        PICSError = 15
        ''' <summary>
        ''' macro EMERGSTOP Druckluft
        ''' </summary>
        NoAir = 16
        ''' <summary>
        ''' depreciated
        ''' </summary>
        ToLongMoveZ = 17
        ''' <summary>
        ''' PHS
        ''' </summary>
        PHSnotRef = 18
        ''' <summary>
        ''' macro EMERGSTOP PHS
        ''' </summary>
        FehlerPHS = 19
        ''' <summary>
        ''' PHS
        ''' </summary>
        PHSZielfenster = 20
        ''' <summary>
        ''' PHS
        ''' </summary>
        PHSSwLimit = 22
        ''' <summary>
        ''' macro EMERGETOP error during brake
        ''' </summary>
        Messtaster = 21
        ''' <summary>
        ''' depreciated
        ''' </summary>
        Tastpunkt = 24
        ''' <summary>
        ''' depreciated
        ''' </summary>
        MesstasterScannen = 25
        ''' <summary>
        ''' depreciated
        ''' </summary>
        InitialisierungMesstaster = 26

        ''' <summary>
        ''' PMAC return code 30
        ''' </summary>
        PMACRuntimeError = 30
        ''' <summary>
        ''' PMAC return code 31
        ''' </summary>
        PMACTimereEntryError = 31
        ''' <summary>
        ''' PMAC return code 32
        ''' </summary>
        ErrorInitCmm = 32
        ''' <summary>
        ''' PMAC return code 33
        ''' </summary>
        UnknownCommand = 33
        ''' <summary>
        ''' PMAC return code 35
        ''' </summary>
        FehlerAC2Karte = 35
        ''' <summary>
        ''' PMAC return code 36
        ''' </summary>
        FehlerMacrokommunikation = 36
        ''' <summary>
        ''' PMAC return codes 37
        ''' </summary>
        ErrorDAQ = 37

        ''' <summary>
        ''' the probe cable can not switched
        ''' </summary>
        ErrorProbeSwitch = 40
    End Enum
End Namespace
