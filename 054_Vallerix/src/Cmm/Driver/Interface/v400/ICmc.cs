using System;
using System.Runtime.InteropServices;
using System.Xml.Serialization;

namespace Vallerix.Cmm.Driver.Interface.v400
{
    #region enumerations

    /// <summary>
    /// Values are part of the COM contract; clients compare numbers, so existing members must keep
    /// their values and gaps such as 23, 27 to 29 and 34 stay unused.
    /// </summary>
    [ComVisible(true), Guid("0EA58EA5-0D3E-4B84-A1E0-EE4FC9104A3D")]
    public enum CMM_ERRORS
    {
        /// <summary>
        /// Negative sentinel for a code the driver cannot map; zero alone means success.
        /// </summary>
        CE_XXX_UNKNOWN = -1,      //  Unknown error
        CE_000_NO_ERROR = 0,      //  No error
        CE_001_OPERATOR_STOP = 1,      //  Operator stop
        CE_002_COLLISION = 2,      //  Collision
        CE_003_NO_PROBE_HIT = 3,      //  No probe hit
        CE_004_EMERGENCY_STOP = 4,      //  Emergency stop
        CE_005_EMERGENCY_LIMIT = 5,      //  Emergency limit
        CE_006_INTERNAL_ERROR = 6,      //  Internal error
        CE_007_FOLLOWING_ERROR = 7,      //  Following error
        CE_008_SCHNEIDER_LIMIT = 8,      //  Schneider limits exceeded
        CE_009_SOFTWARE_LIMIT = 9,      //  Software limit exceeded
        CE_010_PROBE_OPEN = 10,   //  Probe open error
        CE_011_PROBE_OPEN_METROMEC = 11,   //  Probe open
        CE_012_EXE_FAIL = 12,   //  Exe-operation failed
        CE_013_POWER_FAILURE = 13,   //  Power failure
        CE_014_SERVO_FAULT = 14,   //  servo fault
        CE_015_PICS_ERROR = 15,   //  PICS error
        CE_016_NO_AIR = 16,   //  Air pressure off
        CE_017_TOO_LONG_MOVE_Z = 17,   //  MoveZ to long, probably no contact!
        CE_018_PHS_NO_REF = 18,   //  PHS - no reference
        CE_019_PHS_ERROR = 19,   //  PHS - motor error
        CE_020_PHS_TARGET_WINDOW = 20,   //  PHS - on target error
        CE_021_MEASURING_PROBE = 21,   //  Measuring Probe
        CE_022_PHS_SOFTWARE_LIMIT = 22,   //  PHS - Software Limit
        CE_024_PROBE_POINT = 24,   //  Geometry ProbePoint error
        CE_025_MEASURING_PROBE_SCAN = 25,   //  Measuring Probe during SCAN
        CE_026_MEASURING_PROBE_INIT = 26,   //  Measuring Probe (P&Q out of calibrating area)
        CE_030_PMAC_RUNTIME_ERROR = 30,   //  PMAC Error
        CE_031_PMAC_TIME_REENTRY_ERROR = 31,   //  Scan Time-Out
        CE_032_ERROR_INIT_CMM = 32,   //  InitCmm not successful
        CE_033_UNKNOWN_COMMAND = 33,   //  Unknown Command on CMM-Level
        CE_035_AC2_CARD = 35,   //  AC2 Control card
        CE_036_MACRO_COMMUNICATION = 36,   //  Macro-communication
        CE_037_DAQ = 37,   //  Data acquisition error
        CE_040_PROBE_SWITCH = 40,   //  probe head change LSLA not recovered
    };

    /// <summary>
    /// Numbered mode codes passed to SetMode and reported in tCmcStatus.ModeNumber; the number in
    /// each name matches its value, and missing numbers are intentionally not assigned here.
    /// </summary>
    [ComVisible(true), Guid("6C0C6F58-03D2-42E3-884D-BC4B8EDFE82D")]
    public enum CMM_MODES
    {
        CM_XXX_UNKNOWN = -1,      //  Unknown Command
        CM_000_EMERGENCY = 0,      //  Emergency stop       
        CM_001_JOYSTICK = 1,      //  Joystick movement En  
        CM_002_CNC = 2,      //  CNC movement             
        CM_003_HOME = 3,      //  HOME move/status         
        CM_004_STEPPING = 4,      //  Stepping/distance wheel  
        CM_005_MILLING = 5,      //  Milling with max speed   
        CM_007_PROBE_CHANGE = 7,      //  CMM probehead change "start-Code"
        CM_008_PROBE_ACTIVATE = 8,      //  CMM probehead change "close-Code"
        CM_009_MANUAL = 9,      //  Manual movement          
        CM_010_USER_STOP = 10,     //  User stop                
        CM_011_ENABLE_SPINDLE = 11,     //  Enable power amps        
        CM_012_DISABLE_SPINDLE = 12,     //  Disable power amps       
        CM_013_RESET_ROT_AXIS = 13,     //  Restore angles for planar/polar correction   
        CM_014_STEPPING_MODE = 14,     //  Stepping instead of distance wheel
        CM_015_MILLING = 15,     //  Milling with programmable speed
        CM_016_SCAN = 16,     //  SCAN/PROBE/SCANHIT code  
        CM_017_CALIBRATION_PROBE = 17,     //  Probe calibration code   
        CM_018_HOME_PROBE = 18,     //  PH HOME
        CM_019_SCAN_ROTARY = 19,     //  SCAN with rotary axis    
        CM_020_RESET_PHS = 20,     //  Reset PHS
        CM_021_CNC_PHS = 21,     //  CNC move command PHS
        CM_022_HOME_PHS = 22,     //  PHS HOME
        CM_023_JOYSTICK_PHS = 23,     //  Joystick movement PHS
        CM_024_ZOOM_LED_CNC = 24,     //  ZoomLED CNC
        CM_025_ZOOM_CNC = 25,     //  Zoom CNC                 
        CM_026_ZOOM_HOME = 26,     //  Zoom HOME                
        CM_027_ZOOM_JOY = 27,     //  Zoom JOY/distance wheel  
        CM_028_LED_LIGHT_HOME = 28,     //  LED Backlight HOME       
        CM_029_LED_LIGHT_CNC = 29,     //  LED Backlight CNC        
        CM_032_CNC_ROTARY = 32,     //  CNC follower move command with rotary
        CM_040_CNC_OPTICAL = 40,     //  CNC follower move command for optical endmill with TNC
        CM_041_CNC_IMAGE = 41,     //  CNC follower move command for optical endmill 
        CM_042_JOYSTICK_OPTICAL = 42,     //  Joystick movement En for optical endmill with TNC
        CM_045_HOME_OPTICAL = 45,     //  CNC follower move command for optical endmill to Optical Z-Line Position
        CM_051_PROBE_INIT = 51,     //  CMM probe initialization "AN-Code"
        CM_052_PROBE_CHANGE = 52,     //  CMM probehead change "Token-Id" + High/Low
        CM_053_PICS_ON = 53,     //  PICS on | on extended meas mode
        CM_054_CNC_PAUSE = 54,     //  CNC pause: for smal CNC move commands
        CM_058_AXIS_REASSIGNMENT = 58,     //  toggle CMM-Axes with MT-Axes for polar/cylindric measurements
        CM_059_LOAD_PROBE_CALIBRATION = 59,     //  Load mill probe calibration
        CM_060_ZSCAN = 60,     //  ZSCAN CNC
        CM_070_BT_JOYSTICK_HOME = 70,    //  BT Joystick movement with HOME
        CM_071_INIT_BUFFER = 71,    //  Init Buffer
        CM_072_INIT_HW_LIMIT = 72,    //  Init HW limit
    };

    /// <summary>
    /// Phase codes reported in tCmcStatus.PhaseNumber while a program runs; values are fixed by the
    /// COM contract.
    /// </summary>
    [ComVisible(true), Guid("8D437D7F-59E4-4AB4-91B7-B4931DF78ADE")]
    public enum CMM_PHASES
    {
        CP_XXX_UNKNOWN = -1, //  Unknown phase
        CP_000_PROG_DEACTIVE = 0,  //  Program deactive
        CP_001_INIT_PROG = 1,  //  Init program
        CP_002_GO_START_POS = 2,  //  GoStartPos
        CP_003_GO_FIRST_MOVE = 3,  //  GoFirstMove
        CP_004_CALC_END_POINT = 4,  //  Calc end point
        CP_005_LOST_CONTACT = 5,  //  Lost contact error
        CP_006_PROG_RUN = 6,  //  Program run
        CP_007_S_MOVEZ_40G = 7,  //  Scan MoveZ 4.0 only
        CP_008_S_MOVEPX_40G = 8,  //  Scan MovePX 4.0 only
        CP_009_S_MOVEPY_40G = 9,  // Scan MovePY 4.0 only
        CP_010_S_MOVENX_40G = 10, // Scan MoveNX 4.0 only
        CP_011_S_MOVENY_40G = 11, // Scan MoveNY 4.0 only
        CP_012_S_SOLVE_MATRIX = 12, // Scan Solve Matrix 4.0 only
        CP_019_PROG_RESTART = 19, // Program restart
    };
    #endregion

    #region public structs
    // Data structures

    [ComVisible(true), Guid("4E263563-2CCE-4DAD-86E3-174181F382E8")]
    public struct tCmcXtdStatus
    {
        public bool IsOverrideActive;
        public bool IsProbeEnabled;
        public bool IsProbeChangeDetected;
        public bool IsProbeChangeInProgress;
        public bool IsServoPowerOn;
        public bool IsMovesBufferLocked;
        public bool IsEmergencyButtonPressed;
        /// <summary>
        /// Only meaningful when tCmcStatus.HaveError is set; CE_000_NO_ERROR otherwise.
        /// </summary>
        public CMM_ERRORS ErrorNumber;
        /// <summary>
        /// Bit mask of axes involved in the error, one bit per axis.
        /// </summary>
        public int ErrorAxesBits;
        public int MoveId;
        /// <summary>
        /// Count of entries currently queued, which a caller can compare against what it intends to
        /// pass to SetMoves.
        /// </summary>
        public int MovesBufferCount;
        public int ProbePointsBufferCount;
    }

    [ComVisible(true), Guid("CB8F1527-5B5C-441F-B3CB-193485B3EBCE")]
    public struct tErrorResponse
    {
        public int Severity;
        public int Number;
        [MarshalAs(UnmanagedType.BStr)]
        public string Method;
        [MarshalAs(UnmanagedType.BStr)]
        public string Text;
    }

    /// <summary>
    /// Pack = 1 with sequential layout fixes the field order and removes padding, so arrays of this
    /// struct can be copied as a flat block; reordering or inserting fields changes the binary
    /// layout seen by clients.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), Guid("0CADC356-F4C4-486A-BCDB-9C08E70DEE61"), ComVisible(true)]
    public struct tProbePoint
    {
        // X-value of probepoint
        public double X;
        // Y-value of probepoint
        public double Y;
        // Z-value of probepoint
        public double Z;
        // ball diameter of probepoint
        public double R;
        // X2-value of probepoint
        public double X2;
        // Y2-value of probepoint
        public double Y2;
        // X component of surface (-1 to 1)
        public double I;
        // Y component of surface (-1 to 1)
        public double J;
        // Z component of surface (-1 to 1)
        public double K;
        // A rotation of device when point was taken
        public double A;
        // B rotation of device when point was taken
        public double B;
        // Move band number of probepoint
        public int MoveID;
        // Id of point
        public int PointID;
        // Time Stamp of measurement
        public int TimeStamp;
    };

    /// <summary>
    /// Same packed layout rule as tProbePoint: 11 doubles then 3 ints, 100 bytes per element; the
    /// meaning of Val01 to Val11 and Par01 depends on Type.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1), Guid("116D87D7-EE06-4372-B090-DB6B6EABBE64"), ComVisible(true)]
    public struct tMovePoint
    {
        public double Val01;
        public double Val02;
        public double Val03;
        public double Val04;
        public double Val05;
        public double Val06;
        public double Val07;
        public double Val08;
        public double Val09;
        public double Val10;
        public double Val11;
        public int Par01;
        // Id of point
        public int MoveID;
        // Type of point
        public int Type;
    };

    /// <summary>
    /// Deflection is carried as integers, unlike the double deflections used by
    /// Get/SetDesiredDeflection.
    /// </summary>
    [ComVisible(true), Guid("664FE43C-6ED8-488C-8D4E-4116638A22A9")]
    public struct tDeflection
    {
        public int P;
        public int Q;
        public int R;
    };

    /// <summary>
    /// Nine coefficients of a 3 by 3 matrix, stored row by row as X, Y, Z rows.
    /// </summary>
    [ComVisible(true), Guid("9163EFD1-15DE-4CC2-A401-3B20A27781C0")]
    public struct tMatrix
    {
        public double X1;
        public double X2;
        public double X3;
        public double Y1;
        public double Y2;
        public double Y3;
        public double Z1;
        public double Z2;
        public double Z3;
    }

    [ComVisible(true), Guid("618CD65B-A073-444A-A829-2D47E6A30E9A")]
    public struct tCmcStatus
    {
        public bool IsMoving;
        public bool IsProbeDeflected;
        public bool IsMovesBufferFull;
        public bool IsHomed;
        public bool IsHomedHead;
        public bool IsEndOfSequence;
        public bool HaveError;
        public bool HaveProbePoints;
        public CMM_MODES ModeNumber;
        public CMM_PHASES PhaseNumber;
        public double X;
        public double Y;
        public double Z;
        public double R;
        public double A;
        public double B;
        public double I;
        public double J;
        public double K;
    }

    [ComVisible(true), Guid("2362D609-2155-4366-A2F2-62C1555577C7")]
    public struct tProperty
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string Name;
        [MarshalAs(UnmanagedType.BStr)]
        public string Type;
    }

    /// <summary>
    /// Root COM object; the sub-interfaces are obtained through its properties, and every method
    /// reports failure through tResponse rather than by throwing.
    /// </summary>
    [ComVisible(true), Guid("9CDF9185-3E81-4FC7-A018-B6E3B7AAEBD2")]
    public interface ICmc
    {
        IProbe Probe { get; }
        IController Controller { get; }
        IOptical Optical { get; }
        IProbeHead ProbeHead { get; }
        IHandTerminal HandTerminal { get; }

        /// <summary>
        /// Open a session before other calls and close it with EndSession when done.
        /// </summary>
        tResponse StartSession();
        tResponse EndSession();
        #region cmm control methods

        tResponse AbortE();
        tResponse GetErrorInfo(CMM_ERRORS errorNumber, ref string info);
        tResponse GetModeInfo(CMM_MODES modeNumber, ref string info);
        tResponse GetPhaseInfo(CMM_PHASES phaseNumber, ref string info);

        tResponse GetStatus(ref tCmcStatus status);
        /// <summary>
        /// Fills both the basic and the extended status in one call so the two snapshots belong
        /// together.
        /// </summary>
        tResponse GetXtdStatus(ref tCmcStatus status, ref tCmcXtdStatus statusxtd);
        /// <summary>
        /// count is in and out: callers pass the array capacity and read back the number of points
        /// returned; pps may be reallocated across the COM boundary.
        /// </summary>
        tResponse GetProbePoints(ref tProbePoint[] pps, ref int count);
        /// <summary>
        /// count is in and out, like GetProbePoints; fewer moves may be accepted than offered when
        /// the buffer fills, see IsMovesBufferFull.
        /// </summary>
        tResponse SetMoves(ref tMovePoint[] mps, ref int count);
        tResponse SetMode(CMM_MODES modeNumber);
        tResponse SetOverrideActive(bool flag);
        tResponse SetMovesBufferLocked(bool flag);
        tResponse SetEndOfSequence(bool flag);
        tResponse SetProp(string name, string value);
        tResponse GetProp(string name, ref string value);
        /// <summary>
        /// props is returned as a new array; its length gives the number of properties found.
        /// </summary>
        tResponse EnumProp(string name, ref tProperty[] props);
        tResponse EnumAllProp(string name, ref tProperty[] props);
        tResponse SetFastBuffersEnabled(bool flag);

        #endregion
    }

    [ComVisible(true), Guid("B68D1C82-5894-4431-927B-4421B3253CE2")]
    public interface IProbe
    {
        #region calibration/deflection methods

        tResponse GetCalibrationMatrix(ref tMatrix matrix);

        /// <summary>
        /// Passed by value; the driver does not change the caller's matrix.
        /// </summary>
        tResponse SetCalibrationMatrix(tMatrix matrix);

        tResponse GetZeroDeflectionOffset(ref tDeflection offset);
        tResponse GetZeroDeflectionProbePointEnabled(ref bool flag);
        tResponse SetZeroDeflectionProbePointEnabled(bool flag);
        tResponse SetEnabled(bool flag);
        tResponse GetActualDeflection(ref tDeflection deflection);

        tResponse GetDesiredDeflection(ref double deflection);

        tResponse SetDesiredDeflection(double deflection);

        tResponse GetMaximumDeflection(ref tDeflection deflection);

        tResponse SetMaximumDeflection(tDeflection deflection);

        tResponse GetMinimumDeflectionForMeas(ref double deflection);

        tResponse SetMinimumDeflectionForMeas(double deflection);

        #endregion
    }

    [ComVisible(true), Guid("994E1954-3A5E-4EF2-81ED-84C05433DECF")]
    public interface IController
    {
        #region controller methods

        /// <summary>
        /// Raw command string passed through to the controller; response receives its reply text.
        /// </summary>
        tResponse Send(string command, ref string response);

        tResponse SendAssignment(string variable, double value);

        /// <summary>
        /// variables and values are paired by index, so both arrays must be the same length.
        /// </summary>
        tResponse SendAssignments(string[] variables, double[] values);

        tResponse SendQuery(string variable, ref double value);

        /// <summary>
        /// values is filled in the order of variables.
        /// </summary>
        tResponse SendQueries(string[] variables, ref double[] values);

        tResponse SendBuffer(string buffer, ref string response);

        tResponse Reset();

        #endregion
    }

    /// <summary>
    /// Dual interface so script clients can call through IDispatch as well as the vtable.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true), Guid("680A6117-74AC-40BF-B3E3-D7D2317FAE2E")]
    public interface IHandTerminal
    {
        tResponse Send(string command, ref string response);
    }

    [ComVisible(true), Guid("26D85F11-56A1-4AA6-938C-F2DF2A950D85")]
    public interface IProbeHead
    {
        tResponse Send(string command, ref string response);
    }

    /// <summary>
    /// Only two outcomes; details of a failure are in tResponse.ErrorResponse.
    /// </summary>
    [ComVisible(true), Guid("07982E78-09AA-4DBA-80EF-1574224F9A49")]
    public enum RETURN_CODES
    {
        RC_ERROR = -1,
        RC_OK = 0,
    }

    [ComVisible(true), Guid("59249F3E-22C2-4584-A3A8-44C552EA7863")]
    public struct tResponse
    {
        // Response code, RC_Xxx
        public RETURN_CODES Code;
        // Error description, valid only when Code==RC_ERROR
        public tErrorResponse ErrorResponse;
    }

    /// <summary>
    /// Holds only constants and no instance fields, so the layout attribute has no effect on them;
    /// the constants give the upper bounds for the maxNumLines and MaxNumPoints arguments of
    /// IOptical.GetProbePoints.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct LineScanConstants
    {
        /// <summary>
        /// With these bounds a full request spans at most 512 × 2048 = 1,048,576 points.
        /// </summary>
        public const int MAX_NUM_LINES = 512;
        public const int MAX_NUM_POINTS = 2048;
    }

    [StructLayout(LayoutKind.Sequential, Pack = 1), Guid("38429E6B-ACEA-422A-B7A9-042BFA4DD26D"), ComVisible(true)]
    public struct tLineScanStatus
    {
        public bool IsInErrorState;
        public bool IsDataAcquisitionStarted;
    };

    [ComVisible(true), Guid("946C9D81-205F-48B5-B745-8392E929129D")]
    public interface IOptical
    {
        /// <summary>
        /// Callers pass capacities in maxNumLines and MaxNumPoints and read back the counts
        /// actually filled; fifoCount reports what remains in the device buffer after this read.
        /// </summary>
        tResponse GetProbePoints(ref tLineScanPoint[] pps,
            int maxNumLines, ref int numLines,
            int MaxNumPoints, ref int numPoints, ref int fifoCount);

        tResponse GetStatus(ref tLineScanStatus status);
        tResponse ClearBuffer();
        /// <summary>
        /// Until this call, IsDataAcquisitionStarted in GetStatus stays false.
        /// </summary>
        tResponse StartDataAcquisition();
        tResponse StopDataAcquisition();
        tResponse SetTriggersEnabled(bool value);
    }

    /// <summary>
    /// Path selector values used with CM_016_SCAN; the path kind sits in the third hex digit from
    /// the right, e.g. 0x30000 for 3 and 0xA0000 for 10, leaving the lower 16 bits free.
    /// </summary>
    [ComVisible(true), Guid("BE02FF4F-A048-4520-AC4F-A9CA1DB5CEC3")]
    public enum CM_016
    {
        /// <summary>Unknown path</summary>
        CM_000_UNKNOWN_PATH = 0,
        CM_003_KNOWN_PATH = 0x30000,
        CM_010_MIX_PATH = 0xA0000
    }

    #endregion
}
