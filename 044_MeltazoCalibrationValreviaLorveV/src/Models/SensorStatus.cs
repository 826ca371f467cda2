namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    /// <summary>
    ///   Describes the operational status of equipment on which recordings are made.
    /// </summary>
    public enum SensorStatus
    {
        Ok = 0x0,
        NotAvailable = 0x1,
        NotResponding = 0x2,
        Failed = 0x3,
        NotSupported = 0x4,
    }
}
