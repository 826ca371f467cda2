/*
 * Describes the calibre sphere: its geometry and whether its centre is defined, the
 * SteamDirection, Bounding and AvoidanceZone values, and the section strategy.
 */
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.Calibration
{
    public struct TCalibreSphere
    {
        public bool IsSphereCenterDefined;
        public TGeometricSphere Sphere;
        public TDirection SteamDirection;
        public double Bounding;
        public double AvoidanceZone;
        public TCalibreSphereStrategy Strategy;
    }

    public struct TCalibreSphereStrategy
    {
        public int Section;
    }
}
