using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A plane through Point with unit Normal.
    /// </summary>
    public class Plane3d : IPlanarObject
    {
        private Vector3d normal;

        /// <summary>
        /// The XY plane of the world.
        /// </summary>
        public Plane3d()
        {
            Point = new Point3d();
            normal = Vector3d.zAxis;
        }

        /// <summary>
        /// The plane through three points; the normal is (p2 - p1) x (p3 - p1), so the order of
        /// the points sets its side.
        /// </summary>
        public Plane3d(Point3d p1, Point3d p2, Point3d p3)
        {
            Point = p1;
            normal = new Vector3d(p1, p2).Cross(new Vector3d(p1, p3)).Normalized;
        }

        public Point3d Point { get; set; }

        public Vector3d Normal
        {
            get { return normal.Copy(); }
        }

        public bool IsOriented
        {
            get { return true; }
        }

        public Plane3d ToPlane
        {
            get { return this; }
        }
    }
}
