using System;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Math.Geometry
{
	/// <summary>
	/// Constants and conversions shared by the geometry types; angles are in degrees unless named Rad.
	/// </summary>
	public static class SpaceUtils
	{
		public static readonly TDirection NullDirection = new TDirection();
		public static readonly TLocation OriginLocation = new TLocation(0, 0, 0);
		public static readonly TDirection ZDirectionPos = new TDirection(0, 0, 1);
		public static readonly TRotoTranslation absRotoTranslation = new TRotoTranslation { Rotation = TRotation.Empty(), Translation = OriginLocation };

		public static double abs(double v) { return System.Math.Abs(v); }
		public static double sqrt(double v) { return System.Math.Sqrt(v); }
		public static double sin(double rad) { return System.Math.Sin(rad); }
		public static double cos(double rad) { return System.Math.Cos(rad); }
		public static double max(double a, double b) { return System.Math.Max(a, b); }
		public static double trunc(double v) { return System.Math.Truncate(v); }
		public static double ArcTan(double v) { return System.Math.Atan(v); }
		public static double DegToRad(double deg) { return deg * System.Math.PI / 180.0; }
		public static double RadToDeg(double rad) { return rad * 180.0 / System.Math.PI; }

		public static double ExtractModule(double i, double j, double k)
		{
			return sqrt(i * i + j * j + k * k);
		}

		public static TDirection NormalizeDirection(TDirection d)
		{
			return TDirection.Normalize(d);
		}

		public static double ScalarProduct(TDirection a, TDirection b)
		{
			return TDirection.ScalarProduct(a, b);
		}

		/// <summary>
		/// Angle in degrees between the two directions, 0 to 180.
		/// </summary>
		public static double ExtractAngle(TDirection a, TDirection b)
		{
			double c = TDirection.ScalarProduct(TDirection.Normalize(a), TDirection.Normalize(b));
			return RadToDeg(System.Math.Acos(max(-1, System.Math.Min(1, c))));
		}

		public static double ExtractAngle(TDirection a, TLocation b)
		{
			return ExtractAngle(a, new TDirection { i = b.x, j = b.y, k = b.z });
		}

		/// <summary>
		/// Arc angle in degrees whose chord stays within chordalError of a circle of the radius.
		/// </summary>
		public static double AngleFromChordalError(double radius, double chordalError)
		{
			return RadToDeg(2 * System.Math.Acos(1 - System.Math.Min(chordalError / radius, 1)));
		}

		public static double Determinant(TRotation r)
		{
			return r.X.i * (r.Y.j * r.Z.k - r.Y.k * r.Z.j) - r.X.j * (r.Y.i * r.Z.k - r.Y.k * r.Z.i) + r.X.k * (r.Y.i * r.Z.j - r.Y.j * r.Z.i);
		}

		/// <summary>
		/// Determinant of the 3x3 part of a 3x3 or 3x4 matrix.
		/// </summary>
		public static double Determinant(double[,] m)
		{
			return Determinant(new TRotation(new TDirection { i = m[0, 0], j = m[0, 1], k = m[0, 2] },
											 new TDirection { i = m[1, 0], j = m[1, 1], k = m[1, 2] },
											 new TDirection { i = m[2, 0], j = m[2, 1], k = m[2, 2] }));
		}

		public static tCmcPosition LocationTocmmPOINT(TLocation l)
		{
			return new tCmcPosition { X = l.x, Y = l.y, Z = l.z };
		}

		public static tCmcPosition DirectionTocmmPOINT(TDirection d)
		{
			return new tCmcPosition { X = d.i, Y = d.j, Z = d.k };
		}

		public static TOffset ProbeDeflectionToOffset(tDeflection d)
		{
			return new TOffset(d.P, d.Q, d.R);
		}

		/// <summary>
		/// The linear rows 1 to 3 of the coefficients (row 0 is the constant term) are the rows X, Y, Z
		/// of the matrix, as ConvertToTMatrix reads them.
		/// </summary>
		public static TRotation ConverMachineCoefficientsToRotation(tPolynomialCoefficients c)
		{
			TDirection[] r = new TDirection[3];
			for (int i = 0; i < 3; i++)
				r[i] = new TDirection { i = c[i + 1, 0], j = c[i + 1, 1], k = c[i + 1, 2] };
			return new TRotation(r[0], r[1], r[2]);
		}

		public static tPolynomialCoefficients ConvertRotationToMachineCoefficients(TRotation rot)
		{
			tPolynomialCoefficients c = tPolynomialCoefficients.Empty();
			TDirection[] r = { rot.X, rot.Y, rot.Z };
			for (int i = 0; i < 3; i++)
			{
				c[i + 1, 0] = r[i].i;
				c[i + 1, 1] = r[i].j;
				c[i + 1, 2] = r[i].k;
			}
			return c;
		}

		/// <summary>
		/// A 3 by N array, one row per axis, into coefficients with one row per term.
		/// </summary>
		public static tPolynomialCoefficients ConvertArrayToTPolynomialCoefficients(Array array)
		{
			tPolynomialCoefficients c = tPolynomialCoefficients.Empty();
			int n = System.Math.Min(array.GetLength(1), tPolynomialCoefficients.Rows);
			for (int i = 0; i < n; i++)
				for (int j = 0; j < tPolynomialCoefficients.Columns; j++)
					c[i, j] = (double)array.GetValue(j, i);
			return c;
		}
	}
}
