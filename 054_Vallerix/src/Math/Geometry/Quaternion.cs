using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// Vallerix.Geometry.Quaternion, also made from a rotation axis and angle.
    /// </summary>
    public class Quaternion : Vallerix.Geometry.Quaternion
    {
        /// <summary>
        /// Right-handed rotation by angle (radians) about axis.
        /// </summary>
        public Quaternion(Vector3d axis, double angle)
        {
            Vector3d u = axis.Normalized;
            double s = System.Math.Sin(angle / 2);
            X = u.X * s;
            Y = u.Y * s;
            Z = u.Z * s;
            W = System.Math.Cos(angle / 2);
        }
    }
}
