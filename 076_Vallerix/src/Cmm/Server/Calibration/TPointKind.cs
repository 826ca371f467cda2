using System;

namespace Vallerix.Cmm.Server.Calibration
{
    /// <summary>
    /// Enum of single point kinds
    /// </summary>
    public enum TPointKind
    {
        /// <summary>
        /// The numeric values are explicit, so stored or exchanged values keep their meaning if
        /// members are reordered.
        /// </summary>
        pkNull = 0,
        pkPos = 1,
        pkPos5 = 2,
        pkTouch = 3,
        pkPreTouch = 4,
        pkScan = 5,
        pkScanPoint = 6
    }
}
