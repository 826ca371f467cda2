/*
 * Narrows a general device path enumerator to devices with one driver interface GUID and sends
 * detach events for a single watched path to a callback. The constructor registers the GUID and
 * subscribes to detach events. GetAttachedDevices lists only matching paths, and the register and
 * unregister methods set or clear the one path and handler that HandleDeviceDetached compares
 * against.
 */
using Meltazo.Net.DeviceIO;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XL
{
    public class XL30DevicePathEnumerator : IXLDevicePathEnumerator
    {
        // {EB7DEC5F-5233-4241-9991-66C007E29F01}
        public static readonly Guid DriverInterfaceGuid = new Guid(0xEB7DEC5F,
                                                                   0x5233,
                                                                   0x4241,
                                                                   0x99,
                                                                   0x91,
                                                                   0x66,
                                                                   0xC0,
                                                                   0x7,
                                                                   0xE2,
                                                                   0x9F,
                                                                   0x01);

        private BaseDevicePathEnumerator m_enumerator;
        private string m_path;
        private Action m_handleDeviceDetachedHandler;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public XL30DevicePathEnumerator(BaseDevicePathEnumerator enumerator)
        {
            Guard.ArgumentNotNull(enumerator, nameof(enumerator));

            m_enumerator = enumerator;
            m_enumerator.RegisterDevice(DriverInterfaceGuid);
            m_enumerator.DeviceDetached += HandleDeviceDetached;
        }

        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
        public IEnumerable<string> GetAttachedDevices()
        {
            return m_enumerator.GetAttachedDevices(DriverInterfaceGuid);
        }

        /// <summary>
        /// Only one path and handler are kept; registering again replaces the previous pair.
        /// </summary>
        public void RegisterDetachHandler(string path, Action handleDeviceDetached)
        {
            m_path = path;
            m_handleDeviceDetachedHandler = handleDeviceDetached;
        }

        public void UnregisterDetachHandler(string path)
        {
            // The pair is cleared only when the path matches the registered one exactly, case
            // included, so unregistering another path leaves the current handler in place.
            if (string.CompareOrdinal(path, m_path) != 0)
            {
                return;
            }

            m_path = string.Empty;
            m_handleDeviceDetachedHandler = null;
        }

        /// <summary>
        /// Detach events for other interface GUIDs are ignored, and the device name is compared
        /// ignoring case, unlike the exact match used when unregistering.
        /// </summary>
        private void HandleDeviceDetached(object sender, DeviceChangedEventArgs e)
        {
            if (e.ClassGuid != DriverInterfaceGuid)
            {
                return;
            }

            if (string.Equals(e.DeviceName, m_path, StringComparison.OrdinalIgnoreCase))
            {
                m_handleDeviceDetachedHandler();
            }
        }
    }
}
