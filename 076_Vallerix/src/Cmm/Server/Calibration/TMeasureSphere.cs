/*
 * Pairs a TGeometricSphere with the TTouchSide it is measured from.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public struct TMeasureSphere
    {
        public TGeometricSphere Sphere;
        public TTouchSide Side;
    }
}
