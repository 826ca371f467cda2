/*
 * Control codes for XL. The three SET codes have bit 31 (0x80000000) set, and GET_VERSION_INFO
 * does not.
 */
namespace Meltazo.Calibration.Devices.XL
{
    public static class XLCommandCodes
    {
        public const uint GET_VERSION_INFO = 3;
        public const uint SET_CLEAR_ERRORS = 0x80000011;
        public const uint SET_STREAM = 0x80000008;
        public const uint SET_CONFIGURE_FILTER = 0x80000009;
    }
}
