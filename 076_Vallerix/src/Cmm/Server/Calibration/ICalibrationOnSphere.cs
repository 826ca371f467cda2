/*
 * Defines calibrating or qualifying a tool against the sphere held in Calibre. Motion, point
 * measurement, move-buffer locking and user enabling are passed in as delegates on each call
 * rather than stored. Measured data travels in a Queue<TactileData> passed by ref. A
 * CancellationToken allows the run to be cancelled.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
    public interface ICalibrationOnSphere
    {
        TCalibreSphere Calibre { get; set; }

        /// <summary>
        /// The result is passed by ref so the implementation fills the caller's struct; success or
        /// failure is reported separately by the return code.
        /// </summary>
        CALIB_RETURN_CODE Calibrate(
            ref CalibrationResult result,
            TCalibrationTool tool,
            tCmcPosition currpos,
            Func<int, tCmcPosition, RETURN_CODE> o_goto,
            Func<int, tCmcPosition, RETURN_CODE> o_ptmeas,
            Func<bool, RETURN_CODE> o_SetMovesBufferLocked,
            Func<bool, bool, RETURN_CODE> o_EnableUser,
            ref Queue<TactileData> dataQ,
            CancellationToken ct);

        CALIB_RETURN_CODE Qualify(
            ref CalibrationResult result,
            TCalibrationTool tool,
            tCmcPosition currpos,
            Func<int, tCmcPosition, RETURN_CODE> o_goto,
            Func<int, tCmcPosition, RETURN_CODE> o_ptmeas,
            Func<bool, RETURN_CODE> o_SetMovesBufferLocked,
            Func<bool, bool, RETURN_CODE> o_EnableUser,
            ref Queue<TactileData> dataQ,
            CancellationToken ct);
    }

    /// <summary>
    /// Bundles one deflection run on the sphere: the scanning parameters, the measured points, the
    /// fitted sphere and an int error code.
    /// </summary>
    public struct TCalibrationOnSphereDeflectionResult
    {
        public TScanningParameters ScanningParameters;
        public TMeasuredPointArray Points;
        public TGeometricSphereResult Sphere;
        public int ErrorCode;
    }
}
