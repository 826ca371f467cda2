/*
 * Command codes for XC reads. Each GET_PORT code equals 16 plus the matching XCPortNumber, so
 * PORT_AP, which is 4, gives 20.
 */
namespace Meltazo.Calibration.Devices.XC
{
    public static class XCCommandCodes
    {
        public const uint GET_VERSION_INFO = 3;
        public const uint GET_PORT_AT = 16;
        public const uint GET_PORT_MT1 = 17;
        public const uint GET_PORT_MT2 = 18;
        public const uint GET_PORT_MT3 = 19;
        public const uint GET_PORT_AP = 20;
        public const uint GET_PORT_RH = 21;
    }
}
