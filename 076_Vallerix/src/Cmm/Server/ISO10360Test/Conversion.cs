/*
 * Copies coordinates component by component between the test's TMeasuredPoint, TLocation and
 * TDirection values and the geometry library's Point3d and Vector3d.
 */
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class Conversion
    {
        public static Point3d ToPoint3d(TMeasuredPoint mp)
        {
            // Only the measured point's Location is read here.
            return new Point3d(mp.Location.x, mp.Location.y, mp.Location.z, null);
        }

        public static Point3d ToPoint3d(TLocation l)
        {
            return new Point3d(l.x, l.y, l.z, null);
        }

        public static TLocation ToTLocation(Point3d p)
        {
            // Starts from TLocation.Empty(), then overwrites x, y and z from the point.
            TLocation retTLocation = TLocation.Empty();
            retTLocation.x = p.X;
            retTLocation.y = p.Y;
            retTLocation.z = p.Z;
            return retTLocation;
        }

        public static TDirection ToTDirection(Vector3d dir)
        {
            TDirection retTDirection = TDirection.Empty();
            // The i, j and k components come from dir.Direction, not from dir itself.
            retTDirection.i = dir.Direction.X;
            retTDirection.j = dir.Direction.Y;
            retTDirection.k = dir.Direction.Z;
            return retTDirection;
        }
    }
}
