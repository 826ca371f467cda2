namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;

    /// <summary>
    /// Raised when a device stream faults, so handlers can tell which device path failed.
    /// </summary>
    public class XM60FatalErrorEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the path of the device that failed.
        /// </summary>
        public string Path { get; set; }
    }
}
