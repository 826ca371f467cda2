using System;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Token kinds produced when splitting a command argument string.
    /// </summary>
    public enum argItemType
    {
        /// <summary>
        /// Comma symbol : ,
        /// </summary>
        ARGCOMMA,
        /// <summary>
        /// Dot symbol surrounding tag number : .
        /// </summary>
        ARGDOT,
        /// <summary>
        /// Real number (including negative, scientific or normal) : -343.432E-2, 999.798, etc.
        /// </summary>
        ARGDOUBLE,
        /// <summary>
        /// Command or Event tag number : EXXXX, XXXXY
        /// </summary>
        ARGETAG,
        /// <summary>
        /// Keyword/Property name : [A-Za-z]*
        /// </summary>
        ARGKEYWORD,
        /// <summary>
        /// Open parenthesis : (
        /// </summary>
        ARGPARENOPN,
        /// <summary>
        /// Closed parenthesis : )
        /// </summary>
        ARGPARENCLS,
        /// <summary>
        /// String : 'abcABC', "daDFGS", etc.
        /// </summary>
        ARGSTRING,
        /// <summary>
        /// Separator between properties : $
        /// </summary>
        ARGDOLLAR,
        /// <summary>
        /// Blank between items
        /// </summary>
        ARGBLANK
    }

    public enum ToolTypes
    {
        /// <summary>
        /// Values look like bit flags, but nothing shown combines them.
        /// </summary>
        TOOL_UNKNOWN = 0x000,
        TOOL_TACTILE = 0x001,
        TOOL_OPTICAL = 0x002
    }
    /// <summary>
    /// Lifecycle of a queued transaction in the order of the states listed; Dispose sets DISPOSED.
    /// </summary>
    public enum TransactionState
    {
        /// <summary>
        /// Entry waiting to be put onto the execute or queue. Information about the command it represents is emptied as well. Two state transitions for responses.
        /// </summary>
        IDLE,
        /// <summary>
        /// Entry waiting to be put onto the execute or queue. Information about the command it represents is emptied as well. Three state transitions for responses.
        /// </summary>
        ACK,
        /// <summary>
        /// Entry waiting for telegram to be sent to the controller for execution from the execute queue. Single state transition for responses.
        /// </summary>
        EXECUTE,
        /// <summary>
        /// Entry that has had its telegram sent to the controller, is waiting for a response. Command has been, but not completed, sent to controller.
        /// </summary>
        EXECUTING,
        /// <summary>
        /// Entry is acquiring data. No telegram is sent to the controller. Command has been, but not completed, sent to controller. Used as a wait state only.
        /// </summary>
        ACQUIRING,
        /// <summary>
        /// Entry is completeing its execution. No telegram is sent to the controller. Command has been, but not completed, sent to controller. Used as a wait state only.
        /// </summary>
        COMPLETING,
        /// <summary>
        /// Entry and the commands is being logically, not physically, deleted. A precursor to deleting.
        /// </summary>
        COMPLETE,
        /// <summary>
        /// Entry and the commands is being physically deleted.
        /// </summary>
        DISPOSED
    }
    public enum changeToolActionType
    {
        /// <summary>
        /// Move to retract
        /// </summary>
        MoveAuto,
        /// <summary>
        /// Move to retract joystick movement
        /// </summary>
        MoveMan,
        /// <summary>
        /// Move to zeroing
        /// </summary>
        Rotate,
        /// <summary>
        /// Swap between the first and second tool in the list
        /// </summary>
        Switch
    }
    /// <summary>
    /// Numbers are set explicitly so they stay fixed. New names must get new numbers, and names
    /// ending in E map to event tags in Tag.setTagType.
    /// </summary>
    public enum commandNameType
    {
        Null = 0,
        AbortE = 1,
        AlignPart = 2,
        AlignTool = 3,
        CenterPart = 4,
        ChangeTool = 5,
        ClearAllErrors = 6,
        DisableUser = 7,
        EnableUser = 8,
        EndSession = 9,
        EnumAllProp = 10,
        EnumProp = 11,
        EnumTools = 12,
        FindTool = 13,
        Get = 14,
        GetChangeToolAction = 15,
        GetCoordSystem = 16,
        GetCsyTransformation = 17,
        GetDMEVersion = 18,
        GetErrorInfo = 19,
        GetErrStatusE = 20,
        GetMachineClass = 21,
        GetProp = 22,
        GetPropE = 23,
        GetXtdErrStatus = 24,
        GoTo = 25,
        Home = 26,
        IsAlignable = 27,
        IsHomed = 28,
        IsUserEnabled = 29,
        LockAxis = 30,
        OnMoveReportE = 31,
        OnPtMeasReport = 32,
        OnScanReport = 33,
        PtMeas = 34,
        ReQualify = 35,
        ScanInCylEndIsPlane = 36,
        ScanInCylEndIsSphere = 37,
        ScanInPlaneEndIsCyl = 38,
        ScanInPlaneEndIsPlane = 39,
        ScanInPlaneEndIsSphere = 40,
        ScanOnCircle = 41,
        ScanOnCircleHint = 42,
        ScanOnLine = 43,
        ScanOnLineHint = 44,
        ScanUnknownHint = 45,
        SetCoordSystem = 46,
        SetCsyTransformation = 47,
        SetProp = 48,
        SetTool = 49,
        StartSession = 50,
        StopAllDaemons = 51,
        StopDaemon = 52,
        TiltCenterPart = 53,
        TiltPart = 54,

        /// <summary>
        /// Values from 55 up are extensions to the base command set.
        /// </summary>
        SaveActiveCoordSystem = 55,
        LoadCoordSystem = 56,
        DeleteCoordSystem = 57,
        EnumCoordSystems = 58,
        GetNamedCsyTransformation = 59,
        SaveNamedCsyTransformation = 60,
        CsyTransform = 61,
        CsyReverseTransform = 62,
        DataAcquire = 63,
        GetRawDataFile = 64,
        DelRawDataFile = 65,
        DeleteAcquisition = 66,
        DeleteAllAcquisitions = 67,
        WriteRawDataFile = 68,
        Calibrate = 69,
        Qualify = 70,
        EnumJoints = 71,
        SelectJoint = 72,
        CreateJoint = 73,
        DeleteJoint = 74,
        EnumModules = 75,
        SelectModule = 76,
        CreateModule = 77,
        DeleteModule = 78,
        SelectTool = 79,
        CreateTool = 80,
        DeleteTool = 81,
        CalculateJoint = 82,
        CalculateModule = 83,
        CalculateTool = 84,
        GetTool = 85,

        ControllerSend = 86,
        ControllerSendQuery = 87,
        ControllerSendAssignment = 88,

        AvrRadius = 89,
        CalcToolAlignment = 90,
        CalcToolAngles = 91,
        EnableOptimize = 92,
        DisableOptimize = 93,
        IsOptimizeEnabled = 94,
        EnableRotaryTableVarCsy = 95,
        EnumAllToolCollections = 96,
        EnumNameSpaces = 97,
        EnumToolCollection = 98,
        FeatureExtract = 99,
        GetRawDataBin = 100,
        GetRawDataShaMem = 101,
        ReleaseShaMem = 102,
        LockPosition = 103,
        OpenToolCollection = 104,
        PtMeasSelfCenter = 105,
        PtMeasSelfCenterLocked = 106,
        ROI = 107,
        ScanOnCurveHint = 108,
        ScanOnCurveDensity = 109,
        UseSmallestAngleToAlignTool = 110,
        ScanOnCurve = 111,
        ScanOnHelix = 112,
        ScanUnknownDensity = 113,
        Alignment = 114
    }
    public enum coordSysType
    {
        MachineCsy = 0,
        MoveableMachineCsy = 1,
        MultipleArmCsy = 2,
        PartCsy = 3,
        JogDisplayCsy = 4,
        JogMoveCsy = 5,
        SensorCsy = 6,
        EncoderCsy = 7,
        RotaryTableFixCsy = 8,
        // Systems that the server names for its own transforms.
        mcs = 9,
        Mmm = 10
    }
    /// <summary>
    /// Unknown and BufferFull share 0, and OK and IllegalTag share 1. A numeric value therefore
    /// cannot be turned back into one name, and ToString may return either.
    /// </summary>
    public enum errorNameType
    {
        Unknown = 0x00000,
        OK = 0x00001,

        /// <summary>
        /// The ranges group errors by area: 0 to 8 protocol, 500 general, 1000 machine, 1500 tool,
        /// 2000 probe, 2500 drive, 8000 custom.
        /// </summary>
        BufferFull = 0,
        IllegalTag = 1,
        NoSpaceAtPos6 = 2,
        Reserved3 = 3,
        Reserved4 = 4,
        Reserved5 = 5,
        TransactionAborted = 6,
        IllegalCharacter = 7,
        ProtocolError = 8,

        EmergencyStop = 500,
        UnsupportedCommand = 501,
        IncorrectArguments = 502,
        ControllerCommFailure = 503,
        ArgumentOutOfRange = 504,
        ArgumentNotRecognized = 505,
        ArgumentNotSupported = 506,
        IllegalCommand = 507,
        BadContext = 508,
        BadArgument = 509,
        BadProperty = 510,
        ErrorProcessingMethod = 511,
        NoDaemonsAreActive = 512,
        DaemonDoesNotExist = 513,
        UseClearAllErrorsToCont = 514,
        DaemonAlreadyExists = 515,

        MachineInErrorState = 1000,
        IllegalTouch = 1001,
        AxisDoesNotExist = 1002,
        NoTouch = 1003,
        NumAnglNotSupOnCurrDev = 1004,
        ErrorDuringHome = 1005,
        SurfaceNotFound = 1006,
        ThetaOutOfRange = 1007,
        TargetPosOutOfMachVol = 1008,
        AirPressureOutOfRange = 1009,
        VectorHasNoNorm = 1010,
        UnableToMove = 1011,
        BadLockCombinations = 1012,
        CoordinateSystemNotFound = 1013,

        FailedToReseatHead = 1500, // Tool
        ProbeNotArmed = 1501,
        ToolNotFound = 1502,
        ToolNotDefined = 1503,
        CollectionNotFound = 1504,
        ToolNotAlignable = 1505,
        ToolPropertyNotApplicable = 1506,
        ToolNotAlignableToGivenOrientation = 1507,

        ToolNotCalibrated = 2000, // Probe
        HeadErrorExcessiveForce = 2001,
        TypeProbeDoesNotAllowOper = 2002,
        RawDataAcquisitionNotAvailable = 2003,
        NoSharedMemSpaceAvail = 2004,

        MachineLimitEncountered = 2500,    // Drive
        AxisNotActive = 2501,
        AxisPositionError = 2502,
        ScaleReadHeadFailure = 2503,
        Collision = 2504,
        SpecifiedAngleOutOfRange = 2505,
        PartNotAligned = 2506,

        CustErrGenericError = 8000,         // Custom errors
        CustErrDriverError = 8001,
        CustErrConfigFileError = 8002,
        CustErrBadConditions = 8003,
        CustErrConfigError = 8004,
        CustAcqNameAlreadyExist = 8005,
        CustErrorDuringCalibrate = 8006
    }

    public enum featureType
    {
        Cylinder = 0,
        CylinderRel = 1,
        Circle = 2,
        CircleRel = 3,
        Line = 4,
        Point = 5,
        Polygon2D = 6,
        Polygon3D = 7,
        Sphere = 8,
        SphereRel = 9
    }
    public enum lockAxesType
    {
        XFR = 0,
        YFR = 1,
        ZFR = 2,
        RFR = 3,
        PFR = 4
    }
}
