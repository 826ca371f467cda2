using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// Vallerix.Geometry.EulerAngle in the static XYZ order.
    /// </summary>
    public class EulerAngle : Vallerix.Geometry.EulerAngle
    {
        public EulerAngle(double o1, double o2, double o3) : base(o1, o2, o3)
        {
        }

        public EulerAngle(Quaternion q) : base(q)
        {
        }
    }
}
