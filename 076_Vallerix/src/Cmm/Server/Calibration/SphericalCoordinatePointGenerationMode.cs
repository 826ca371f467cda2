/*
 * Selects a point generation mode: Default (value 0) or Complete (value 1).
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public enum SphericalCoordinatePointGenerationMode
    {
        Default,
        Complete
    }
}
