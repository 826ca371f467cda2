/*
 * Vector stored as a normalized TDirection plus a separate Module length. Constructors that take
 * components compute the module with ExtractModule. Conversion to TTern rebuilds the components as
 * module times direction, and ScalarProduct and External do their arithmetic on those components.
 * Projection goes through TRotation in the same way as the TDirection version.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public class TVector
	{
		public double Module;
		public TDirection Direction;

		public TVector(double i, double j, double k)
			: this(i, j, k, ExtractModule(i, j, k))
		{

		}

		public TVector(double i, double j, double k, double module)
			: this(new TDirection(i, j, k), module)
		{

		}

		public TVector(TDirection direction, double module)
		{
			// Normalizes again so Direction stays unit length even when a struct with raw,
			// unnormalized fields is passed in.
			this.Direction = TDirection.Normalize(direction);
			this.Module = module;
		}

		public TVector(TTern locationFrom, TTern locationTo)
		{
			double x, y, z;

			// Taking absolute values does not change the module, since each difference is squared;
			// the sign comes from the TDirection built from the same two points.
			x = SpaceUtils.abs(locationTo.x - locationFrom.x);
			y = SpaceUtils.abs(locationTo.y - locationFrom.y);
			z = SpaceUtils.abs(locationTo.z - locationFrom.z);

			this.Module = ExtractModule(x, y, z);
			this.Direction = new TDirection(locationFrom, locationTo);
		}

		//Operaes

		public TVector External(TVector secondaryVector)
		{
			return External(this, secondaryVector);
		}

		public double ScalarProduct(TVector secondaryVector)
		{
			return ScalarProduct(this, secondaryVector);
		}

		public TVector Projection(TDirection normalPlane)
		{
			return Projection(this, normalPlane);
		}

		public static TVector Projection(TVector vector, TDirection normalPlane)
		{
			TVector projection;
			TRotation rot = new TRotation(normalPlane, SpaceUtils.ZDirectionPos);

			projection = rot.Rotate(vector);
			TTern tTern = projection;
			// This TDirection becomes a TVector through the implicit conversion, so the result
			// carries module 1 whatever the input length.
			projection = new TDirection(tTern.x, tTern.y, 0);
			projection = rot.Transpose().Rotate(projection);

			return projection;
		}

		/// <summary>
		/// Projeta um vetor em um plano, ao longo de um eixo em que a 
		/// projeção é perpendicular ao vetor de direção do plano
		/// </summary>
		public static TVector ProjectOnPlane(TVector vector, TVector normalPlane)
		{
			TVector projection;
			double a = ScalarProduct(vector, normalPlane) / SpaceUtils.sqrt(ScalarProduct(vector, vector));
			TVector b = new TVector(a * normalPlane.Direction.i / SpaceUtils.sqrt(ScalarProduct(normalPlane, normalPlane)),
										   a * normalPlane.Direction.j / SpaceUtils.sqrt(ScalarProduct(normalPlane, normalPlane)),
										   a * normalPlane.Direction.k / SpaceUtils.sqrt(ScalarProduct(normalPlane, normalPlane)));
			projection = new TVector(vector.Direction.i - b.Direction.i,
										   vector.Direction.j - b.Direction.j,
										   vector.Direction.k - b.Direction.k);

			return projection;
		}

		//Converses

		public static implicit operator TTern(TVector v)
		{
			// Example: module 2 with direction (0,1,0) gives the tern (0,2,0).
			return new TTern(v.Module * v.Direction.i,
									v.Module * v.Direction.j,
									v.Module * v.Direction.k);
		}

		public static implicit operator TVector(TTern t)
		{
			// Goes through ExtractModule, so a zero tern gives module 0 and an all-zero direction.
			return new TVector(t.x, t.y, t.z);
		}

		public static implicit operator TVector(TDirection d)
		{
			return new TVector(d, 1);
		}

		//Operaes

		public static TVector External(TVector vector1, TVector vector2)
		{
			TTern auxVectorD1 = vector1;
			TTern auxVectorD2 = vector2;

			double i = auxVectorD1.y * auxVectorD2.z - auxVectorD1.z * auxVectorD2.y;
			double j = auxVectorD1.z * auxVectorD2.x - auxVectorD1.x * auxVectorD2.z;
			double k = auxVectorD1.x * auxVectorD2.y - auxVectorD1.y * auxVectorD2.x;
			// The length of the cross product becomes Module, while the TDirection constructor
			// normalizes the components into Direction.
			double module = ExtractModule(i, j, k);

			return new TVector(i, j, k, module);
		}

		public static double ExtractModule(double x, double y, double z)
		{
			return SpaceUtils.sqrt(x * x + y * y + z * z);
		}

		public static double ScalarProduct(TVector vector1, TVector vector2)
		{
			// Because it works on the expanded components, the result scales with both modules,
			// unlike the TDirection version.
			TTern auxVectorTheta = vector1;
			TTern auxVectorBeta = vector2;

			return (auxVectorTheta.x * auxVectorBeta.x)
				 + (auxVectorTheta.y * auxVectorBeta.y)
				 + (auxVectorTheta.z * auxVectorBeta.z);
		}
	}
}
