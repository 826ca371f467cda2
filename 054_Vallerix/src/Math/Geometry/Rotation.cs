using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A rotation, held as its matrix (matrix times column vector).
    /// </summary>
    public class Rotation
    {
        public Vallerix.Geometry.Matrix3D Matrix { get; private set; }

        /// <summary>
        /// Angles in radians; order names an EulerOrders member, e.g. "XYZs".
        /// </summary>
        public static Rotation FromEulerAngles(double o1, double o2, double o3, string order)
        {
            EulerOrders o = (EulerOrders)Enum.Parse(typeof(EulerOrders), order);
            Rotation r = new Rotation { Matrix = new Vallerix.Geometry.Matrix3D() };
            r.Matrix.SetToRotation(new Vallerix.Geometry.EulerAngle(o1, o2, o3, (Vallerix.Geometry.EulerOrders)o));
            return r;
        }
    }
}
