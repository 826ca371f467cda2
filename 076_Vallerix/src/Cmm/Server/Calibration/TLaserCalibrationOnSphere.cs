using System;
using System.Collections.Generic;
using System.Threading;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.Calibration
{
	/// <summary>
	/// Laser scanner calibration on a sphere. This routine only drives the moves: it views the sphere
	/// from five sides (along the aligned Z axis and tilted 45 degrees towards +X, -X, +Y, -Y), each
	/// view 1 + m_NumRepeats times; the scanner's data arrives as merge batches in the calibration
	/// server, which computes the result.
	/// </summary>
	public class TLaserCalibrationOnSphere : TCustomCalibrationOnSphere
	{
		public static int m_NumRepeats = 2;
		public static int WaitTimeout = 5 * 60 * 1000;

		/// <summary>
		/// Unit matrix in coefficient form: the laser needs no deflection matrix to start from.
		/// </summary>
		public static tPolynomialCoefficients GetDefaultMatrix()
		{
			return SpaceUtils.ConvertRotationToMachineCoefficients(TRotation.Empty());
		}

		public CALIB_RETURN_CODE Calibrate(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos,
			Func<int, tCmcPosition, RETURN_CODE> o_goto, Func<int, tCmcPosition, RETURN_CODE> o_ptmeas,
			Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, CancellationToken ct)
		{
			if (o_goto == null)
			{
				Calibration.trace(true, "TLaserCalibrationOnSphere.Calibrate", "problem in event setup!");
				return CALIB_RETURN_CODE.EVENT_SETUP_PROBLEM;
			}
			CalibrationData = new TCalibrationSphereData(tool, Calibre);
			TRotation[] tilts = { TRotation.Empty(), new TRotation(CalibrationData.Align.Y, 45), new TRotation(CalibrationData.Align.Y, -45),
								  new TRotation(CalibrationData.Align.X, 45), new TRotation(CalibrationData.Align.X, -45) };
			TLocation center = FCalibre.Sphere.Center - tool.Offset;
			double distance = FCalibre.Sphere.Radius + ApproachDistance;
			for (int r = 0; r <= m_NumRepeats; r++)
			{
				foreach (TRotation tilt in tilts)
				{
					if (ct.IsCancellationRequested)
						return CALIB_RETURN_CODE.GENERAL_ABORT;
					TDirection view = tilt.Transpose().Rotate(CalibrationData.Align.Z);
					if (Process.Executor.Move(center.Move(-view, distance), o_goto) != RETURN_CODE.RET_NONE)
						return CALIB_RETURN_CODE.CALIB_MOVE_ERROR;
				}
			}
			result.Tool = tool;
			result.Calibre.Position = FCalibre.Sphere.Center;
			result.Calibre.Dimension = FCalibre.Sphere.Diameter;
			return CALIB_RETURN_CODE.OK;
		}
	}
}
