namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// Enumeration code for channel validation i.e. converting from a value to a status or error level
    /// </summary>
    public enum ChannelValidationCode
    {
        /// <summary>
        /// The channel was validated but not OK
        /// </summary>
        Error,

        /// <summary>
        /// The channel was validated but not OK
        /// </summary>
        Warning,

        /// <summary>
        /// The channel was validated and OK
        /// </summary>
        Okay,
    }
}
