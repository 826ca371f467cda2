/*
 * Groups the string keys for laser status messages; each value is its member name prefixed with
 * "LaserStatus_", so callers can find a status text by key lookup rather than holding the text
 * here.
 */
namespace Meltazo.Calibration.Devices.Constants
{
    public static class LaserErrorStatusResourceStringKey
    {
        public const string Preheat = "LaserStatus_Preheat";
        public const string DataLoss = "LaserStatus_DataLoss";
        public const string BeamLoss = "LaserStatus_BeamLoss";
        public const string Overspeed = "LaserStatus_Overspeed";
        public const string Saturation = "LaserStatus_Saturation";
        public const string Unstable = "LaserStatus_Unstable";
        public const string Overflow = "LaserStatus_Overflow";
        public const string NotAvailable = "LaserStatus_NotAvailable";
        public const string CommunicationsError = "LaserStatus_CommunicationsError";
    }
}
