/*
 * Unit direction vector in 3D: the constructors normalize i, j, k, and the instance methods
 * forward to static versions for normal, cross product, dot product and plane projection.
 * Normalizing a zero-length input leaves all components zero. The unary minus and addition
 * operators fill fields directly, so their results skip normalization. Projection depends on a
 * TRotation built from the plane normal and SpaceUtils.ZDirectionPos.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public struct TDirection
	{
		/// <summary>
		/// Components; after any constructor they have unit length or are all zero, but callers can
		/// still assign them directly.
		/// </summary>
		public double i, j, k;

		public TDirection(double i, double j, double k)
		{
			this.i = i;
			this.j = j;
			this.k = k;
			Normalize();
		}

		public TDirection(TTern locationFrom, TTern locationTo)
		{
			i = locationTo.x - locationFrom.x;
			j = locationTo.y - locationFrom.y;
			k = locationTo.z - locationFrom.z;

			Normalize();
		}

		public bool IsEmpty()
		{
			// Relies on struct field-by-field equality with the SpaceUtils null direction.
			return Empty().Equals(this);
		}

		public void Normalize()
		{
			this = Normalize(this);
		}

		public TDirection Normal()
		{
			return Normal(this);
		}

		public TDirection External(TDirection secondaryDirection)
		{
			return External(this, secondaryDirection);
		}

		public double ScalarProduct(TDirection secondaryDirection)
		{
			return ScalarProduct(this, secondaryDirection);
		}

		public TDirection Projection(TDirection normalPlane)
		{
			return Projection(this, normalPlane);
		}

		private bool IsOpposite(TDirection direction)
		{
			// A zero dot product counts as opposite, so perpendicular directions return true.
			return ScalarProduct(this, direction) <= 0;
		}

		public static TDirection operator -(TDirection value)
		{
			TDirection tempDirection = new TDirection();
			tempDirection.i = -value.i;
			tempDirection.j = -value.j;
			tempDirection.k = -value.k;
			return tempDirection;
		}

		public static TDirection operator +(TDirection value1, TDirection value2)
		{
			// Bypasses the normalizing constructor: (1,0,0) + (0,1,0) gives (1,1,0), which is not
			// unit length.
			TDirection tempDirection = new TDirection();
			tempDirection.i = value1.i + value2.i;
			tempDirection.j = value1.j + value2.j;
			tempDirection.k = value1.k + value2.k;
			return tempDirection;
		}

		public static implicit operator double[](TDirection d)
		{
			return new double[3] { d.i, d.j, d.k };
		}

		public static TDirection Empty()
		{
			TDirection nullDirection = new TDirection();
			nullDirection.i = SpaceUtils.NullDirection.i;
			nullDirection.j = SpaceUtils.NullDirection.j;
			nullDirection.k = SpaceUtils.NullDirection.k;
			return nullDirection;
		}

		public static TDirection Normalize(TDirection direction)
		{
			double module;
			TDirection normalizedDirection = direction;

			module = SpaceUtils.ExtractModule(normalizedDirection.i,
											  normalizedDirection.j,
											  normalizedDirection.k);

			// A zero module would divide by zero, so the result is set to all zeros instead.
			if (module == 0)
			{
				normalizedDirection.i = 0;
				normalizedDirection.j = 0;
				normalizedDirection.k = 0;
			}
			else
			{
				normalizedDirection.i = normalizedDirection.i / module;
				normalizedDirection.j = normalizedDirection.j / module;
				normalizedDirection.k = normalizedDirection.k / module;
			}
			return normalizedDirection;
		}

		public static TDirection Normalize(double i, double j, double k)
		{
			// The constructor already normalizes, so this second pass runs on a result that is
			// already normalized.
			TDirection direction = new TDirection(i, j, k);
			return Normalize(direction);
		}

		public static TDirection Normal(TDirection direction)
		{
			TDirection tDirection;
			double[] v = new double[4];
			double[] w = new double[4];

			v[1] = direction.i;
			v[2] = direction.j;
			v[3] = direction.k;

			// Finds the component with the smallest magnitude; the strict comparison keeps the
			// first one on ties.
			int positionMinimumModuleDouble = 1;
			int j = 1;
			for (; j <= 3; j++)
			{
				if (SpaceUtils.abs(v[positionMinimumModuleDouble]) > SpaceUtils.abs(v[j]))
				{
					positionMinimumModuleDouble = j;
				}
			}
			int i = positionMinimumModuleDouble;
			// k and l are the other two indices in cyclic order: i = 3 gives k = 1 and l = 2, and
			// i = 2 gives k = 3 and l = 1.
			int k = i + 1 - ((i + 1) / 4) * 3;
			int l = i + 2 - ((i + 2) / 4) * 3;

			// Zeroing the smallest component and swapping the other two with one sign flipped
			// gives a dot product with the input of v[k]*v[l] - v[l]*v[k] = 0.
			w[i] = 0;
			w[k] = v[l];
			w[l] = -v[k];

			tDirection = new TDirection(w[1], w[2], w[3]);
			tDirection = SpaceUtils.NormalizeDirection(tDirection);

			return tDirection;
		}

		public static TDirection External(TDirection direction1, TDirection direction2)
		{
			double i = direction1.j * direction2.k - direction2.j * direction1.k;
			double j = direction2.i * direction1.k - direction1.i * direction2.k;
			double k = direction1.i * direction2.j - direction2.i * direction1.j;

			// These are the cross product components; the constructor normalizes them, so only the
			// direction of the product is kept.
			return new TDirection(i, j, k);
		}

		public static bool IsOpposite(TDirection direction1,
									  TDirection direction2)
		{
			return ScalarProduct(direction1, direction2) <= 0;
		}

		public static double ScalarProduct(TDirection direction1, TDirection direction2)
		{
			return (direction1.i * direction2.i) + (direction1.j * direction2.j) + (direction1.k * direction2.k);
		}

		public static TDirection Projection(TDirection direction, TDirection normalPlane)
		{
			TDirection projection;
			TRotation rot = new TRotation(normalPlane, SpaceUtils.ZDirectionPos);

			projection = rot.Rotate(direction);
			// Drops the third component in the rotated frame; the constructor renormalizes what
			// remains before it is rotated back by the transpose.
			projection = new TDirection(projection.i, projection.j, 0);
			projection = rot.Transpose().Rotate(projection);

			return projection;
		}
	}
}
