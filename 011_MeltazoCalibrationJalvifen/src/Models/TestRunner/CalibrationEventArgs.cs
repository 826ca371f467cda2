namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using System;

    /// <summary>
    /// Event arguments for the calibration started/stopped event
    /// </summary>
    public class CalibrationEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the complete.
        /// </summary>
        /// <value>
        /// The complete.
        /// </value>
        public bool Complete { get; set; }
    }
}
