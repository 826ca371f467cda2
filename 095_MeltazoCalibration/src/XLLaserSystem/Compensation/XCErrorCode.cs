namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// Represents an XC error code.
    /// </summary>
    public enum XCErrorCode
    {
        /// <summary>
        /// No error occurred.
        /// </summary>
        None,
        /// <summary>
        /// The EEPROM is corrupted.
        /// </summary>
        EepromCorrupted,
        /// <summary>
        /// The serial transmission failed.
        /// </summary>
        SerialTransmissionFailed,
    }
}
