namespace Meltazo.Calibration.Jalvifen.Services
{
    using System;
    using Meltazo.Calibration.Devices.XL;

    /// <summary>
    /// Describes the link to the machine XL device is currently connected
    /// </summary>
    public interface IXLDeviceService
    {
        // Initializes the conection.
        void Start();

        /// <summary>
        /// Gets the current XL device.
        /// </summary>
        IXLDevice Current { get; }

        /// <summary>
        /// Occurs when the XL connection has changed.
        /// </summary>
        event EventHandler CurrentChanged;
    }
}
