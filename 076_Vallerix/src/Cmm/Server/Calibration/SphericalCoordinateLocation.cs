/*
 * Holds a direction as two spherical angles, theta and phi.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public struct SphericalCoordinateLocation
    {
        public double theta;
        public double phi;
    }
}
