/*
 * Calibration on a sphere for trigger probes that adds no behaviour of its own. Calibrate and
 * Qualify pass every argument straight to TCustomCalibrationOnSphere and return its code
 * unchanged. These arguments include the ref result, the ref data queue, the motion, measurement,
 * buffer-lock and user-enable callbacks, and the cancellation token.
 */
using System;
using System.Collections.Generic;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;
using Vallerix.Diagnostics;
using System.Threading;

namespace Vallerix.Cmm.Server.Calibration
{
	public class TTriggerCalibrationOnSphere : TCustomCalibrationOnSphere
	{
        /// <summary>
        /// The result and the queue are passed on by ref, so anything the base assigns to them
        /// reaches the caller.
        /// </summary>
        public override CALIB_RETURN_CODE Calibrate(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, Func<int, tCmcPosition, RETURN_CODE> o_goto, Func<int, tCmcPosition, RETURN_CODE> o_ptmeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_enableuser, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            return base.Calibrate(ref result, tool, currpos, o_goto, o_ptmeas, o_SetMovesBufferLocked, o_enableuser, ref dataQ, ct);
        }

        /// <summary>
        /// Qualify forwards the same way as Calibrate, so the two differ only in which base method
        /// runs.
        /// </summary>
        public override CALIB_RETURN_CODE Qualify(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, Func<int, tCmcPosition, RETURN_CODE> o_goto, Func<int, tCmcPosition, RETURN_CODE> o_ptmeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_enableuser, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            return base.Qualify(ref result, tool, currpos, o_goto, o_ptmeas, o_SetMovesBufferLocked, o_enableuser, ref dataQ, ct);
        }

	}
}
