/*
 * A struct over a three-element double array, indexed 0 to 2.
 */
using System;

namespace Vallerix.Math.Geometry
{
    //3D vector
	struct vector
	{	
		/// <summary>
		/// Copies of a vector share this array, so changing an element through one copy also
		/// changes the other.
		/// </summary>
		double[] _m;
		public vector(double first, double second, double third)
		{
			_m = new double[3];
			_m[0] = first;
			_m[1] = second;
			_m[2] = third;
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
