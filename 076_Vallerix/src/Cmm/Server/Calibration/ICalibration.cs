/*
 * Defines the contract of a calibration component. Callers drive it through the i_ methods: start
 * and stop, calibrate, qualify, validate, abort, tool and matrix access, and point merging and
 * compensation. The component reaches machine motion, probe settings and external math libraries
 * only through the o_ events the host attaches. Events of Func or custom delegate type return a
 * code, so they work as outbound calls rather than notifications. Calibrate, qualify and validate
 * each also have an event that carries a return code together with a tCalibrationResult.
 */
using System;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.LaserScanner.Client;
using COSCANNING_PROBE_CALIBRATIONLib;


namespace Vallerix.Cmm.Server.Calibration
{
    public interface ICalibration
    {
        /// <summary>
        /// i_Start and i_Stop take no arguments and return nothing, so any failure here cannot come
        /// back as a return code.
        /// </summary>
        void i_Start();
        void i_Stop();

        CALIB_RETURN_CODE i_Calibrate(tCalibrationConfig config, tTool tool, tCmcPosition currpos);
        CALIB_RETURN_CODE i_Qualify(tCalibrationConfig config, tTool tool, tCmcPosition currpos);
        CALIB_RETURN_CODE i_Validate(tValidationConfig config, tTool tool, tCmcPosition currpos);
        /// <summary>
        /// Abort returns the general RETURN_CODE, not CALIB_RETURN_CODE; o_Aborted later reports a
        /// CMM_ABORT_STATUS.
        /// </summary>
        RETURN_CODE i_Abort();

        CALIB_RETURN_CODE i_SetTool(tTool tool);
        CALIB_RETURN_CODE i_GetMatrix(CMM_PROBE_TYPE type, ref double[,] matrix);

        /// <summary>
        /// Takes probe points and line-scan points together. The int that o_Merged carries first
        /// has the same type as tag, so a caller can match a result to its request.
        /// </summary>
        CALIB_RETURN_CODE i_Merge(int tag, tProbePoint[] pp, tLineScanPoint[] lsp, bool measComplete);
        CALIB_RETURN_CODE i_CompensatePoints(int tag, tProbePoint[] pts, bool measComplete);
        CALIB_RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints);
        CALIB_RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition correction);

        string i_ErrToString(CALIB_RETURN_CODE error);

        /// <summary>
        /// The Action events return nothing; they only report outcomes to subscribers.
        /// </summary>
        event Action<CMM_ABORT_STATUS> o_Aborted;

        event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Calibrated;
        event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Qualified;
        event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Validated;

        event Action<int, CALIB_RETURN_CODE, tProbePoint[]> o_CompensatedPoints;
        event Action<int, CALIB_RETURN_CODE, tProbePoint[]> o_Merged;
        event Action<CMM_CALIB_STATUS> o_CalibStatus;

        // Note: Don't add 'o_Probe_GetStatus', because this is needed as parameter to low-level drivers
        event Func<int, tCmcPosition, RETURN_CODE> o_GoTo;
        /// <summary>
        /// Takes three positions after the int, which the host's motion handler must interpret.
        /// </summary>
        event Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle;
        event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        event Func<bool, bool, RETURN_CODE> o_EnableUser;

        event Func<string, string, RETURN_CODE> o_SetProp;
        /// <summary>
        /// A custom delegate is used here because Func cannot declare a ref parameter, and the
        /// value must come back through one.
        /// </summary>
        event d_GetProp o_GetProp;

        event Func<int, RETURN_CODE> o_SetMode;

        /// <summary>
        /// The getters use the ref-returning delegates from Delegates.cs, while the setters fit
        /// into plain Func types.
        /// </summary>
        event d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection;
        event d_Probe_GetActualDeflection o_Probe_GetActualDeflection;
        event d_Probe_GetMaximumDeflection o_Probe_GetMaximumDeflection;

        event Func<double, RETURN_CODE> o_Probe_SetDesiredDeflection;
        event Func<tDeflection, RETURN_CODE> o_Probe_SetMaximumDeflection;
        event Func<double, RETURN_CODE> o_Probe_SetMinimumDeflectionForMeas;
        event d_Probe_GetCalibrationMatrix	o_Probe_GetCalibrationMatrix;
        event Func<tMatrix, RETURN_CODE> o_Probe_SetCalibrationMatrix;
								
        event Func<bool, RETURN_CODE> o_Probe_SetZeroDeflectionProbePointsEnabled;

        event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;

        event d_Probe_Home o_HomeProbe;

        event Func<double, RETURN_CODE> o_SetScanRetractDistance;
        event Func<int, tScanCurve, RETURN_CODE> o_ScanOnCurve;
        event Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint;

		// Compensation functions
        event Action o_CalMerge_ClearData;
        /// <summary>
        /// The CalMerge events match the d_CalMerge delegates, which return raw int codes;
        /// o_CalMerge_ErrToString turns such a code into text.
        /// </summary>
        event d_CalMerge_SetData o_CalMerge_SetData;
        event d_CalMerge_SetMatrix o_CalMerge_SetMatrix;
        event d_CalMerge_GetMatrix o_CalMerge_GetMatrix;
        event Action o_CalMerge_CopyCalMatrixToPreAlignMatrix;
        event d_CalMerge_DoIndexCalibration o_CalMerge_DoIndexCalibration;
        event d_CalMerge_DoIndexMerge o_CalMerge_DoIndexMerge;
        event d_CalMerge_ErrToString o_CalMerge_ErrToString;

        /// <summary>
        /// Q1 hooks match the IQ1TraxDLL methods: initialise with a licence path, calculate from
        /// probed points, then read the matrix.
        /// </summary>
        event d_Q1_Init o_Q1_Init;
        event d_Q1_CalculateMatrix o_Q1_CalculateMatrix;
        event d_Q1_GetMatrix o_Q1_GetMatrix;

		// Meltazo
        event d_Meltazo_Optimize o_Meltazo_Optimize;
        /// <summary>
        /// These have the same signatures as the IMeltazoDll methods, so those methods can be
        /// attached directly.
        /// </summary>
        event d_Meltazo_InitTransformPoint o_Meltazo_InitTransformPoint;
        /// <summary>
        /// TransformPoint returns its three coordinates through out parameters, which is why it
        /// also needs its own delegate type.
        /// </summary>
        event d_Meltazo_TransformPoint o_Meltazo_TransformPoint;
        event d_Meltazo_SetNullOffset o_Meltazo_SetNullOffset;
    }
}
