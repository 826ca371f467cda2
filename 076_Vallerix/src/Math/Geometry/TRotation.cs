using System;

namespace Vallerix.Math.Geometry
{
	/// <summary>
	/// 3x3 matrix held as its rows X, Y, Z; Rotate gives (X·v, Y·v, Z·v), so a frame built from its
	/// axes turns absolute values into that frame.
	/// </summary>
	public struct TRotation
	{
		public TDirection X, Y, Z;

		public TRotation(TDirection x, TDirection y, TDirection z)
		{
			X = x;
			Y = y;
			Z = z;
		}

		/// <summary>
		/// Rotation by angle (degrees) about axis, right-handed.
		/// </summary>
		public TRotation(TDirection axis, double angle)
		{
			TDirection n = TDirection.Normalize(axis);
			double c = SpaceUtils.cos(SpaceUtils.DegToRad(angle)), s = SpaceUtils.sin(SpaceUtils.DegToRad(angle)), t = 1 - c;
			X = new TDirection { i = c + t * n.i * n.i, j = t * n.i * n.j - s * n.k, k = t * n.i * n.k + s * n.j };
			Y = new TDirection { i = t * n.i * n.j + s * n.k, j = c + t * n.j * n.j, k = t * n.j * n.k - s * n.i };
			Z = new TDirection { i = t * n.i * n.k - s * n.j, j = t * n.j * n.k + s * n.i, k = c + t * n.k * n.k };
		}

		/// <summary>
		/// Shortest rotation that turns the direction from onto the direction to.
		/// </summary>
		public TRotation(TDirection from, TDirection to)
		{
			from = TDirection.Normalize(from);
			to = TDirection.Normalize(to);
			TDirection axis = TDirection.External(from, to);
			double angle = SpaceUtils.ExtractAngle(from, to);
			if (axis.IsEmpty())
				axis = angle > 90 ? from.Normal() : from;
			this = new TRotation(axis, angle);
		}

		public static TRotation Empty()
		{
			return new TRotation(new TDirection(1, 0, 0), new TDirection(0, 1, 0), new TDirection(0, 0, 1));
		}

		public TRotation Transpose()
		{
			return new TRotation(new TDirection { i = X.i, j = Y.i, k = Z.i },
								 new TDirection { i = X.j, j = Y.j, k = Z.j },
								 new TDirection { i = X.k, j = Y.k, k = Z.k });
		}

		public TRotation Invert()
		{
			// adjugate over determinant; the rows of the adjugate are the crossed column pairs
			TRotation t = Transpose();
			double det = SpaceUtils.Determinant(this);
			TDirection a = Cross(t.Y, t.Z), b = Cross(t.Z, t.X), c = Cross(t.X, t.Y);
			return new TRotation(Scale(a, 1 / det), Scale(b, 1 / det), Scale(c, 1 / det));
		}

		public TRotation Product(TRotation rotation)
		{
			return Product(this, rotation);
		}

		public static TRotation Product(TRotation a, TRotation b)
		{
			TRotation bt = b.Transpose();
			return new TRotation(a.Rotate(bt.X, bt.Y, bt.Z, 0), a.Rotate(bt.X, bt.Y, bt.Z, 1), a.Rotate(bt.X, bt.Y, bt.Z, 2));
		}

		public TDirection Rotate(TDirection d)
		{
			return new TDirection { i = TDirection.ScalarProduct(X, d), j = TDirection.ScalarProduct(Y, d), k = TDirection.ScalarProduct(Z, d) };
		}

		public TLocation Rotate(TLocation l)
		{
			TDirection d = Rotate(new TDirection { i = l.x, j = l.y, k = l.z });
			return new TLocation(d.i, d.j, d.k);
		}

		public TVector Rotate(TVector v)
		{
			return new TVector(Rotate(v.Direction), v.Module);
		}

		public static TDirection Rotate(TDirection d, TRotation rotation)
		{
			return rotation.Rotate(d);
		}

		/// <summary>
		/// A value given in the frame from, expressed in the frame to.
		/// </summary>
		public static TLocation Convert(TLocation l, TRotation from, TRotation to)
		{
			return to.Rotate(from.Transpose().Rotate(l));
		}

		public static TDirection Convert(TDirection d, TRotation from, TRotation to)
		{
			return to.Rotate(from.Transpose().Rotate(d));
		}

		private TDirection Rotate(TDirection cx, TDirection cy, TDirection cz, int row)
		{
			// row of this times the matrix whose columns are cx, cy, cz
			TDirection r = row == 0 ? X : row == 1 ? Y : Z;
			return new TDirection { i = TDirection.ScalarProduct(r, cx), j = TDirection.ScalarProduct(r, cy), k = TDirection.ScalarProduct(r, cz) };
		}

		private static TDirection Cross(TDirection a, TDirection b)
		{
			return new TDirection { i = a.j * b.k - a.k * b.j, j = a.k * b.i - a.i * b.k, k = a.i * b.j - a.j * b.i };
		}

		private static TDirection Scale(TDirection a, double f)
		{
			return new TDirection { i = a.i * f, j = a.j * f, k = a.k * f };
		}
	}
}
