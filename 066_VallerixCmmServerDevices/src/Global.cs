/*
 * Declares the command-and-event contract for a CMM controller on the server side, plus small
 * value types and enums for the WPC command set. Callers drive the controller through the i_
 * methods, most of which return a RETURN_CODE. The o_ Action events report status and results, and
 * o_GoTo and o_PtMeas carry an int tag like the tag parameter of i_GoTo and i_PtMeas. The
 * Func-typed o_ events run the other way: only the implementing class can raise them, and it does
 * so to get answers from whoever subscribed. The enums and structs hold no behaviour, and their
 * numbers are fixed where given explicitly.
 */
using System;
using Vallerix.Cmm.Driver.Interface;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Server.Devices.Interface;

using Vallerix.Cmm.Driver.Interface.v400;

using Vallerix.Cmm.Server.Calibration;

namespace Vallerix.Cmm.Server.Devices
{
    /// <summary>
    /// Members split by direction: i_ members are called into the implementation, and o_ events are
    /// raised by it. Several i_ methods have an o_ counterpart with matching parameters; for
    /// example, i_Calibrated and o_Calibrated both take a CALIB_RETURN_CODE and a
    /// tCalibrationResult.
    /// </summary>
    public interface IWPC_CMM
    {
        #region IHOST_CONTROLLER
        void i_Start();
        void i_Stop();
        event Action o_Start;
        event Action o_Stop;
        #endregion

        #region ICOMMANDS
        /// <summary>
        /// Unlike the other commands, starting a session reports its outcome as a bool rather than
        /// a RETURN_CODE, so this return value alone cannot tell different failure causes apart.
        /// </summary>
        bool i_StartSession();
        RETURN_CODE i_EndSession();
        RETURN_CODE i_Home();
        RETURN_CODE i_Abort();

        RETURN_CODE i_SetMode(CMM_MODES modeID);
        /// <summary>
        /// The int tag has the same type as the first argument of o_GoTo, and WPCMovesDefs declares
        /// the WPC tag range as 1 through 4095 inclusive.
        /// </summary>
        RETURN_CODE i_GoTo(int tag, tCmcPosition pt);
        RETURN_CODE i_GoToOnCircle(int tag, tCmcPosition targetPosition, tCmcPosition circularCenter, tCmcPosition circularPlaneNormalVector);
        RETURN_CODE i_PtMeas(int tag, tCmcPosition pt);

        RETURN_CODE i_EnableUser(bool value, bool force);

        RETURN_CODE i_SetProp(string name, string value);
        /// <summary>
        /// Because these results come back through ref parameters, the caller must pass an
        /// initialised variable. For the array overloads, the implementation may replace the array
        /// reference itself rather than fill the one passed in.
        /// </summary>
        RETURN_CODE i_GetProp(string name, ref string value);
        RETURN_CODE i_EnumProp(string name, ref tProperty[] props);
        RETURN_CODE i_EnumAllProp(string name, ref tProperty[] props);

        RETURN_CODE i_SetTool(tTool tool);
        RETURN_CODE i_AlignTool(tAlignment alignment);
        RETURN_CODE i_Calibrate(tCalibrationConfig config);
        RETURN_CODE i_Qualify(tCalibrationConfig config);
        RETURN_CODE i_Validate(tValidationConfig config);

        RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints);
        RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition point);
        RETURN_CODE i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection);  
        RETURN_CODE i_TransformMatrix(CMM_PROBE_TYPE moduleType, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix);
        RETURN_CODE i_GetDefaultMatrix(CMM_PROBE_TYPE moduleType, ref tPolynomialCoefficients defaultMatrix);

        RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config);
        RETURN_CODE i_ExecuteZRZTest(tZRZConfig config);
        #endregion

        #region ICONTROLLER_EVENTS
        event Action<CMM_MODES> o_ModeChanged;
        event Action<tCmcPosition> o_ActualPosition;

        event Action<CMM_ERROR> o_Error;
        event Action<CMM_HOME_STATUS> o_HomeStatus;
        event Action<int, EOM_STATUS, tCmcPosition> o_GoTo;
        event Action<int, MEAS_STATUS, tProbePoint[]> o_PtMeas;


        event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Calibrated;
        event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Qualified;
        event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Validated;

        event Action<CMM_ALIGN_STATUS, PH_ERROR> o_AlignStatus;
        event Action<tAlignment> o_ActualAlignment;

        event Action<CMM_ABORT_STATUS> o_Aborted;
        event Action<CMM_CALIB_STATUS> o_CalibStatus;

        event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test;
        event Action<ISO10360_STATUS> o_ISO10360TestStatus;
        event Action<ZRZ_RETURN_CODE, tZRZResult> o_ExecutedZRZTest;
        event Action<ZRZ_STATUS> o_ZRZTestStatus;
        #endregion

        #region ICONTROLLER_FUNCTIONS
        /// <summary>
        /// If several handlers are attached to a Func-typed event, invoking it runs them all but
        /// returns only the last handler's result. If none are attached, the event field is null
        /// and cannot be invoked.
        /// </summary>
        event Func<string, int> o_RequestUserInput;

        event Func<tCalibrationConfig, tTool, tCmcPosition, CALIB_RETURN_CODE> o_Calibrate;
        event Func<tCalibrationConfig, tTool, tCmcPosition, CALIB_RETURN_CODE> o_Qualify;
        event Func<tValidationConfig, tTool, tCmcPosition, CALIB_RETURN_CODE> o_Validate;
        event Func<tTool, CALIB_RETURN_CODE> o_SetTool;
        event Func<int, tProbePoint[], tLineScanPoint[], bool, CALIB_RETURN_CODE> o_Merge;
        event Func<int, tProbePoint[], bool, CALIB_RETURN_CODE> o_CompensatePoints;

        event Func<tResponse> o_StartSession;
        event Func<tResponse> o_EndSession;
        event Func<string, string, tResponse> o_SetProp;
        event d_Cmc_GetProp o_GetProp;
        event d_Cmc_EnumProp o_EnumProp;
        event d_Cmc_EnumAllProp o_EnumAllProp;  
        event d_TransformPoints o_TransformPoints;
        event d_TransformDeflection o_TransformDeflection;
        event d_TransformVector o_TransformVector;        
        event d_TransformMatrix o_TransformMatrix;
        event d_GetDefaultMatrix o_GetDefaultMatrix;  
        event d_Cmc_GetXtdStatus o_GetXtdStatus;
        event d_Cmc_GetStatus o_GetStatus;
        event Func<CMM_MODES, tResponse> o_SetMode;
            
        event Func<bool, tResponse> o_Probe_SetEnabled;
        event d_Cmc_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection;
        event d_Cmc_Probe_GetActualDeflection o_Probe_GetActualDeflection;
        event d_Cmc_Probe_GetMaximumDeflection o_Probe_GetMaximumDeflection;
        event Func<double, tResponse> o_Probe_SetDesiredDeflection;
        event Func<tDeflection, tResponse> o_Probe_SetMaximumDeflection;
        event Func<double, tResponse> o_Probe_SetMinimumDeflectionForMeas;
        event Func<tMatrix, tResponse> o_Probe_SetCalibrationMatrix;
        event d_Cmc_Probe_GetCalibrationMatrix o_Probe_GetCalibrationMatrix;
        event Func<bool, tResponse> o_Probe_SetZeroDeflectionProbePointsEnabled;
        event d_Cmc_Probe_GetZeroDeflectionOffset o_Probe_GetZeroDeflectionOffset;

        event d_Cmc_Controller_Send o_Controller_Send;

        event d_Cmc_SetMoves o_SetMoves;
        event Func<bool, tResponse> o_SetMovesBufferLocked;
        event Func<bool, tResponse> o_SetEndOfSequence;
        event d_Cmc_GetProbePoints o_GetProbePoints;
        event d_Cmc_OpticalGetProbePoints o_OpticalGetProbePoints;
        event d_Cmc_OpticalGetStatus o_OpticalGetStatus;
        event Func<tResponse> o_OpticalClearBuffer;
        event Func<tResponse> o_OpticalStartDataAcquisition;
        event Func<tResponse> o_OpticalStopDataAcquisition;
        event Func<bool, tResponse> o_OpticalSetTriggersEnabled;

        event Func<RETURN_CODE> o_Abort;

        event Func<tISO10360Config, tTool, tCmcPosition, ISO10360_RETURN_CODE> o_ExecuteISO10360Test;
        event Func<tZRZConfig, tTool, tCmcPosition, ZRZ_RETURN_CODE> o_ExecuteZRZTest;
        #endregion

        event d_Cmc_ProbeHead_Send o_ProbeHeadSend;


        /// <summary>
        /// These inbound methods take the same arguments as the o_Calibrated, o_Qualified and
        /// o_Validated events. They give code outside the implementation a way to hand in results,
        /// since only the implementation can raise the matching events.
        /// </summary>
        void i_Calibrated(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_Qualified(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_Validated(CALIB_RETURN_CODE status, tCalibrationResult result);
        void i_Merged(int tag, CALIB_RETURN_CODE status, tProbePoint[] pts);
        void i_CompensatedPoints(int tag, CALIB_RETURN_CODE status, tProbePoint[] pps);
        void i_CalibStatus(CMM_CALIB_STATUS status);
        void i_Aborted(CMM_ABORT_STATUS status);

        RETURN_CODE i_GetDesiredDeflection(ref double deflection);
        RETURN_CODE i_SetDesiredDeflection(double deflection);
        RETURN_CODE i_GetMaximumDeflection(ref tDeflection deflection);
        RETURN_CODE i_SetMaximumDeflection(tDeflection deflection);
        RETURN_CODE i_SetMinimumDeflectionForMeas(double deflection);
        RETURN_CODE i_GetActualDeflection(ref tDeflection deflection);
        RETURN_CODE i_GetCalibrationMatrix(ref tMatrix matrix);
        RETURN_CODE i_SetCalibrationMatrix(tMatrix matrix);
        RETURN_CODE i_SetZeroDeflectionProbePointsEnabled(bool value);
        RETURN_CODE i_HomeProbe(ref tDeflection offsets);


        RETURN_CODE i_SetScanRetractDistance(double distance);
        RETURN_CODE i_ScanOnCurve(int tag, tScanCurve scanData);
        RETURN_CODE i_ScanOnPoint(int tag, tCmcPosition targetPosition);


        RETURN_CODE i_SetMovesBufferLocked(bool value);

        void i_ExecutedISO10360Test(ISO10360_RETURN_CODE status, tISO10360Result result);
        void i_ISO10360TestStatus(ISO10360_STATUS status);
        void i_ExecutedZRZTest(ZRZ_RETURN_CODE status, tZRZResult result);
        void i_ZRZTestStatus(ZRZ_STATUS status);


        /// <summary>
        /// This is the callable counterpart to o_RequestUserInput: it takes the message string and
        /// returns an int, matching that Func&lt;string, int&gt; event's signature.
        /// </summary>
        int i_RequestUserInput(string msg);
    }

    /// <summary>
    /// All three axis fields are tCmcPosition values, so a default Matrix has each field at
    /// default(tCmcPosition).
    /// </summary>
    public struct Matrix
    {
        public tCmcPosition axX;
        public tCmcPosition axY;
        public tCmcPosition axZ;
    }

    #region Controller Classes Definitions

    //// Specific to WPC commnads set  //////////////
    public enum WPC_CONNECTION
    {
        /// <summary>
        /// No member has the value 0, so default(WPC_CONNECTION), as in an unset field, is 0 and
        /// matches neither CONN_RS232 (1) nor CONN_SOCKET (2).
        /// </summary>
        CONN_RS232 = 1,
        CONN_SOCKET
    }
    internal static class WPCMovesDefs
    {
        /// <summary>
        /// These are inclusive bounds for WPC move tags, and being internal they are visible only
        /// inside this assembly. Both bounds fit in a short, so a tag within range converts from
        /// the int tag parameters without loss.
        /// </summary>
        public const short WPC_MIN_TAG = 1;
        public const short WPC_MAX_TAG = 4095;
    }
    public enum WPC_MOVE_TYPE
    {
        /// <summary>
        /// Implicit numbering gives WPC_POSITION 0, WPC_MEASURE 1, WPC_NO_MEASURE 2, WPC_PAUSE 3
        /// and WPC_MOTION_END 4.
        /// </summary>
        WPC_POSITION = 0,
        WPC_MEASURE,
        WPC_NO_MEASURE,
        WPC_PAUSE,
        WPC_MOTION_END,

        /// <summary>
        /// The explicit 5 equals what implicit numbering would give, so a new member inserted above
        /// this line would duplicate 5. The scan plane points follow as 6 and 7, and WPC_DWELL_MOVE
        /// is pinned at 8.
        /// </summary>
        WPC_CIRCULAR_POSITION = 5,
        WPC_SCAN_PLANE_START_POINT,
        WPC_SCAN_PLANE_END_POINT,
        WPC_DWELL_MOVE = 8,

        WPC_END_OF_SEQUENCE = 9,

        /// <summary>
        /// Values 10 through 16 are unnamed, so casting a numeric code in that range yields an enum
        /// value with no name.
        /// </summary>
        WPC_MEASURE_CALIB = 17
    }

    public enum LINE_PROTOCOL
    {
        /// <summary>
        /// Values start at 1, so default(LINE_PROTOCOL) is 0, which is not a named member.
        /// </summary>
        PROT_1 = 1,
        PROT_2 = 2,
        PROT_3 = 3,
        PROT_4 = 4
    }

    /// <summary>
    /// Groups the mount, alignment and tool types that i_TransformVector, i_TransformMatrix and
    /// i_SetTool take separately. The tAlignment is stored under the field name ProbeHead.
    /// </summary>
    public struct TOOL_CONFIG
    {
        public tProbeMount ProbeMount;
        public tAlignment ProbeHead;
        public tTool Tool;
    }

    public enum SCANNING_STEP
    {
        /// <summary>
        /// SCAN_NULL is the zero value, so a freshly defaulted SCANNING_STEP field reads as
        /// SCAN_NULL.
        /// </summary>
        SCAN_NULL = 0,
        SCAN_MOVE_TO_APPROACH_POINT = 1,
        SCAN_MOVE_TO_START_POINT = 2,
        SCAN_KNOWN_PATH = 3,
        SCAN_MOVE_TO_RETRACT_POINT = 4,
        SCAN_UNKNOWN_PROFILE = 5,
        SCAN_PROBECALIB = 6
    }

    /// <summary>
    /// Pairs a position with a normal, both of type tCmcPosition, so a direction is stored in the
    /// same type as a point.
    /// </summary>
    public struct SCAN_CURVE_POINTS
    {
        public tCmcPosition point;
        public tCmcPosition normal;
    }
    #endregion

}
