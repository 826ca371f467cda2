/*
 * USB endpoint addresses. 130 is 0x82, which is endpoint 2 with the IN direction bit 0x80 set.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public static class Endpoints
    {
        public const int EP2In = 130;

        public const int EP6In = 134;
    }
}
