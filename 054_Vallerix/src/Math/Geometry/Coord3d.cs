using System;

namespace Vallerix.Math.Geometry
{
    /// <summary>
    /// A right-handed co-ordinate system with unit axes.
    /// </summary>
    public class Coord3d
    {
        public Point3d Origin { get; set; }
        public Vector3d Xaxis { get; private set; }
        public Vector3d Yaxis { get; private set; }
        public Vector3d Zaxis { get; private set; }
        public string Name { get; set; }

        /// <summary>
        /// X along xaxis; Y is yaxis made square to X; Z = X x Y.
        /// </summary>
        public Coord3d(Point3d origin, Vector3d xaxis, Vector3d yaxis, string name = "")
        {
            Origin = origin;
            Xaxis = xaxis.Normalized;
            Zaxis = Xaxis.Cross(yaxis).Normalized;
            Yaxis = Zaxis.Cross(Xaxis);
            Name = name;
        }

        /// <summary>
        /// Z is the plane's normal, Y the line's direction laid into the plane, X = Y x Z. The
        /// origin is on the line (laid into the plane) level with the point along Y.
        /// </summary>
        public Coord3d(Plane3d plane, Line3d line, Point3d point, string name = "")
        {
            Zaxis = plane.Normal;
            Yaxis = (line.Direction + (-Zaxis * Zaxis.Dot(line.Direction))).Normalized;
            Xaxis = Yaxis.Cross(Zaxis);
            Point3d p = line.Point.ProjectionTo(plane);
            Origin = p.Translate(Yaxis * Yaxis.Dot(new Vector3d(p, point)));
            Name = name;
        }
    }
}
