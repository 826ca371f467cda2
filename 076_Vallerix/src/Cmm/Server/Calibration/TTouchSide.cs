/*
 * Names the touch side as undefined (0), inside (1) or outside (2).
 */
namespace Vallerix.Cmm.Server.Calibration
{
    public enum TTouchSide
    {
        tsUndefined = 0,
        tsInside,
        tsOutside
    }
}
