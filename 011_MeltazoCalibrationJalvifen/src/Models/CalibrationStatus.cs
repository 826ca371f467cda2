namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Calibration status enumerations, to indicate whether the calibration date
    /// force calibration shutdown etc.
    /// </summary>
    public enum CalibrationStatus
    {
        /// <summary>
        /// Calibration is in a valid state.
        /// </summary>
        None = 0,

        /// <summary>
        /// Instrument has just been calibrated without alarms.
        /// </summary>
        Calibrated = 1,

        /// <summary>
        /// Instrument is due for re-calibration.
        /// </summary>
        CalibrationDue = 2,

        /// <summary>
        /// Instrument has expired, and requires re-calibration.
        /// </summary>
        Expired = 3
    }
}
