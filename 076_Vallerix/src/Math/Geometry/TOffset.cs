/*
 * Displacement with plain x, y, z fields; Empty gives the zero offset, and an implicit conversion
 * copies it into a TTern.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public struct TOffset
	{
		public double x;
		public double y;
		public double z;

		public TOffset(double x, double y, double z)
		{
			this.x = x;
			this.y = y;
			this.z = z;
		}

		public static TOffset Empty()
		{
			return new TOffset() { x = 0, y = 0, z = 0 };
		}

		public static implicit operator TTern(TOffset v)
		{
			return new TTern(v.x, v.y, v.z);
		}
	}
}
