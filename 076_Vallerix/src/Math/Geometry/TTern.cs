/*
 * Plain triple of doubles that locations, offsets and vectors convert to and from; Addition and
 * Subtraction work component by component, and Empty is (0,0,0).
 */
using System;

namespace Vallerix.Math.Geometry
{
	public struct TTern
	{
		public double x;
		public double y;
		public double z;

		public TTern(double x, double y, double z)
		{
			this.x = x;
			this.y = y;
			this.z = z;
		}

		public static TTern Empty()
		{
			return new TTern(0, 0, 0);
		}

		public static TTern Addition(TTern value1, TTern value2)
		{
			return new TTern(value1.x + value2.x, value1.y + value2.y, value1.z + value2.z);
		}

		public static TTern Subtraction(TTern value1, TTern value2)
		{
			return new TTern(value1.x - value2.x, value1.y - value2.y, value1.z - value2.z);
		}
	}
}
