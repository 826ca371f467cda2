using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A point; joined with Vallerix.Geometry.Point3D, which holds its co-ordinates.
    /// </summary>
    public class Point3d : Vallerix.Geometry.Point3D
    {
        public Point3d()
        {
        }

        /// <summary>
        /// The origin of the given system (of the world when null).
        /// </summary>
        public Point3d(Coord3d coord) : this(0.0, 0.0, 0.0, coord)
        {
        }

        /// <summary>
        /// Co-ordinates given in coord (world co-ordinates when null) are stored as world co-ordinates.
        /// </summary>
        public Point3d(double x, double y, double z, Coord3d coord = null) : base(x, y, z)
        {
            if (coord != null)
            {
                Point3d p = coord.Origin.Translate(coord.Xaxis * x + coord.Yaxis * y + coord.Zaxis * z);
                _x = p.X;
                _y = p.Y;
                _z = p.Z;
            }
        }

        public Point3d Translate(Vector3d v)
        {
            return new Point3d(X + v.X, Y + v.Y, Z + v.Z);
        }

        /// <summary>
        /// The foot of the perpendicular from this point to the line.
        /// </summary>
        public Point3d ProjectionTo(Line3d line)
        {
            Vector3d d = line.Direction;
            return line.Point.Translate(d * d.Dot(new Vector3d(line.Point, this)));
        }

        /// <summary>
        /// The foot of the perpendicular from this point to the plane.
        /// </summary>
        public Point3d ProjectionTo(Plane3d plane)
        {
            Vector3d n = plane.Normal;
            return Translate(-n * n.Dot(new Vector3d(plane.Point, this)));
        }
    }
}
