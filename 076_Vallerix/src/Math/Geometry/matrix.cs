/*
 * Each instance gets its own 3 by 3 double array when created. Valid indices run 0 to 2.
 */
using System;

namespace Vallerix.Math.Geometry
{
    //raw matrix
    //3D matrix with coordinates at [0][1][2] 
    class matrix
    {
        double[,] _m = new double[3, 3];
        public double this[int a, int b]
        {
            get
            {
                return _m[a, b];
            }
            set
            {
                _m[a, b] = value;
            }
        }
    }
}
