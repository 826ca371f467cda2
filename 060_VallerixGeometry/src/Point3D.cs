/*
 * Mutable 3D point whose coordinates live in protected fields that subclasses write directly.
 * TranslateBy, TransformBy and the setters change it in place, while Add, Subtract and Clone leave
 * it as is and return a new Point3D.
 */
using System;
namespace Vallerix.Geometry
{
    /// <summary>
    /// A point in 3D space; the driver's move and probe points build on it and set the fields directly.
    /// </summary>
    public class Point3D : IPoint3D
    {
        protected double _x;
        protected double _y;
        protected double _z;
        public Point3D()
        {
        }
        public Point3D(double x, double y, double z)
        {
            _x = x;
            _y = y;
            _z = z;
        }
        public double X
        {
            get { return _x; }
            set { _x = value; }
        }
        public double Y
        {
            get { return _y; }
            set { _y = value; }
        }
        public double Z
        {
            get { return _z; }
            set { _z = value; }
        }
        /// <summary>
        /// Returns a plain Point3D holding only the coordinates, even when called on a subclass.
        /// </summary>
        public Point3D Clone()
        {
            return new Point3D(_x, _y, _z);
        }
        public double DistanceTo(Point3D Point)
        {
            return new Vector3D(this, Point).Magnitude;
        }
        public bool IsEqualTo(Point3D Point)
        {
            // Exact comparison with no tolerance, so a point that went through TransformBy may
            // differ from an expected value by rounding alone.
            return _x == Point.X && _y == Point.Y && _z == Point.Z;
        }
        public void TranslateBy(Vector3D Vec)
        {
            _x += Vec.I;
            _y += Vec.J;
            _z += Vec.K;
        }
        /// <summary>
        /// Row vector times matrix, as Vector3D.TransformBy, plus the translation in row 3.
        /// </summary>
        public void TransformBy(Matrix3D Mat)
        {
            Vector3D v = new Vector3D(_x, _y, _z);
            v.TransformBy(Mat);
            // Row 3 entries act as the translation and are added after the rotation part, so only
            // a matrix with row 3 set moves the point besides turning it.
            _x = v.I + Mat[3, 0];
            _y = v.J + Mat[3, 1];
            _z = v.K + Mat[3, 2];
        }
        public Point3D Add(Point3D Point)
        {
            return new Point3D(_x + Point.X, _y + Point.Y, _z + Point.Z);
        }
        public Point3D Subtract(Point3D Point)
        {
            return new Point3D(_x - Point.X, _y - Point.Y, _z - Point.Z);
        }
        public override string ToString()
        {
            // The doubles are formatted with the current culture here.
            return _x + ", " + _y + ", " + _z;
        }
    }
}
