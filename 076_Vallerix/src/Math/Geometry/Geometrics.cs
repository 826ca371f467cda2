/*
 * Fits a sphere to measured points, and converts between the geometry types of the native fitter
 * and the program's location, direction and rotation types. Each public CalculateSphere overload
 * copies the x, y, z of its input into a T3DPoints list and passes it to the private
 * CalculateSphere, which calls GELMathDef.GEL_Sphere. A non-zero return goes to
 * RaiseCalculationError, which always throws ECalculationException. A zero return has the fitted
 * element copied into a TGeometricSphereResult. The file also defines TGeometricPoint and
 * TGeometricCircle, structs that convert their center between reference systems and adjust for a
 * tip radius.
 */
using System;
using Vallerix.Diagnostics;

namespace Vallerix.Math.Geometry
{
    public class Geometrics
    {
        /// <summary>
        /// Always throws. The method maps the code to a message key, and some codes share a key:
        /// 0x004E0000 and 0x004EFFFF both give GEL_ALGOFAIL_STR, and 0x004C0000 and 0x00970000 both
        /// give GEL_WRONGPAR_STR.
        /// </summary>
        static private void RaiseCalculationError(int errorCode)
        {
            String description;
            switch (errorCode)
            {
                case 0x004C0000:
                    description = GELMathDef.GEL_WRONGPAR_STR;
                    break;
                case 0x004D0000:
                    description = GELMathDef.GEL_INSPNTNUM_STR;
                    break;
                case 0x004E0000:
                    description = GELMathDef.GEL_ALGOFAIL_STR;
                    break;
                case 0x004EFFFF:
                    description = GELMathDef.GEL_ALGOFAIL_STR;
                    break;
                case 0x004F0000:
                    description = GELMathDef.GEL_BADPTNDIS_STR;
                    break;
                case 0x008C0000:
                    description = GELMathDef.GEL_ILLRELAT_STR;
                    break;
                case 0x008C0001:
                    description = GELMathDef.GEL_ILLINTER_STR;
                    break;
                case 0x008C0002:
                    description = GELMathDef.GEL_ILLDIST_STR;
                    break;
                case 0x008C0003:
                    description = GELMathDef.GEL_ILLPROJ_STR;
                    break;
                case 0x008D0001:
                    description = GELMathDef.GEL_LINEVERR_STR;
                    break;
                case 0x008D0002:
                    description = GELMathDef.GEL_PLAEVERR_STR;
                    break;
                case 0x008D0003:
                    description = GELMathDef.GEL_PARALIN_STR;
                    break;
                case 0x008D0004:
                    description = GELMathDef.GEL_COINPNT_STR;
                    break;
                case 0x008D0005:
                    description = GELMathDef.GEL_PNTONLIN_STR;
                    break;
                case 0x008D0006:
                    description = GELMathDef.GEL_PNTONPLA_STR;
                    break;
                case 0x008D0007:
                    description = GELMathDef.GEL_NORMEL_STR;
                    break;
                case 0x008D0008:
                    description = GELMathDef.GEL_TANCIRC_STR;
                    break;
                case 0x008D0009:
                    description = GELMathDef.GEL_COINCIRC_STR;
                    break;
                case 0x008D000A:
                    description = GELMathDef.GEL_NOINTER_STR;
                    break;
                case 0x008D000B:
                    description = GELMathDef.GEL_TANGEL_STR;
                    break;
                case 0x008D000C:
                    description = GELMathDef.GEL_INTERIMP_STR;
                    break;
                case 0x008D000D:
                    description = GELMathDef.GEL_PARAEL_STR;
                    break;
                case 0x008D000E:
                    description = GELMathDef.GEL_COINSPHE_STR;
                    break;
                case 0x008D000F:
                    description = GELMathDef.GEL_PNTLINPLA_STR;
                    break;
                case 0x008D0010:
                    description = GELMathDef.GEL_ELUNKNOWN_STR;
                    break;
                case 0x008D0011:
                    description = GELMathDef.GEL_MIDNOTDEF_STR;
                    break;
                case 0x00970000:
                    description = GELMathDef.GEL_WRONGPAR_STR;
                    break;
                case 0x008E0000:
                    description = GELMathDef.GEL_ILLPRIMAX_STR;
                    break;
                case 0x008F0000:
                    description = GELMathDef.GEL_ILLELTYPE_STR;
                    break;
                case 0x00900000:
                    description = GELMathDef.GEL_UNDEFNOM_STR;
                    break;
                case 0x00910000:
                    description = GELMathDef.GEL_NOELDEF_STR;
                    break;
                case 0x00920000:
                    description = GELMathDef.GEL_ILLREF_STR;
                    break;
                case 0x00B00000:
                    description = GELMathDef.GEL_NOPARAEL_STR;
                    break;
                case 0x00B00001:
                    description = GELMathDef.GEL_ILLANGCONE_STR;
                    break;
                case 0x00B00002:
                    description = GELMathDef.GEL_NOELLIPSE_STR;
                    break;
                case 0x00B00003:
                    description = GELMathDef.GEL_FORMERROR_STR;
                    break;
                case 0x00B00004:
                    description = GELMathDef.GEL_ILL2DPLANE_STR;
                    break;
                case 0x00B00005:
                    description = GELMathDef.GEL_NONORMEL_STR;
                    break;
                case 0x00B00006:
                    description = GELMathDef.GEL_WRONGANG_STR;
                    break;
                case 0x00B00007:
                    description = GELMathDef.COMPENS_PROJ_ERROR;
                    break;
                // A code with no match falls back to its own decimal digits, so the message shows
                // the code twice, once in hex and once in decimal.
                default:
                    description = errorCode.ToString();
                    break;
            }
            // The code prints in lowercase hex without leading zeros. For example, 0x004D0000
            // gives "Sphere CalculationError (4d0000)
            // Message.MathematicalError.GEL_INSPNTNUM_STR", and an unmatched 5 gives "(5) 5". The
            // raw code is also stored on the exception.
            throw new ECalculationException(String.Format("Sphere CalculationError ({0:x}) {1}", errorCode, description), errorCode);
        }

        /// <summary>
        /// Copies only the x, y, z of each point's Location, in input order. An empty array gives
        /// an empty list, which still reaches the fitter with a count of 0.
        /// </summary>
        static private T3DPoints ConvertTo3DPoints(TMeasuredPoint[] points)
        {
            T3DPoints result = new T3DPoints();
            for (int i = 0; i < points.Length; i++)
            {
                T3DPoint p = new T3DPoint();
                p.x = points[i].Location.x;
                p.y = points[i].Location.y;
                p.z = points[i].Location.z;
                result.Add(p);
            }
            return result;
        }

        /// <summary>
        /// Same copy as the array overload, with the loop bounded by Count.
        /// </summary>
        static private T3DPoints ConvertTo3DPoints(TMeasuredPointArray points)
        {
            T3DPoints result = new T3DPoints();
            for (int i = 0; i < points.Count; i++)
            {
                T3DPoint p = new T3DPoint();
                p.x = points[i].Location.x;
                p.y = points[i].Location.y;
                p.z = points[i].Location.z;
                result.Add(p);
            }
            return result;
        }

		/// <summary>
		/// Copies the coordinates directly, since the inputs are already locations.
		/// </summary>
		static private T3DPoints ConvertTo3DPoints(TLocation[] points)
		{
			T3DPoints result = new T3DPoints();
			for (int i = 0; i < points.Length; i++)
			{
				T3DPoint p = new T3DPoint();
				p.x = points[i].x;
				p.y = points[i].y;
				p.z = points[i].z;
				result.Add(p);
			} 
			return result;
		}

		/// <summary>
		/// The three-argument constructor is needed because a default vector has no backing array,
		/// and its indexer would throw. The components come from the output of
		/// SpaceUtils.NormalizeDirection, not from the raw direction.
		/// </summary>
		static private vector DirectionToVector(TDirection direction)
		{
			vector result = new vector(0, 0, 0);
			TDirection normalized = SpaceUtils.NormalizeDirection(direction);
			result[0] = normalized.i;
			result[1] = normalized.j;
			result[2] = normalized.k;
			return result;
		}

		static private vector LocationToVector(TLocation location)
		{
			return new vector(location.x, location.y, location.z);
		}

		/// <summary>
		/// Reads indices 0 to 2, so vect must have been built with its constructor.
		/// </summary>
		static private TLocation VectorToLocation(vector vect)
		{
			return new TLocation(vect[0], vect[1], vect[2]);
		}

		/// <summary>
		/// Copies the nine entries one by one into the new matrix's own 3 by 3 array.
		/// </summary>
		static private matrix RotationMatrixToMatrix(TRotationMatrix rotation)
		{
			matrix result = new matrix();
			result[0, 0] = rotation[0, 0];
			result[0, 1] = rotation[0, 1];
			result[0, 2] = rotation[0, 2];
			result[1, 0] = rotation[1, 0];
			result[1, 1] = rotation[1, 1];
			result[1, 2] = rotation[1, 2];
			result[2, 0] = rotation[2, 0];
			result[2, 1] = rotation[2, 1];
			result[2, 2] = rotation[2, 2];
			return result;
		}

		/// <summary>
		/// The same element-by-element copy over the same nine positions, in the other direction.
		/// </summary>
		private static TRotationMatrix MatrixToRotationMatrix(matrix matrix)
		{
			TRotationMatrix result = new TRotationMatrix();
			result[0, 0] = matrix[0, 0];
			result[0, 1] = matrix[0, 1];
			result[0, 2] = matrix[0, 2];
			result[1, 0] = matrix[1, 0];
			result[1, 1] = matrix[1, 1];
			result[1, 2] = matrix[1, 2];
			result[2, 0] = matrix[2, 0];
			result[2, 1] = matrix[2, 1];
			result[2, 2] = matrix[2, 2];
			return result;
		}
		
        /// <summary>
        /// Passes 0 for both compwidth and mode. The point count comes from points.Count, so it
        /// matches the array that the wrapper builds.
        /// </summary>
        static private TGeometricSphereResult CalculateSphere(T3DPoints points)
		{
            TGeometricSphereResult result = new TGeometricSphereResult();
			
			GelElement element = new GelElement();

            int returnCode = GELMathDef.GEL_Sphere(points.Count, points, 0, 0, ref element);

			// Checked before anything is read from element. On failure the method exits through
			// the exception, and none of the fitted values are used.
			if (returnCode != 0)
                RaiseCalculationError(returnCode);

            result.FormError = element.f;
            result.SigmaValue = element.sigma;
            result.GeometricResult.Center = new TLocation(element.x, element.y, element.z);
            // element.s1 is doubled into a diameter, so s1 = 12.5 gives a Diameter of 25.
            result.GeometricResult.Diameter = element.s1 * 2;
            return result;
		}

        ///<summary>
        //Calculates a sphere from an array of measured points.
        ///</summary>
        static public TGeometricSphereResult CalculateSphere(TMeasuredPoint[] points)
        {
            // Any failure of the fitter surfaces here as ECalculationException.
            return CalculateSphere(ConvertTo3DPoints(points));
        }

        ///<summary>
        //Calculates a sphere from an array of measured points (TMeasuredPointArray can be used as well).
        ///</summary>
        static public TGeometricSphereResult CalculateSphere(TMeasuredPointArray points)
        {
            return CalculateSphere(ConvertTo3DPoints(points));
        }

        static public TGeometricSphereResult CalculateSphere(TLocation[] points)
        {
            return CalculateSphere(ConvertTo3DPoints(points));
        }

	}
	
	/// <summary>
	/// The struct has no access modifier and every member is private, so only code inside this
	/// struct can use its members.
	/// </summary>
	struct TGeometricPoint
	{
		private TLocation Center;
		
		/// <summary>
		/// Works on a copy of this, so the struct it is called on keeps its original Center.
		/// </summary>
		private TGeometricPoint ChangeReferenceSystem(TRotoTranslation fromReference, TRotoTranslation toReference)
		{
			return ChangeReferenceSystem(this, fromReference, toReference);
		}
		private TGeometricPoint ChangeReferenceSystem(TRotation fromReference, TRotation toReference)
		{
            return ChangeReferenceSystem(this, fromReference, toReference);
		}
		/// <summary>
		/// Builds a TVector from Center and location, in that argument order. Center itself is not
		/// changed.
		/// </summary>
		private TVector CalculateDistance(TLocation location)
		{
			return new TVector(Center, location);
		}
		
		/// <summary>
		/// Moves Center in place by tipRadius along direction, then returns a copy of the moved
		/// struct, so the caller's variable and the result agree.
		/// </summary>
		private TGeometricPoint CompensateTip(double tipRadius, TDirection direction)
		{
			Center = Center.Move(direction, tipRadius);
			return this;
		}
		///<summary>
		///inverse operation of CompensateTip
		///</summary>
		private TGeometricPoint DeCompensateTip(double tipRadius, TDirection direction)
		{
			// Moving by -tipRadius along the same direction undoes CompensateTip when both calls
			// get the same arguments.
			Center = Center.Move(direction, -tipRadius);
			return this;
		}
		/// <summary>
		/// Copies the whole struct before replacing Center, so the argument is left untouched.
		/// </summary>
		static private TGeometricPoint ChangeReferenceSystem(TGeometricPoint point, TRotoTranslation fromReference, TRotoTranslation toReference)
		{
			TGeometricPoint result = point;
			result.Center = TRotoTranslation.Convert(point.Center, fromReference, toReference);
			return result;
		}
		static private TGeometricPoint ChangeReferenceSystem(TGeometricPoint point, TRotation fromReference, TRotation toReference)
		{
			TGeometricPoint result = point;
			result.Center = TRotation.Convert(point.Center, fromReference, toReference);
			return result;
		}
	}
	
	/// <summary>
	/// Stores a circle as center, normal and diameter. The radius is derived from the diameter, not
	/// stored.
	/// </summary>
	public struct TGeometricCircle
	{
		public TLocation Center;
		public TDirection Normal;
		public double Diameter;

        private double GetRadius()
        {
            return Diameter/2;
        }

        private void SetRadius(double value)
        {
            Diameter = value*2;
        }
        
        /// <summary>
        /// Reads and writes both go through Diameter. Setting Radius to 3 stores a Diameter of 6,
        /// and reading Radius halves it back to 3.
        /// </summary>
        public double Radius
        {
        	set
            {
            	SetRadius(value);
            }
            get
            {
            	return GetRadius();
            }
        }
		
		public TGeometricCircle ChangeReferenceSystem(TRotoTranslation fromReference, TRotoTranslation toReference)
		{
			return ChangeReferenceSystem(this, fromReference, toReference);
		}
		public TGeometricCircle ChangeReferenceSystem(TRotation fromReference, TRotation toReference)
		{
			return ChangeReferenceSystem(this, fromReference, toReference);
		}
		///<summary>
		///substract tip size to circle size
		///</summary>
		public TGeometricCircle CompensateTip(double tipRadius, TTouchSide side)
		{
		    int multiplier;
		    // tsInside adds to the diameter and every other TTouchSide subtracts. With diameter 20
		    // and tipRadius 1, the result is 22 for inside and 18 otherwise. The change is made on
		    // this struct, and the returned copy matches it.
		    if (side == TTouchSide.tsInside )
                multiplier = 1;
            else
                multiplier = -1;
            Diameter += multiplier*tipRadius*2;
			return this;
		}
		///<summary>
		///inverse operation of CompensateTip
		///</summary>
		public TGeometricCircle DeCompensateTip(double tipRadius, TTouchSide side)
		{
            int multiplier;
            if (side == TTouchSide.tsInside)
                multiplier = 1;
            else
                multiplier = -1;
            // Applies CompensateTip's step with the opposite sign, so an inside circle at 22 with
            // tipRadius 1 goes back to 20.
            Diameter -= multiplier*tipRadius * 2;
			return this;
		}
	
		static public TGeometricCircle ChangeReferenceSystem(TGeometricCircle circle, TRotoTranslation fromReference, TRotoTranslation toReference)
		{
			TGeometricCircle result = new TGeometricCircle();
			// Starting from a full copy carries Diameter over unchanged. Only Center and Normal
			// are converted, here through TRotoTranslation.Convert.
			result = circle;
			result.Center = TRotoTranslation.Convert(circle.Center, fromReference, toReference);
			result.Normal = TRotoTranslation.Convert(circle.Normal, fromReference, toReference);
			return result;
		}
		static public TGeometricCircle ChangeReferenceSystem(TGeometricCircle circle, TRotation fromReference, TRotation toReference)
		{
			TGeometricCircle result = new TGeometricCircle();
			result = circle;
			// Same steps as the TRotoTranslation version, but Center and Normal go through
			// TRotation.Convert.
			result.Center = TRotation.Convert(circle.Center, fromReference, toReference);
			result.Normal = TRotation.Convert(circle.Normal, fromReference, toReference);
			return result;
		}
		
	}
}
