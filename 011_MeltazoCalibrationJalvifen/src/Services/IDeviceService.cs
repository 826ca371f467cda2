using System;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Defines an interface for a service capable of storing the active device.
    /// </summary>
    /// <typeparam name="T">The type of the device.</typeparam>
    public interface IDeviceService<T>
    {
        /// <summary>
        /// Gets the current device.
        /// </summary>
        T Current { get; }

        /// <summary>
        /// Event raised when the device changes.
        /// </summary>
        event EventHandler CurrentChanged;
    }
}
