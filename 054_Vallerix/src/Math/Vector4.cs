using System;

namespace Vallerix.Math
{
    /// <summary>
    /// Homogeneous vector; W is 1 for a point and 0 for a direction.
    /// </summary>
    [Serializable]
    public struct Vector4
    {
        public double X;
        public double Y;
        public double Z;
        public double W;

        public Vector4(double x, double y, double z, double w)
        {
            X = x;
            Y = y;
            Z = z;
            W = w;
        }

        public Vector3 ToVector3()
        {
            return new Vector3(X, Y, Z);
        }
    }
}
