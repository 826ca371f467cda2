/*
 * Exposes the CMM's status notifications as public events and forwards probe, calibration and
 * motion-buffer commands to driver delegates. Each event accessor only attaches or detaches
 * handlers on a backing delegate field, so subscribers get whatever that field is invoked with
 * elsewhere. Each command method first checks that the driver delegates it needs are set, then
 * calls them and turns any non-RC_OK driver code into RC_CMM_DRIVER_ERROR after tracing it. Homing
 * the probe and loading a calibration matrix also change the CMM mode, and the two scan entry
 * points block until motion and the command queue have drained.
 */
using System;
using System.Threading;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
	public partial class WPC_CMM : IWPC_CMM
	{
		#region WPC Events
		/// <summary>
		/// The public o_ events have no storage of their own: subscribing or unsubscribing edits
		/// the backing delegate, which is invoked elsewhere, so both names always share one handler
		/// list.
		/// </summary>
		public event Action<CMM_MODES> o_ModeChanged
		{
			add { onCmmModeChanged += value; }
			remove { onCmmModeChanged -= value; }
		}
		public event Action<CMM_ERROR> o_Error
		{
			add { onCmmError += value; }
			remove { onCmmError -= value; }
		}
		public event Action<tCmcPosition> o_ActualPosition
		{
			add { onPositionChanged += value; }
			remove { onPositionChanged -= value; }
		}
		public event Action<CMM_HOME_STATUS> o_HomeStatus
		{
			add { onHomeStatus += value; }
			remove { onHomeStatus -= value; }
		}
		public event Action<int, EOM_STATUS, tCmcPosition> o_GoTo
		{
			add { onRoutedPoint += value; }
			remove { onRoutedPoint -= value; }
		}
		public event Action<int, MEAS_STATUS, tProbePoint[]> o_PtMeas
		{
			add { onProbedPoint += value; }
			remove { onProbedPoint -= value; }
		}
		public event Action<CMM_CALIB_STATUS> o_CalibStatus
		{
			add { onCalibStatus += value; }
			remove { onCalibStatus -= value; }
		}
		public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Calibrated
		{
			add { onCalibrated += value; }
			remove { onCalibrated -= value; }
		}
		public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Qualified
		{
			add { onQualified += value; }
			remove { onQualified -= value; }
		}
		public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Validated
		{
			add { onValidated += value; }
			remove { onValidated -= value; }
		}
		#endregion
		#region WPC Command Methods
		/// <summary>
		/// The delegate is checked before the call so that an unwired driver yields
		/// RC_SERVER_EVENTS_ERROR rather than a NullReferenceException; the driver's own code is
		/// only written to the trace, and callers see just RC_CMM_DRIVER_ERROR.
		/// </summary>
		public RETURN_CODE i_SetMaximumDeflection(tDeflection deflection)
		{
			if (cmcProbeSetDeflection == null)
			{
				trace(true, "WPC_CMM.i_SetMaximumDeflection", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcProbeSetDeflection(deflection);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_SetMaximumDeflection", "o_Probe_SetMaximumDeflection Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}

		public RETURN_CODE i_SetMinimumDeflectionForMeas(double deflection)
		{
			if (cmcProbeSetMinimumDeflectionForMeas == null)
			{
				trace(true, "WPC_CMM.i_SetMinimumDeflectionForMeas", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcProbeSetMinimumDeflectionForMeas(deflection);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_SetMinimumDeflectionForMeas", "o_Probe_SetMinimumDeflectionForMeas Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}

		/// <summary>
		/// The caller's variable is passed by ref straight to the driver, which fills it; on a
		/// driver error the caller gets RC_CMM_DRIVER_ERROR and the variable keeps whatever the
		/// driver left in it.
		/// </summary>
		public RETURN_CODE i_GetActualDeflection(ref tDeflection deflection)
		{
			if (cmcProbeGetActualDeflection == null)
			{
				trace(true, "WPC_CMM.i_GetActualDeflection", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcProbeGetActualDeflection(ref deflection);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_GetActualDeflection", "o_Probe_GetActualDeflection Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}

		public RETURN_CODE i_GetCalibrationMatrix(ref tMatrix matrix)
		{
			if (cmcProbeGetCalibrationMatrix == null)
			{
				trace(true, "WPC_CMM.i_GetCalibrationMatrix", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcProbeGetCalibrationMatrix(ref matrix);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_GetCalibrationMatrix", "o_Probe_GetCalibrationMatrix Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}

		public RETURN_CODE i_SetCalibrationMatrix(tMatrix matrix)
		{
			// Both delegates are checked up front, so the matrix is not written when the mode
			// change that must follow it could not be issued.
			if (cmcProbeSetCalibrationMatrix == null || cmcSetMode == null)
			{
				trace(true, "WPC_CMM.i_SetCalibrationMatrix", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcProbeSetCalibrationMatrix(matrix);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_SetCalibrationMatrix", "o_Probe_SetCalibrationMatrix Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
            // each time we change the conmp matrix by placing it in the server
            // (clients are not permitted write access to the calibration matrix)
            // we update the server registered conmp status on the CMM driver.
            // It will inform the client apps when it changes so that they know
            // that they are not accepting using uncompensated kinematics anymore
            // and that all environment and error maps are in operation now.
            result = cmcSetMode(CMM_MODES.CM_059_LOAD_PROBE_CALIBRATION);
			// The matrix write has already succeeded at this point; if the mode change fails, the
			// caller still gets RC_CMM_DRIVER_ERROR and the new matrix stays on the driver.
			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_SetCalibrationMatrix", "o_SetMode Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}
		/// <summary>
		/// Same guard, call and result mapping as the other probe setters; the flag goes to the
		/// driver unchanged.
		/// </summary>
		public RETURN_CODE i_SetZeroDeflectionProbePointsEnabled(bool value)
		{
			if (cmcProbeSetZeroDeflectionProbePointsEnabled == null)
			{
				trace(true, "WPC_CMM.i_SetSetZeroDeflectionProbePointsEnabled", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcProbeSetZeroDeflectionProbePointsEnabled(value);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_SetSetZeroDeflectionProbePointsEnabled", "o_Probe_SetSetZeroDeflectionProbePointsEnabled Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}
		#region HOME_PROBE methods
		public RETURN_CODE i_HomeProbe(ref tDeflection offsets)
		{
			// Both delegates are checked before any mode change, so the CMM is not put into
			// home-probe mode when the offsets could not be read afterwards.
			if (cmcSetMode == null || cmcProbeGetZeroDeflectionOffset == null)
			{
				trace(true, "WPC_CMM.i_HomeProbe", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			// The mode change goes through CmmSetMode rather than the raw delegate, and a refusal
			// maps to RC_REQUEST_DENIED, not a driver error; offsets are read only once the mode
			// is accepted.
			if (CmmSetMode(CMM_MODES.CM_018_HOME_PROBE) != RETURN_CODE.RC_SUCCESS)
			{
				return RETURN_CODE.RC_REQUEST_DENIED;
			}
			// The driver fills the caller's offsets by ref.
			tResponse result = cmcProbeGetZeroDeflectionOffset(ref offsets);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_HomeProbe", "o_Probe_GetZeroDeflectionOffset Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}
		#endregion `HOME_PROBE methods
		/// <summary>
		/// Same guard, call and result mapping; the lock flag goes to the driver unchanged.
		/// </summary>
		public RETURN_CODE i_SetMovesBufferLocked(bool value)
		{
			if (cmcSetMovesBufferLocked == null)
			{
				trace(true, "WPC_CMM.i_SetMovesBufferLocked", "problem in event setup!");
				return RETURN_CODE.RC_SERVER_EVENTS_ERROR;
			}
			tResponse result = cmcSetMovesBufferLocked(value);

			if (result.Code != RETURN_CODES.RC_OK)
			{
				trace(true, "WPC_CMM.i_SetMovesBufferLocked", "o_SetMovesBufferLocked Error=" + result.Code + "!");
				return RETURN_CODE.RC_CMM_DRIVER_ERROR;
			}
			return RETURN_CODE.RC_SUCCESS;
		}
		/// <summary>
		/// All work is in setScanRetract, and its return code is passed through as is.
		/// </summary>
		public RETURN_CODE i_SetScanRetractDistance(double distance)
		{
			return setScanRetract(distance);
		}

		// scanOnCurve this is the method that gives the scanning capability 
		// to	the axis (X, Y, Z, U) that are affected by passing the curve as argument.
		public RETURN_CODE i_ScanOnCurve(int tag, tScanCurve scanData)
		{
			// Blocks the calling thread while the machine is moving or m_CMDqueue still holds
			// commands, polling every INTERVAL_POLLING_TIMER times m_TimeFactor; with no timeout,
			// the call returns only once both conditions clear.
			while (wpcStatusWord.IsMoving || m_CMDqueue.Count > 0)
			{
				Thread.Sleep((INTERVAL_POLLING_TIMER * m_TimeFactor));
			}
			// ScanOnCurve is called with the fixed arguments -1 and 4, and its bool result is
			// reduced to RC_FAILURE or RC_SUCCESS, so no finer failure reason reaches the caller.
			if (!ScanOnCurve(tag, scanData, -1d, 4d))
			{
				return RETURN_CODE.RC_FAILURE;
			}
			return RETURN_CODE.RC_SUCCESS;
		}
		// the purpose of this method is to allow the CMM to probe a point using 
		// the manoeuvring method
		public RETURN_CODE i_ScanOnPoint(int tag, tCmcPosition targetPoint)
		{
			// disallow scan on point during curve move
			while (wpcStatusWord.IsMoving || m_CMDqueue.Count > 0)
			{
				// Same unbounded wait as the curve scan, so a point scan never starts while a
				// queued or running move exists.
				Thread.Sleep((INTERVAL_POLLING_TIMER * m_TimeFactor));
			}
			// Unlike the curve scan, ScanOnPoint already returns a RETURN_CODE, which goes back to
			// the caller unchanged.
			return ScanOnPoint(tag, targetPoint);
		}
		#endregion
	}
}
