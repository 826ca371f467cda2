/*
 * Wraps the library vector under X, Y, Z names and adds the operations the geometry classes here
 * rely on: copies, unit vectors, dot and cross products, and turning by a Rotation's matrix. It
 * also gives the ILinearObject view of a vector as a direction through the world origin. All three
 * operators return new instances and leave their operands unchanged.
 */
using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A vector; joined with Vallerix.Geometry.Vector3D, whose I, J, K are its X, Y, Z.
    /// </summary>
    public class Vector3d : Vallerix.Geometry.Vector3D, ILinearObject
    {
        public Vector3d()
        {
        }

        public Vector3d(double x, double y, double z) : base(x, y, z)
        {
        }

        /// <summary>
        /// The vector from one point to the other.
        /// </summary>
        public Vector3d(Point3d from, Point3d to) : base(from, to)
        {
        }

        /// <summary>
        /// X, Y and Z are views of the base I, J and K, so setting X changes I.
        /// </summary>
        public double X { get { return I; } set { I = value; } }
        public double Y { get { return J; } set { J = value; } }
        public double Z { get { return K; } set { K = value; } }

        /// <summary>
        /// Hides the base member and returns a fresh vector on each call, so a caller may change it
        /// freely.
        /// </summary>
        public static new Vector3d zAxis
        {
            get { return new Vector3d(0, 0, 1); }
        }

        public double Norm
        {
            get { return Magnitude; }
        }

        /// <summary>
        /// A unit-length copy; this vector is left as it is.
        /// </summary>
        public Vector3d Normalized
        {
            get
            {
                // Normalizing a copy keeps this instance's length intact.
                Vector3d v = Copy();
                v.Normalize();
                return v;
            }
        }

        public Vector3d Copy()
        {
            return new Vector3d(X, Y, Z);
        }

        public double Dot(Vector3d v)
        {
            return X * v.X + Y * v.Y + Z * v.Z;
        }

        public Vector3d Cross(Vector3d v)
        {
            // The base product comes back as the base type and is rewrapped so callers get the X,
            // Y, Z members.
            Vallerix.Geometry.Vector3D c = CrossProduct(v);
            return new Vector3d(c.I, c.J, c.K);
        }

        public double AngleTo(Vector3d v)
        {
            return Angle(v);
        }

        public bool IsOrthogonalTo(Vector3d v)
        {
            // Compares unit vectors, so length does not matter. For example (1,0,0) and (0,5,0)
            // give a dot product of 0 and count as orthogonal.
            return System.Math.Abs(Normalized.Dot(v.Normalized)) < 1e-9;
        }

        /// <summary>
        /// The vector turned by the rotation (matrix times column vector).
        /// </summary>
        public Vector3d Rotate(Rotation r)
        {
            Vallerix.Geometry.Matrix3D m = r.Matrix;
            // Row i of the matrix dotted with (X, Y, Z) gives component i.
            return new Vector3d(m[0, 0] * X + m[0, 1] * Y + m[0, 2] * Z,
                                m[1, 0] * X + m[1, 1] * Y + m[1, 2] * Z,
                                m[2, 0] * X + m[2, 1] * Y + m[2, 2] * Z);
        }

        public Vector3d Direction
        {
            get { return Normalized; }
        }

        public bool IsOriented
        {
            get { return true; }
        }

        public Line3d ToLine
        {
            // The line passes through the world origin; Line3d normalizes the direction again.
            get { return new Line3d(new Point3d(), this); }
        }

        /// <summary>
        /// Only vector * scalar is defined; scalar * vector has no operator here.
        /// </summary>
        public static Vector3d operator *(Vector3d v, double f)
        {
            return new Vector3d(v.X * f, v.Y * f, v.Z * f);
        }

        public static Vector3d operator +(Vector3d a, Vector3d b)
        {
            return new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }

        public static Vector3d operator -(Vector3d v)
        {
            return new Vector3d(-v.X, -v.Y, -v.Z);
        }
    }
}
