using System;
namespace Vallerix.Geometry
{
    /// <summary>
    /// A direction or displacement in 3D space with components I, J and K.
    /// </summary>
    public class Vector3D
    {
        protected double _i;
        protected double _j;
        protected double _k;
        public Vector3D()
        {
        }
        public Vector3D(double i, double j, double k)
        {
            _i = i;
            _j = j;
            _k = k;
        }
        /// <summary>
        /// The vector from one point to another.
        /// </summary>
        public Vector3D(Point3D from, Point3D to)
            : this(to.X - from.X, to.Y - from.Y, to.Z - from.Z)
        {
        }
        public double I
        {
            get { return _i; }
            set { _i = value; }
        }
        public double J
        {
            get { return _j; }
            set { _j = value; }
        }
        public double K
        {
            get { return _k; }
            set { _k = value; }
        }
        public static Vector3D zAxis
        {
            get { return new Vector3D(0, 0, 1); }
        }
        public double Magnitude
        {
            get { return Math.Sqrt(_i * _i + _j * _j + _k * _k); }
        }
        /// <summary>
        /// Scales to length 1; a zero vector stays zero.
        /// </summary>
        public void Normalize()
        {
            double m = Magnitude;
            if (m != 0)
            {
                _i /= m;
                _j /= m;
                _k /= m;
            }
        }
        public Vector3D CrossProduct(Vector3D v)
        {
            return new Vector3D(_j * v.K - _k * v.J, _k * v.I - _i * v.K, _i * v.J - _j * v.I);
        }
        /// <summary>
        /// Angle to another vector in radians, 0 to pi; 0 when either is a zero vector.
        /// </summary>
        public double Angle(Vector3D v)
        {
            return Math.Atan2(CrossProduct(v).Magnitude, _i * v.I + _j * v.J + _k * v.K);
        }
        /// <summary>
        /// Row vector times the 3x3 part of the matrix: v'[c] = sum over r of v[r] * m[r, c].
        /// </summary>
        public void TransformBy(Matrix3D m)
        {
            double i = _i * m[0, 0] + _j * m[1, 0] + _k * m[2, 0];
            double j = _i * m[0, 1] + _j * m[1, 1] + _k * m[2, 1];
            double k = _i * m[0, 2] + _j * m[1, 2] + _k * m[2, 2];
            _i = i;
            _j = j;
            _k = k;
        }
    }
}
