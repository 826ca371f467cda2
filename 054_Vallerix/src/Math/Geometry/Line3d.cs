using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// An endless line through Point along Direction.
    /// </summary>
    public class Line3d : ILinearObject
    {
        private Vector3d direction;

        /// <summary>
        /// The X axis of the world.
        /// </summary>
        public Line3d() : this(new Point3d(), new Vector3d(1, 0, 0))
        {
        }

        public Line3d(Point3d point, Vector3d direction)
        {
            Point = point;
            this.direction = direction.Normalized;
        }

        /// <summary>
        /// The line from the first point through the second.
        /// </summary>
        public Line3d(Point3d from, Point3d to) : this(from, new Vector3d(from, to))
        {
        }

        public Point3d Point { get; set; }

        public Vector3d Direction
        {
            get { return direction.Copy(); }
        }

        public bool IsOriented
        {
            get { return true; }
        }

        public Line3d ToLine
        {
            get { return this; }
        }
    }
}
