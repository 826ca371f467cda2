/*
 * Point in 3D space with plain x, y, z fields and no normalization. It moves along a direction by
 * building a TVector and adding direction times module on each axis. It converts both ways with
 * TTern by copying fields, and it combines with TOffset through the operators.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public struct TLocation
	{
		public double x;
		public double y;
		public double z;

		public TLocation(double x, double y, double z)
		{
			this.x = x;
			this.y = y;
			this.z = z;
		}

		public TLocation Move(TDirection direction, double module)
		{
			// The TVector constructor normalizes the direction, so module alone sets the travel
			// distance.
			return Move(this, new TVector(direction, module));
		}

		private TLocation Move(TVector vector)
		{
			return Move(this, vector);
		}

		#region Override Operators

		public static TLocation operator +(TLocation location, TOffset offset)
		{
			// Shifts each coordinate by the offset; the matching minus operator below subtracts it
			// the same way.
			TLocation tempLocation = new TLocation();
			tempLocation.x = location.x + offset.x;
			tempLocation.y = location.y + offset.y;
			tempLocation.z = location.z + offset.z;
			return tempLocation;
		}

		public static TOffset operator +(TLocation locationFrom, TLocation locationTo)
		{
			TOffset tempTOffset = new TOffset();
			tempTOffset.x = locationTo.x + locationFrom.x;
			tempTOffset.y = locationTo.y + locationFrom.y;
			tempTOffset.z = locationTo.z + locationFrom.z;
			return tempTOffset;
		}

		public static TLocation operator -(TLocation location, TOffset offset)
		{
			TLocation tempLocation = new TLocation();
			tempLocation.x = location.x - offset.x;
			tempLocation.y = location.y - offset.y;
			tempLocation.z = location.z - offset.z;
			return tempLocation;
		}

		public static TOffset operator -(TLocation locationFrom, TLocation locationTo)
		{
			TOffset tempOffset = new TOffset();
			// The result is the second operand minus the first: (1,0,0) - (3,0,0) gives the offset
			// (2,0,0).
			tempOffset.x = locationTo.x - locationFrom.x;
			tempOffset.y = locationTo.y - locationFrom.y;
			tempOffset.z = locationTo.z - locationFrom.z;
			return tempOffset;
		}

		public static implicit operator TTern(TLocation value)
		{
			TTern tempTTernLocation;
			tempTTernLocation.x = value.x;
			tempTTernLocation.y = value.y;
			tempTTernLocation.z = value.z;
			return tempTTernLocation;
		}

		public static implicit operator TLocation(TTern value)
		{
			TLocation tempLocation;
			tempLocation.x = value.x;
			tempLocation.y = value.y;
			tempLocation.z = value.z;
			return tempLocation;
		}

		#endregion

		public static TLocation Empty()
		{
			TLocation origin = new TLocation();
			// Copies SpaceUtils.OriginLocation field by field instead of returning zeros directly.
			origin.x = SpaceUtils.OriginLocation.x;
			origin.y = SpaceUtils.OriginLocation.y;
			origin.z = SpaceUtils.OriginLocation.z;
			return origin;
		}

		private static TLocation Move(TLocation location, TVector vector)
		{
			// Example: location (1,1,1) with direction (0,0,1) and module 2 gives (1,1,3).
			return new TLocation()
			{
				x = location.x + (vector.Direction.i * vector.Module),
				y = location.y + (vector.Direction.j * vector.Module),
				z = location.z + (vector.Direction.k * vector.Module)
			};
		}
	}
}
