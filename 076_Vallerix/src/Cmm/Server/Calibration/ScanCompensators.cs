using System;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
	/// <summary>
	/// Deflection compensation from the tool's compensation matrix: row 0 of the coefficients is the
	/// constant term, rows 1 to 3 the linear terms in P, Q, R, one column per axis. Probe points
	/// carry no raw deflection, so CompensatePoint hands them on as the controller measured them.
	/// </summary>
	public class TGenericScanCompensator : IScanCompensator
	{
		protected tVector FHomeOffset;
		protected tPolynomialCoefficients FMatrix;
		protected bool FAvailable;

		public virtual void SetCompensationParameters(tVector homeOffset, tPolynomialCoefficients matrix)
		{
			FHomeOffset = homeOffset;
			FMatrix = matrix;
			FAvailable = matrix.Array != null;
		}

		public bool IsAvailable()
		{
			return FAvailable;
		}

		public tProbePoint CompensatePoint(ref tProbePoint point)
		{
			return point;
		}

		public virtual tCmcPosition GetOffset(tDeflection deflection)
		{
			double[] d = { deflection.P - FHomeOffset.I, deflection.Q - FHomeOffset.J, deflection.R - FHomeOffset.K };
			double[] o = new double[3];
			for (int axis = 0; axis < 3; axis++)
				o[axis] = FMatrix[0, axis] + FMatrix[1, axis] * d[0] + FMatrix[2, axis] * d[1] + FMatrix[3, axis] * d[2];
			return new tCmcPosition { X = o[0], Y = o[1], Z = o[2] };
		}
	}

	/// <summary>
	/// The same compensation through the full polynomial of the scanning calibration library.
	/// </summary>
	public class TMeltazoScanCompensator : TGenericScanCompensator
	{
		private d_Meltazo_InitTransformPoint o_InitTransformPoint;
		private d_Meltazo_TransformPoint o_TransformPoint;
		private d_Meltazo_SetNullOffset o_SetNullOffset;

		public TMeltazoScanCompensator(ref d_Meltazo_InitTransformPoint initTransformPoint, ref d_Meltazo_TransformPoint transformPoint, ref d_Meltazo_SetNullOffset setNullOffset)
		{
			o_InitTransformPoint = initTransformPoint;
			o_TransformPoint = transformPoint;
			o_SetNullOffset = setNullOffset;
		}

		public override void SetCompensationParameters(tVector homeOffset, tPolynomialCoefficients matrix)
		{
			base.SetCompensationParameters(homeOffset, matrix);
			// the library takes one row per axis and one column per polynomial term (order 3: 20 terms)
			double[,] m = new double[tPolynomialCoefficients.Columns, tPolynomialCoefficients.Rows];
			for (int t = 0; t < tPolynomialCoefficients.Rows; t++)
				for (int a = 0; a < tPolynomialCoefficients.Columns; a++)
					m[a, t] = matrix[t, a];
			tDeflection home = new tDeflection { P = (int)homeOffset.I, Q = (int)homeOffset.J, R = (int)homeOffset.K };
			FAvailable = o_InitTransformPoint != null && o_InitTransformPoint(home, new CALIB_MATRIX { order = 3, calibMatrix = m }) == 0;
		}

		public override tCmcPosition GetOffset(tDeflection deflection)
		{
			double x, y, z;
			if (o_TransformPoint == null || o_TransformPoint(deflection.P, deflection.Q, deflection.R, out x, out y, out z) != 0)
				return new tCmcPosition();
			return new tCmcPosition { X = x, Y = y, Z = z };
		}
	}
}
