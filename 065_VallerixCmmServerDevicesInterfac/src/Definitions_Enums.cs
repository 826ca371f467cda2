/*
 * Fixes the numeric codes that the CMM device server, its calibration and test routines and COM
 * clients exchange as return values and status events. Each enum is a plain int at the COM
 * boundary, so only the number travels, and at run time an alias cannot be told from the first
 * name with that value. Every enum here has a member for 0, which is also what an unassigned field
 * or default(...) holds. Several names appear in more than one enum with different numbers, so an
 * int cast from one enum to another keeps the number, not the meaning.
 */
using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server.Devices.Interface
{
    // The device layer, the calibration and test servers and the I++ server name the members of
    // these enums in several ways; each value carries every name that its callers use for it.

    [ComVisible(true)]
    public enum RETURN_CODE
    {
        /// <summary>
        /// The device routines compare results with SUCCESS, so only 0 counts as success, and a
        /// RETURN_CODE field that was never assigned already reads as success.
        /// </summary>
        SUCCESS = 0,
        /// <summary>
        /// Aliases share one value, so a switch can hold only one case label per number (case
        /// NO_ERROR beside case SUCCESS does not compile). ToString or Enum.GetName of 0 may return
        /// any of these names, so traced text should not be matched on.
        /// </summary>
        NO_ERROR = SUCCESS, RETURN_OK = SUCCESS, RET_SUCCESS = SUCCESS, success = SUCCESS, RET_OK = SUCCESS,
        RC_SUCCESS = SUCCESS, RC_OK = SUCCESS, cOK = SUCCESS, Okay = SUCCESS, RETURN_CODE_NOERROR = SUCCESS,
        OK = SUCCESS, INF_NO_ERROR = SUCCESS, CMM_NO_ERROR = SUCCESS, CMC_NO_ERROR = SUCCESS, RET_NONE = SUCCESS,

        /// <summary>
        /// The device routines return FAILED when a handler delegate is missing and CMM_ERR when a
        /// driver call such as wpcSetMode reports false; both are 1, so a caller sees the same
        /// code.
        /// </summary>
        FAILED = 1,
        RET_ERROR = FAILED, RC_FAILURE = FAILED, CMM_ERR = FAILED, CMM_ERROR = FAILED, RET_TASK_FAILED = FAILED,
        hwindividual = FAILED, rcUnspecified = FAILED, SERVER_ERROR = FAILED,

        /// <summary>
        /// The validation and test starts return 2 when the controller status cannot be read, on a
        /// WPC error, on a bad tool setup and on a missing alignment. The point and deflection
        /// transforms return it when the calibration side reports anything but OK.
        /// </summary>
        CMM_BUSY = 2,
        CMC_BUSY = CMM_BUSY, devicebusy = CMM_BUSY, RET_BUSY = CMM_BUSY,

        /// <summary>
        /// CmmSetTool also returns 3 when the tool fails its requirements or its parameters cannot
        /// be read.
        /// </summary>
        CMM_NOT_INITIALIZED = 3,
        CMC_NOT_INITIALIZED = CMM_NOT_INITIALIZED, RET_NOT_INITIALIZED = CMM_NOT_INITIALIZED,
        RET_NOT_OPEN = CMM_NOT_INITIALIZED, RC_SERVER_EVENTS_ERROR = CMM_NOT_INITIALIZED,

        COM_NOT_IMPLEMENTED = 4,
        REQ_NOT_IMPLEMENTED = COM_NOT_IMPLEMENTED,

        CMM_COMMUNICATION_ERROR = 5,
        ERROR_COMMUNICATION = CMM_COMMUNICATION_ERROR, workpiececollision = CMM_COMMUNICATION_ERROR,

        RC_CMM_DRIVER_ERROR = 6,
        RETURN_CODE_WPC_MOTION_ERROR = RC_CMM_DRIVER_ERROR, misalignedSeries = RC_CMM_DRIVER_ERROR,

        /// <summary>
        /// CmmSetMode and CmmEnableUser return 7 when the controller does not reach the requested
        /// mode within their wait; CmmEnableUser waits 3000 ms.
        /// </summary>
        CMM_TIMEOUT = 7,
        RET_TIMEOUT = CMM_TIMEOUT,

        RETURN_INVALID_REQUEST = 8,
        RET_PARAMETER_INVALID = RETURN_INVALID_REQUEST, badargument = RETURN_INVALID_REQUEST,
        RETURN_CODE_ILLEGAL_VALUE = RETURN_INVALID_REQUEST, RETURN_CODE_ILLEGAL_TAG = RETURN_INVALID_REQUEST,

        RC_REQUEST_DENIED = 9,
        RETURN_CODE_WRONG_CMM_MODE = RC_REQUEST_DENIED,

        CALIBRATION_ERROR = 10,
        COMMUNICATION_ERROR = CMM_COMMUNICATION_ERROR, MOVEMENT_ERROR = RC_CMM_DRIVER_ERROR, TIMEOUT = CMM_TIMEOUT,
        NOT_INITIALIZED = CMM_NOT_INITIALIZED, INVALID_PARAMETER = RETURN_INVALID_REQUEST,
        OPERATION_NOT_ALLOWED = RC_REQUEST_DENIED,
        /// <summary>
        /// The explicit 11 matters because a member without an initializer takes the previous value
        /// plus one. Here that would be OPERATION_NOT_ALLOWED (9) + 1 = 10, the same number as
        /// CALIBRATION_ERROR.
        /// </summary>
        RET_VALUE_NOT_AVAIL = 11,
        TACTILE_MACHINE_COEFFICIENTS = 12,

        // Outcomes of a measuring run; the acceptance test tells each of them apart.
        CancelMeasurement = 20,
        /// <summary>
        /// Values 13 to 19 have no member, so (RETURN_CODE)15 is an unnamed value whose ToString is
        /// just "15".
        /// </summary>
        RET_CLIENT_ABORTS = CancelMeasurement, RET_CALL_FAILED = CancelMeasurement, USER_CANCELLED = CancelMeasurement,
        MvInvalidMeasurement = 21,
        RET_MEAS_OUT_OF_ORDER = MvInvalidMeasurement, OUT_OF_DATA = MvInvalidMeasurement,
        OutOfMemory = 22,
        MaximumSpeed = 23,
        MaximumAcceleration = 24,
        CollisionDetected = 25,
        NoMeasurement = 26,
        RET_NO_MEAS = NoMeasurement, NO_MEASURED_POINTS = NoMeasurement,
        MeasurementInterrupted = 27,
        NoTouchPath = 28,
        NotEnabled = 29,
        NoDataCaptured = 30,
        DataBufferChecksumError = 31,
        UnknownFixedRelPos = 32,
        IncompleteTouchPath = 33,
        TrialTipcenterCalculationFails = 34,
        CMM_DOOR_OPEN = 35,
        FUNCTION_NOT_ALLOWED = 36,
        INVALID_CALL = 37,
        INVALID_POSITION = 38,
        MOTOR_NOT_ON = 39,
        /// <summary>
        /// 40 is the highest value. Any int converts to this enum without error, so Enum.IsDefined
        /// is the way to test a number received from COM.
        /// </summary>
        PARAMETER_OUT_OF_RANGE = 40,
    }

    [ComVisible(true)]
    public enum CALIB_RETURN_CODE
    {
        /// <summary>
        /// OK is 0 while CALIB_DONE is 1. The point and deflection transforms accept only SUCCESS
        /// (0), so a handler that returned CALIB_DONE would be mapped there to CMM_BUSY.
        /// </summary>
        OK = 0,
        SUCCESS = OK, CAL_SUCCESS = OK, CALIB_OK = OK, NO_ERROR = OK,
        // a calibration routine's own success, which the server publishes as CALIB_DONE
        cCALIBCalibrateDone = OK,

        CALIB_DONE = 1,
        CALIB_FINISH = CALIB_DONE, CAL_CALIBRATION_SUCCESS = CALIB_DONE, COMPLETED = CALIB_DONE,
        MeasurementComplete = CALIB_DONE,

        CALIB_IN_PROGRESS = 2,
        CALIB_BUSY = CALIB_IN_PROGRESS, CAL_BUSY = CALIB_IN_PROGRESS,

        GENERAL_ABORT = 3,
        CALIB_ABORT = GENERAL_ABORT, CAL_ABORT = GENERAL_ABORT, CAL_ABORTED_BY_USER = GENERAL_ABORT, SUPENDED = GENERAL_ABORT,

        /// <summary>
        /// CALIB_RETURN_CODE.CMM_ERROR is 4, while RETURN_CODE.CMM_ERROR is 1.
        /// (RETURN_CODE)CALIB_RETURN_CODE.CMM_ERROR gives 4, which RETURN_CODE names
        /// COM_NOT_IMPLEMENTED.
        /// </summary>
        GENERAL_ERROR = 4,
        CALIB_ERROR = GENERAL_ERROR, ERROR = GENERAL_ERROR, CAL_WORK_FAILED = GENERAL_ERROR, CMM_ERROR = GENERAL_ERROR,
        CAL_OTHERERROR = GENERAL_ERROR, CALIB_UNEXPECTED_ERROR = GENERAL_ERROR, CAL_UNEXPECTED = GENERAL_ERROR,

        EVENT_SETUP_PROBLEM = 5,
        CAL_NOT_INITIALISED = EVENT_SETUP_PROBLEM, CAL_FAILED_INIT = EVENT_SETUP_PROBLEM,
        cDeviceInstructionMissingError = EVENT_SETUP_PROBLEM, TAG_QUEUE_FAILURE = EVENT_SETUP_PROBLEM,

        CALIB_MOVE_ERROR = 6,
        CALIB_GOTO_CIRCLE_FAILED = CALIB_MOVE_ERROR, CALIB_GOTO_SINGLE_TOUCH_FAILED = CALIB_MOVE_ERROR,
        cCALIBCalibrateMoveFailed = CALIB_MOVE_ERROR, CAL_GOTO_FAILED = CALIB_MOVE_ERROR,
        CAL_GOTO_FAILED_ACTUAL_DEFLECTION = CALIB_MOVE_ERROR,

        BAD_TOOL_DATA_PROBLEM = 7,
        BAD_PROBE_TYPE_PROBLEM = 8,
        INSUFFICIENT_DATA = 9,
        MIN_POINTS_SCAN_CALIBRATION_ERROR = INSUFFICIENT_DATA,
        ERR_CALIMERO_NODATA = 10,
        ERR_CALIMERO_ONPLANE = 11,
        ERR_CALIMERO_ONLINE = 12,
        ERR_CALIMERO_PARAMCMMFRAME = 13,
        ERR_CALIMERO_PARAMLINEPOINT = 14,

        cCALIBCalibrateTouchFailed = 15,
        CAL_POINT_MEAS_FAIL = cCALIBCalibrateTouchFailed, cCALIBCalibrateNoSuccessfulTouch = cCALIBCalibrateTouchFailed,
        cCALIBCalibrateSphereApproximated = 16,
        cCALIBCalibrateNoCalibrationStarted = 17,
        CAL_NO_CALIBRE_MANUAL = cCALIBCalibrateNoCalibrationStarted,
        cCALIBCalibrateCouldNotChangeMode = 18,
        CAL_SIGMA_ERROR_TOO_BIG = 19,
        CAL_NOT_SYMMETRICAL_SIGMA_ERROR = 20,
        CALIB_TIMEOUT = 21,
        CALIB_LACK_ORDER_WITH_SPHERE = 22,
        SCANNING_OPTIMIZE_COEFFICIENTS = 23,
    }

    [ComVisible(true)]
    public enum CMM_ERROR
    {
        CMM_ERROR_OK = 0,
        CMM_NO_ERROR = CMM_ERROR_OK, CMM_ERROR_NONE = CMM_ERROR_OK, EB_NO_ERROR = CMM_ERROR_OK,
        CMM_ERROR_GENERIC = 1,
        CMM_ERROR_POWERON = 2,
        CMM_ERROR_POWER_LINE = CMM_ERROR_POWERON,
        CMM_ERROR_EMERGENCY = 3,
        CMM_ERROR_EMERGENCY_STOP = CMM_ERROR_EMERGENCY,
        CMM_ERROR_NOTRUNNING = 4,
        CMM_ERROR_SYSTEM_IN_STANDBY = CMM_ERROR_NOTRUNNING,
        CMM_ERROR_REQUEST = 5,
        CMM_ERROR_NUMBER_NULL = CMM_ERROR_REQUEST,
        CMM_ERROR_RANGE = 6,
        CMM_ERROR_AXIS_LIMIT = CMM_ERROR_RANGE,
        CMM_ERROR_CONTROL = 7,
        CMM_ERROR_CONTROL2 = 8,
        CMM_ERROR_CONTROL3 = 9,
        CMM_ERROR_AXISLAG = 10,
        CMM_ERROR_AXISLAG2 = 11,
        CMM_ERROR_AXISLAG3 = 12,
        CMM_ERROR_LINE_DOWN = 13,
        CMM_ERROR_SELECT_PROBE = 14,
        CMM_ERROR_PROBE_LOCKED = 15,
        CMM_ERROR_SCAN_UNLOCK = 16,
        CMM_ERROR_AIR_PRESSURE = 17,
        CMM_ERROR_TEMPERATURE_IN_CONTROLLER = 18,
        CMM_ERROR_INSIDE_TEMP_TOO_HIGH = 19,
        CMM_ERROR_FABRICATION_TEMP = 20,
        CMM_ERROR_HOME_LOST = 21,
        CMM_ERROR_FALL_PROTECT = 22,
        CMM_ERROR_PH_TORQUE = 23,
        CMM_ERROR_SAFE_CUSTOMER_INTERFACE = 24,
        CMM_ERROR_CONTROLLER_PROBLEM = 25,
        CMM_ERROR_TUBE = 26,
        CMM_ERROR_XTM = 27,
        MEASURE_TYPE_NOT_READY = 28,
    }

    [ComVisible(true)]
    public enum CMM_HOME_STATUS
    {
        /// <summary>
        /// CHS_UNHOMED shares 0 with CMM_HOME_UNKNOWN, so an unknown home state and an unhomed
        /// machine carry the same number.
        /// </summary>
        CMM_HOME_UNKNOWN = 0,
        CMM_HOME_STS_PASSIVE = CMM_HOME_UNKNOWN, CHS_UNHOMED = CMM_HOME_UNKNOWN,
        CMM_HOME_BUSY = 1,
        CMM_HOME_STS_PENDING = CMM_HOME_BUSY,
        CMM_HOME_FINISH = 2,
        CMM_HOME_VALID = CMM_HOME_FINISH, CMM_HOME_STS_HOMED = CMM_HOME_FINISH, CHS_HOMED_BY_SENSOR = CMM_HOME_FINISH,
        CMM_HOME_ABORT = 3,
        CMM_HOME_STS_ABORTED = CMM_HOME_ABORT,
        CMM_HOME_ERROR = 4,
        CMM_HOME_INVALID = CMM_HOME_ERROR,
    }

    [ComVisible(true)]
    public enum EOM_STATUS
    {
        /// <summary>
        /// EOM_END and EOM_OK are both 0, while EOM_MORE (2) is a separate value.
        /// </summary>
        EOM_OK = 0,
        EOM_END = EOM_OK,
        EOM_BUSY = 1,
        EOM_MORE = 2,
        EOM_ERROR = 3,
        EOM_BAD_PROBE = EOM_ERROR, EOM_BAD_OBJECT = EOM_ERROR, EOM_TOLERANCE_ERROR = EOM_ERROR,
        EOM_LAG = 4,
        EOM_SFTYTO = 5,
        EOM_TIMEOUT = EOM_SFTYTO,
        EOM_ALARM = 6,
        EOM_OT = 7,
    }

    [ComVisible(true)]
    public enum MEAS_STATUS
    {
        /// <summary>
        /// The probe, object and tolerance errors all fold into MEAS_ERROR (5), so o_PtMeas carries
        /// no finer reason for them.
        /// </summary>
        MEAS_OK = 0,
        MEAS_POINT = MEAS_OK,
        MEAS_RESPONSE = 1,
        MEAS_END = 2,
        MEAS_PARTIAL_OK = 3,
        MEAS_PARTIAL_OK_AND_PLANE = 4,
        MEAS_ERROR = 5,
        MEAS_ERROR_PROBE = MEAS_ERROR, MEAS_ERROR_OBJECT = MEAS_ERROR, MEAS_TOLERANCE_ERROR = MEAS_ERROR,
        MEAS_ABORT = 6,
        MEAS_TO = 7,
        MEAS_SFTYTO = 8,
        MEAS_AXISLAG1 = 9,
        MEAS_AXISLAG2 = 10,
        MEAS_AXISLAG3 = 11,
        MEAS_STYLUS = 12,
    }

    [ComVisible(true)]
    public enum CMM_CALIB_STATUS
    {
        /// <summary>
        /// FINISHED is 0, the same as the passive state, so a run that has ended cannot be told
        /// from one that never started. The validation, ISO 10360 and ZRZ starts and
        /// ForceCalibInProgressStatus set IN_PROGRESS (1).
        /// </summary>
        CMM_CALIB_STS_PASSIVE = 0,
        FINISHED = CMM_CALIB_STS_PASSIVE,
        IN_PROGRESS = 1,
        BUSY = IN_PROGRESS, CALIBRATION_STATUS_BUSY = IN_PROGRESS, CMM_CALIB_STS_PENDING = IN_PROGRESS,
        ABORTED = 2,
        CMM_CALIB_STS_ABORTED = ABORTED,
    }

    [ComVisible(true)]
    public enum CMM_ALIGN_STATUS
    {
        /// <summary>
        /// With a probe head attached, the validation and test starts refuse anything but ALIGNED,
        /// so the default 0 blocks them. CmmAlignTool sets ALIGNED when both A and B are within
        /// 0.01 of the request; otherwise it sets ALIGNMENT_QUEUED before rotating. Without a head
        /// it only reports NOT_REQUIRED through the event.
        /// </summary>
        CMM_ALIGN_INVALID = 0,
        CMM_ALIGN_ERROR = CMM_ALIGN_INVALID, CMM_ALIGN_STS_FAILED = CMM_ALIGN_INVALID,
        ALIGNED = 1,
        CMM_ALIGN_VALID = ALIGNED, CMM_ALIGN_FINISH = ALIGNED, CMM_ALIGN_STS_SUCCESS = ALIGNED, CAS_FINISHED = ALIGNED,
        ALIGNMENT_QUEUED = 2,
        CMM_ALIGN_BUSY = ALIGNMENT_QUEUED, CMM_ALIGN_START = ALIGNMENT_QUEUED,
        NOT_REQUIRED = 3,
    }

    [ComVisible(true)]
    public enum CMM_ABORT_STATUS
    {
        /// <summary>
        /// ABORTED is the same 0 as SUCCEEDED, and roundtrip is the same 1 as CMM_ABORT_BUSY.
        /// </summary>
        SUCCEEDED = 0,
        CMM_ABORT_FINISH = SUCCEEDED, ABORTED = SUCCEEDED,
        CMM_ABORT_BUSY = 1,
        roundtrip = CMM_ABORT_BUSY,
        FAILED = 2,
        ERROR = FAILED, CMM_ABORT_ERROR = FAILED,
    }

    [ComVisible(true)]
    public enum ISO10360_STATUS
    {
        Idle = 0,
        Started = 1,
        CALIBRATING = 2,
        Completed = 3,
    }

    [ComVisible(true)]
    public enum ISO10360_RETURN_CODE
    {
        Okay = 0,
        ISO10360_RC_OK = Okay, Isotest_Completed = Okay,
        Isotest_UserInputFailed = 1,
        Isotest_UnexpectedError = 2,
        Isotest_Invalid_Config = 3,
        ISO10360_RC_ERR_REPETITION_COUNT = 4,
        Isotest_Invalid_Type = 5,
        ISO10360_RC_ERR_NOT_APPLICABLE = 6,
        Isotest_Cannot_Execute = 7,
        ISO10360_COMP_NOT_AVAILABLE = 8,
        Register_Isotest_Events = 9,
        MeasureSTGaugeFailed = 10,
        AutomaticMeasurementNotAccepted = 11,
        Axis_LocateFailed = 12,
    }

    [ComVisible(true)]
    public enum PH_ERROR
    {
        /// <summary>
        /// CmmAlignTool starts its error variables at PH_ERR (1). It also reports PH_ERR when
        /// i_GetError fails or no head is attached, so 1 in an align status event may mean the
        /// error was never read.
        /// </summary>
        none = 0,
        ok = none, NO_ERROR = none, PH_ERROR_SUCCESS = none,
        PH_ERROR_UNKNOWN = 1,
        PH_ERR = PH_ERROR_UNKNOWN,
        communications_error = 2,
        PH_NO_COMMUNICATION = communications_error, PH_ERROR_READ_POSITION_FAILED = communications_error,
        command = 3,
        COMMAND_UNKNOWN = command,
        busy = 4,
        hardware_limit = 5,
        POSITION_ERROR = hardware_limit,
        collision = 6,
        OBSTRUCT_ERROR = collision,
        OVERLOAD_ERROR = 7,
        DATUM_ERROR = 8,
        gold_contact = 9,
        disk_full = 10,
        disk_error = 11,
    }

    [ComVisible(true)]
    public enum PH_MODE
    {
        none = 0,
        hardware = 1,
        software = 2,
    }

    [ComVisible(true)]
    public enum SCAN_MODE
    {
        SCAN_ON_PLANE_STARTUP = 0,
        SCAN_ON_PLANE_SHORTPATH = 1,
        SCAN_ON_PLANE_LONGTPATH = 2,
        SCAN_ON_CURVE = 3,
        SCAN_PROBECALIB = 4,
    }

    [ComVisible(true)]
    public enum SCAN_ERROR
    {
        SCAN_ERROR_NONE = 0,
        SCAN_ERROR_TRANSITION = 1,
    }

    [ComVisible(true)]
    public enum SERVER_CMM_MODE
    {
        CMM_MODE_UNKNOWN = 0,
        CMM_MODE_AUTO = 1,
        MODE_AUTO = CMM_MODE_AUTO, CMM_AUTO_MODE = CMM_MODE_AUTO, Auto = CMM_MODE_AUTO, NORMAL = CMM_MODE_AUTO,
        // The device server asks for these with the joystick and user-stop modes of the
        // controller, which it reads back as the manual mode.
        CMM_MODE_MANUAL = 2,
        /// <summary>
        /// SERVER_CMM_MODE.PASSIVE is 2, an alias of CMM_MODE_MANUAL, not CMM_MODE_PASSIVE (3).
        /// When forced, CmmEnableUser polls until the current mode reads 2, or NORMAL (1) when
        /// taking the machine back.
        /// </summary>
        CMM_MODE_JOYSTICK = CMM_MODE_MANUAL, PASSIVE = CMM_MODE_MANUAL, Idle = CMM_MODE_MANUAL,
        CMM_MODE_PASSIVE = 3,
        CMM_MODE_TEACH = 4,
        CMM_MODE_OTHER = 5,
    }
}
