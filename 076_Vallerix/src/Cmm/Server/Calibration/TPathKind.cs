/*
 * Selects the path kind: complete (0), only clearance (1) or only measures (2).
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public enum TPathKind
    {
        pkComplete = 0,
        pkOnlyClearance,
        pkOnlyMeasures
    }
}
