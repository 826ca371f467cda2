/*
 * A plain three-component value type with public fields. It offers only conversion to a
 * three-element array, component-wise subtraction and negation, and every operator returns a new
 * value.
 */
using System;

namespace Vallerix.Math
{
    [Serializable]
    public struct Vector3
    {
        public double X;
        public double Y;
        public double Z;

        public Vector3(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        /// <summary>
        /// Returns a new array each call, so changing it leaves the struct unchanged.
        /// </summary>
        public double[] ToArray()
        {
            return new double[] { X, Y, Z };
        }

        public static Vector3 operator -(Vector3 a, Vector3 b)
        {
            return new Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        }

        public static Vector3 operator -(Vector3 a)
        {
            return new Vector3(-a.X, -a.Y, -a.Z);
        }
    }
}
