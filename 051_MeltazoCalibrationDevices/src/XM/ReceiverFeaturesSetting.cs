/*
 * The two receiver feature settings. Psd1 is 0, which is also the default value.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public enum ReceiverFeaturesSetting
    {
        Psd1 = 0,
        Psd2 = 1
    }
}
