/*
 * Bundles a TGeometricSphere result with its sigma value and form error.
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public struct TGeometricSphereResult
    {
        public TGeometricSphere GeometricResult;
        public double SigmaValue;
        public double FormError;
    }
}
