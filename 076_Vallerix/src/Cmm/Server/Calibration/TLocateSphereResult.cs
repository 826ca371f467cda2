/*
 * Holds the fitted sphere geometry together with the sigma value and form error.
 */
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.Calibration
{
    public struct TLocateSphereResult
    {
        public TMeasureSphere Geometric;
        public double SigmaValue;
        public double FormError;
    }
}
