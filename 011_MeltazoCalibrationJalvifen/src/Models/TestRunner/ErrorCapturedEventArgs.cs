namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using System;

    /// <summary>
    /// Represents the arguments from the error captured event
    /// </summary>
    public class ErrorCapturedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the index of the target.
        /// </summary>
        /// <value>
        /// The index of the target.
        /// </value>
        public int TargetIndex { get; set; }

        /// <summary>
        /// Gets or sets the error.
        /// </summary>
        /// <value>
        /// The error.
        /// </value>
        public Error Error { get; set; }
    }
}
