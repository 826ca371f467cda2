/*
 * Translates a raw XL laser status word into the device-independent LaserErrorStatus flags.
 * ToLaserErrorStatus copies each recognised error bit across one by one, then ORs in flags derived
 * from the 3-bit laser state field packed into the same word, so the result is the union of both.
 * Input bits that no check looks at are dropped.
 */
using Meltazo.Calibration.Laser;

namespace Meltazo.Calibration.Devices.XL
{
    /// <summary>
    /// Helper for processing XLLaserState values.
    /// </summary>
    public static class LaserErrorStatusHelper
    {
        /// <summary>
        /// Maps the XLLaserState to an abstract LaserErrorStatus value suitable for configuring and monitoring XM-60
        /// products.
        /// </summary>
        /// <param name="xlStatus">XLLaserStatus to map.</param>
        public static LaserErrorStatus ToLaserErrorStatus(XLLaserStatus xlStatus)
        {
            LaserErrorStatus status = LaserErrorStatus.None;
            if ((xlStatus & XLLaserStatus.BeamLow) != 0)
            {
                status |= LaserErrorStatus.BeamLow;
            }

            if ((xlStatus & XLLaserStatus.BeamLoss) != 0)
            {
                status |= LaserErrorStatus.BeamLoss;
            }

            if ((xlStatus & XLLaserStatus.Overspeed) != 0)
            {
                status |= LaserErrorStatus.Overspeed;
            }

            if ((xlStatus & XLLaserStatus.Saturation) != 0)
            {
                status |= LaserErrorStatus.Saturation;
            }

            if ((xlStatus & XLLaserStatus.Overflow) != 0)
            {
                status |= LaserErrorStatus.Overflow;
            }

            // Unlatched and latched beam loss both map to the single BeamLoss flag, so callers
            // cannot tell them apart after mapping.
            if ((xlStatus & XLLaserStatus.UnlatchedBeamLoss) != 0)
            {
                status |= LaserErrorStatus.BeamLoss;
            }

            if ((xlStatus & XLLaserStatus.DataLoss) != 0)
            {
                status |= LaserErrorStatus.DataLoss;
            }

            if ((xlStatus & XLLaserStatus.Unstable) != 0)
            {
                status |= LaserErrorStatus.Unstable;
            }

            // The state-derived flags can only add bits, so Unstable may come both from its own
            // bit and from the state field.
            status |= ConvertXLLaserState(xlStatus);

            return status;
        }

        private static LaserErrorStatus ConvertXLLaserState(XLLaserStatus xlStatus)
        {
            LaserErrorStatus status = LaserErrorStatus.None;
            // Bits 10–12 of the status word hold the laser state: masking with 0x1C00 and shifting
            // right by 10 gives 0–7, e.g. 0x0805 yields 2.
            XLLaserState state = (XLLaserState)(((int)xlStatus & 0x1C00) >> 10);

            // States not listed add no flags, so the word then maps only through its error bits.
            switch (state)
            {
                case XLLaserState.PowerOn:
                case XLLaserState.SuperPreheat:
                case XLLaserState.Preheat:
                    status |= LaserErrorStatus.Initializing;
                    status |= LaserErrorStatus.Unstable;
                    break;
                case XLLaserState.StabilizingFrequency:
                    status |= LaserErrorStatus.Unstable;
                    break;
            }

            return status;
        }
    }
}
