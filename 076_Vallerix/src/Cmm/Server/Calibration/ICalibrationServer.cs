/*
 * Defines the calibration server's outward contract. It has the same i_ operations and the same
 * motion, probe and property events as ICalibration. It adds vector, matrix and default-matrix
 * transforms. It leaves out the merge, Q1 and Meltazo library events, o_SetMode, and the
 * maximum-deflection hooks.
 */
using System;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
    public interface ICalibrationServer
    {
        void i_Start();
        void i_Stop();

        CALIB_RETURN_CODE i_Calibrate(tCalibrationConfig config, tTool tool, tCmcPosition currpos);
        CALIB_RETURN_CODE i_Qualify(tCalibrationConfig config, tTool tool, tCmcPosition currpos);
        CALIB_RETURN_CODE i_Validate(tValidationConfig config, tTool tool, tCmcPosition currpos);
        RETURN_CODE i_Abort();

        CALIB_RETURN_CODE i_SetTool(tTool tool);

        CALIB_RETURN_CODE i_GetMatrix(CMM_PROBE_TYPE type, ref double[,] matrix);

        /// <summary>
        /// Unlike i_TransformPoints, this call takes a tag and a completion flag and has a matching
        /// o_CompensatedPoints event whose first argument is an int.
        /// </summary>
        CALIB_RETURN_CODE i_CompensatePoints(int tag, tProbePoint[] pts, bool measComplete);
        CALIB_RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints);
        CALIB_RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition correction);
        CALIB_RETURN_CODE i_Merge(int tag, tProbePoint[] pp, tLineScanPoint[] lsp, bool measComplete);

        /// <summary>
        /// The signature matches d_TransformVector, so a method group can be bound to either one.
        /// </summary>
        CALIB_RETURN_CODE i_TransformVector(
            tVector inDirection,
            tProbeMount mount,
            tAlignment alignment,
            ref tVector outDirection);

        /// <summary>
        /// The signature matches d_TransformMatrix; the output coefficients come back through ref.
        /// </summary>
        CALIB_RETURN_CODE i_TransformMatrix(
            CMM_PROBE_TYPE moduleType,
            tPolynomialCoefficients inMatrix,
            tProbeMount mount,
            tAlignment alignment,
            ref tPolynomialCoefficients outMatrix);

        /// <summary>
        /// The signature matches d_GetDefaultMatrix, so the two can be wired together directly.
        /// </summary>
        CALIB_RETURN_CODE i_GetDefaultMatrix(
            CMM_PROBE_TYPE moduleType,
            ref tPolynomialCoefficients defaultMatrix);

        string i_ErrToString(CALIB_RETURN_CODE error);

        /// <summary>
        /// Raised with the abort status; i_Abort itself returns only a RETURN_CODE.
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
        event Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle;
        event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas;
        event Func<bool, bool, RETURN_CODE> o_EnableUser;

        event Func<string, string, RETURN_CODE> o_SetProp;
        event d_GetProp o_GetProp;

        /// <summary>
        /// The deflection getter uses a ref delegate, while the setters use Func with a double
        /// argument.
        /// </summary>
        event d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection;
        event Func<double, RETURN_CODE> o_Probe_SetDesiredDeflection;
        event Func<double, RETURN_CODE> o_Probe_SetMinimumDeflectionForMeas;
        event d_Probe_GetActualDeflection o_Probe_GetActualDeflection;
        event d_Probe_GetCalibrationMatrix o_Probe_GetCalibrationMatrix;
        event Func<tMatrix, RETURN_CODE> o_Probe_SetCalibrationMatrix;

        event Func<bool, RETURN_CODE> o_Probe_SetZeroDeflectionProbePointsEnabled;

        event Func<bool, RETURN_CODE> o_SetMovesBufferLocked;

        /// <summary>
        /// d_Probe_Home returns the home offset through a ref tDeflection along with a code.
        /// </summary>
        event d_Probe_Home o_HomeProbe;

        event Func<double, RETURN_CODE> o_SetScanRetractDistance;
        event Func<int, tScanCurve, RETURN_CODE> o_ScanOnCurve;
        event Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint;
    }
}
