namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Container class for holding the operating conditions of the XM60 so they may be restored
    /// once the tuning procedure has completed.
    /// </summary>
    public class OperatingConditions
    {
        /// <summary>
        /// Gets or sets the servo step.
        /// </summary>
        public int ServoStep { get; set; }

        /// <summary>
        /// Gets or sets the gain A.
        /// </summary>
        public int GainA { get; set; }

        /// <summary>
        /// Gets or sets the gain B.
        /// </summary>
        public int GainB { get; set; }
    }
}
