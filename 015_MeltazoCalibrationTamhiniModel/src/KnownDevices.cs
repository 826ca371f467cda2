/*
 * Device model name strings; PartProgramInput defaults its DeviceModel to XL80.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    public static class KnownDevices
    {
        public const string XL80 = "XL-80";
        public const string XM60 = "XM60";
    }
}
