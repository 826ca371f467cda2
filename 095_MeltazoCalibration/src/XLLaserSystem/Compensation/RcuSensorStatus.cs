using System;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// Environmental sensor system status values.
    /// </summary>
    [Flags]
    public enum RcuSensorStatus
    {
        /// <summary>
        /// No problems detected with the current sensor.
        /// </summary>
        None = 0x00000000,
        /// <summary>
        /// Sensor data has not passed the checksum test.
        /// </summary>
        ChecksumFailed = 0x00000001,
        /// <summary>
        /// Sensor data has exceeded the instrument-specified slew rate 
        /// for the instrument configuration.
        /// </summary>
        SlewRateExceeded = 0x00000002,
        /// <summary>
        /// Sensor data is outside its operating range.
        /// </summary>
        OutOfRange = 0x00000004,
        /// <summary>
        /// Instrument is in warm-up.
        /// </summary>
        StartingUp = 0x00000010
    }
}
