/*
 * Holds two doubles, read and written by index 0 or 1.
 */
using System;

namespace Vallerix.Math.Geometry
{
	struct TtolLimits
	{	
		/// <summary>
		/// Only the two-argument constructor allocates _m, so a default TtolLimits has no array to
		/// index.
		/// </summary>
		double[] _m;
		public TtolLimits(double first, double second)
		{
			_m = new double[2];
			_m[0] = first;
			_m[1] = second;
		}
        public double this[int a]
        {
            get
            {
                return _m[a];
            }
            set
            {
                _m[a] = value;
            }
        }
    }
}
