using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XL
{
    /// <summary>
    /// Provides a way to enumerate devices.
    /// </summary>
    public interface IXLDevicePathEnumerator
    {
        /// <summary>
        /// Get the paths of any attached devices.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "This is an abstraction; properties have the wrong semantic here.")]
        IEnumerable<string> GetAttachedDevices();

        /// <summary>
        /// Register a handler to inform clients when a device is physically detached.
        /// </summary>
        void RegisterDetachHandler(string path, Action handleDeviceDetached);

        /// <summary>
        /// De-register the detachment handler for the indicated device; allows resources to be released.
        /// </summary>
        void UnregisterDetachHandler(string path);
    }
}
