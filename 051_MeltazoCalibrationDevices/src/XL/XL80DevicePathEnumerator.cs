namespace Meltazo.Calibration.Devices.XL
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.Net.DeviceIO;

    /// <summary>
    /// Responsible for enumerating instances of the XL-80 unit.
    /// </summary>
    public class XL80DevicePathEnumerator : IXLDevicePathEnumerator
    {
        /// <summary>
        /// Device path enumerator used to enumerate.
        /// </summary>
        private BaseDevicePathEnumerator m_enumerator;

        /// <summary>
        /// The path to subscribed to detatch notifications.
        /// </summary>
        private string m_path;

        /// <summary>
        /// The function to handle a device detach notification.
        /// </summary>
        private Action m_handleDeviceDetachedHandler;

        /// <summary>
        /// The driver interface guid.
        /// </summary>
        public static readonly Guid DriverInterfaceGuid = new Guid("{3F186202-AFAE-41b5-B200-409378948520}");

        /// <summary>
        /// Initializes a new instance of the <see cref="XL80DevicePathEnumerator"/> class.
        /// </summary>
        /// <param name="enumerator">Device path enumerator.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public XL80DevicePathEnumerator(BaseDevicePathEnumerator enumerator)
        {
            Guard.ArgumentNotNull(enumerator, "enumerator");

            m_enumerator = enumerator;
            // The interface guid is registered and the detach event hooked once per instance; the
            // handler is never removed.
            m_enumerator.RegisterDevice(DriverInterfaceGuid);
            m_enumerator.DeviceDetached += HandleDeviceDetached;
        }

        /// <summary>
        /// Gets the devices that are attached to the system.
        /// </summary>
        /// <returns>The attached devices paths.</returns>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
        public IEnumerable<string> GetAttachedDevices()
        {
            return m_enumerator.GetAttachedDevices(DriverInterfaceGuid);
        }

        /// <summary>
        /// Registers a handler for a device being detached.
        /// </summary>
        /// <param name="path">The device path.</param>
        /// <param name="handleDeviceDetached">The handler.</param>
        public void RegisterDetachHandler(string path, Action handleDeviceDetached)
        {
            // Only one path and handler are held; a new registration replaces the previous one.
            m_path = path;
            m_handleDeviceDetachedHandler = handleDeviceDetached;
        }

        /// <summary>
        /// Unregisters handler for a device being detached.
        /// </summary>
        /// <param name="path">The path to unregister for.</param>
        public void UnregisterDetachHandler(string path)
        {
            // Unregistering a path other than the current one does nothing, so a stale unregister
            // cannot clear a newer registration.
            if (string.CompareOrdinal(path, m_path) != 0)
            {
                return;
            }

            m_path = string.Empty;
            m_handleDeviceDetachedHandler = null;
        }

        /// <summary>
        /// Handles a device detach notification.
        /// </summary>
        /// <param name="sender">The event sender.</param>
        /// <param name="e">The event arguments.</param>
        private void HandleDeviceDetached(object sender, DeviceChangedEventArgs e)
        {
            // Notifications for other device classes are ignored.
            if (e.ClassGuid != DriverInterfaceGuid)
            {
                return;
            }

            // Paths are compared ignoring case here, while unregistering compares them
            // case-sensitively.
            if (string.Equals(e.DeviceName, m_path, StringComparison.OrdinalIgnoreCase))
            {
                // Assumes a handler is registered whenever the path matches; after unregister the
                // path is empty, so an empty device name would reach a null handler.
                m_handleDeviceDetachedHandler.Invoke();
            }
        }
    }
}
