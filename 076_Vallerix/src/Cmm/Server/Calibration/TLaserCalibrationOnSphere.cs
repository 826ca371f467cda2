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

		/// <summary>
		/// Turns the laser matrix by the mount alignment, A about the axis normal to the mount
		/// directions, then -B about the primary direction, as for the scanning probes. The laser
		/// matrix is 3x4 in coefficient rows 0 to 3 (three axes and the translation); each row is turned.
		/// </summary>
		public static tPolynomialCoefficients RotateMatrix(tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment)
		{
			TDirection dirA = new TDirection(mount.PrimaryDirection.I, mount.PrimaryDirection.J, mount.PrimaryDirection.K);
			TDirection dirB = new TDirection(mount.SecondaryDirection.I, mount.SecondaryDirection.J, mount.SecondaryDirection.K);
			TRotation rot = new TRotation(dirA, -alignment.B).Product(new TRotation(TDirection.External(dirA, dirB), alignment.A));
			tPolynomialCoefficients result = tPolynomialCoefficients.Empty();
			System.Array.Copy(inMatrix.Array, result.Array, result.Array.Length);
			for (int row = 0; row < 4; row++)
			{
				TDirection v = rot.Rotate(new TDirection { i = inMatrix[row, 0], j = inMatrix[row, 1], k = inMatrix[row, 2] });
				result[row, 0] = v.i;
				result[row, 1] = v.j;
				result[row, 2] = v.k;
			}
			return result;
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
					// the scanner stands on the sphere's Align.Z side (against the tool direction), tilted
					TDirection side = tilt.Transpose().Rotate(CalibrationData.Align.Z);
					if (Process.Executor.Move(center.Move(side, distance), o_goto) != RETURN_CODE.RET_SUCCESS)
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
