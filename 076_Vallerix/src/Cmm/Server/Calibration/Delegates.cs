/*
 * Declares the delegate types behind the calibration events whose values Func cannot express.
 * Probe queries return a RETURN_CODE and write their value through a ref argument. Transforms
 * return a CALIB_RETURN_CODE and write their output the same way.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
    public delegate CALIB_RETURN_CODE d_GetDefaultMatrix(CMM_PROBE_TYPE moduleType, ref tPolynomialCoefficients defaultMatrix);
    /// <summary>
    /// The value is passed by ref so the handler can write the property value back into the
    /// caller's variable.
    /// </summary>
    public delegate RETURN_CODE d_GetProp(string name, ref string value);

    public delegate RETURN_CODE d_Probe_GetActualDeflection(ref tDeflection deflection);
    public delegate RETURN_CODE d_Probe_GetCalibrationMatrix(ref tMatrix matrix);
    public delegate RETURN_CODE d_Probe_GetDesiredDeflection(ref double deflection);
    public delegate RETURN_CODE d_Probe_GetMaximumDeflection(ref tDeflection deflection);
    public delegate RETURN_CODE d_Probe_Home(ref tDeflection homeOffset);

    public delegate CALIB_RETURN_CODE d_TransformDeflection(tDeflection deflection, ref tCmcPosition correction);
    public delegate CALIB_RETURN_CODE d_TransformMatrix(
        CMM_PROBE_TYPE moduleType,
        tPolynomialCoefficients inMatrix,
        tProbeMount mount,
        tAlignment alignment,
        ref tPolynomialCoefficients outMatrix);
    /// <summary>
    /// The compensated array is passed by ref, so the handler may assign a new array rather than
    /// only fill the one passed in.
    /// </summary>
    public delegate CALIB_RETURN_CODE d_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints);
    public delegate CALIB_RETURN_CODE d_TransformVector(
        tVector inDirection,
        tProbeMount mount,
        tAlignment alignment,
        ref tVector outDirection);
}
