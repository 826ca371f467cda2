/*
 * Adapts a base device enumerator to devices of one driver interface GUID. The constructor
 * registers that GUID and subscribes to attach and detach events. Attach events are forwarded
 * unchanged. A detach event calls one stored callback only when its class GUID matches and its
 * device name equals the stored path. Just one path and callback are kept, so the most recent
 * registration wins.
 */
using Meltazo.Net.DeviceIO;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;


namespace Meltazo.Calibration.Devices.XC
{
    public class XCDevicePathEnumerator
    {
        public static readonly Guid XCDriverInterfaceGuid = new Guid("{097b4671-4323-4179-ad6b-04d8773225d0}");

        private BaseDevicePathEnumerator m_enumerator;
        private string m_path;
        private Action m_handleDeviceDetachedHandler;

        /// <summary>
        /// Starts with an empty handler, so forwarding needs no null check.
        /// </summary>
        public event EventHandler<DeviceChangedEventArgs> DeviceAttached = (e, s) => { };

        public XCDevicePathEnumerator(BaseDevicePathEnumerator enumerator)
        {
            if (enumerator == null)
                throw new ArgumentNullException("enumerator");

            m_enumerator = enumerator;
            m_enumerator.RegisterDevice(XCDriverInterfaceGuid);
            m_enumerator.DeviceDetached += HandleDeviceDetached;
            m_enumerator.DeviceAttached += HandleDeviceAttached;
        }

        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
        public IEnumerable<string> GetAttachedDevices()
        {
            return m_enumerator.GetAttachedDevices(XCDriverInterfaceGuid);
        }

        /// <summary>
        /// Overwrites any earlier path and callback without checking them.
        /// </summary>
        public void RegisterDetachHandler(string path, Action handleDeviceDetached)
        {
            m_path = path;
            m_handleDeviceDetachedHandler = handleDeviceDetached;
        }

        public void UnregisterDetachHandler(string path)
        {
            // Clears the registration only for an exact, case-sensitive match with the stored
            // path, while detach matching ignores case.
            if (String.CompareOrdinal(path, m_path) != 0)
            {
                return;
            }
            m_path = String.Empty;
            m_handleDeviceDetachedHandler = null;
        }

        private void HandleDeviceDetached(object sender, DeviceChangedEventArgs e)
        {
            if (e.ClassGuid != XCDriverInterfaceGuid)
            {
                return;
            }

            // The device name is compared with the stored path ignoring case.
            if (String.Equals(e.DeviceName, m_path, StringComparison.OrdinalIgnoreCase))
            {
                m_handleDeviceDetachedHandler();
            }
        }

        /// <summary>
        /// Forwards attach events for any GUID, with this enumerator as the sender.
        /// </summary>
        private void HandleDeviceAttached(object sender, DeviceChangedEventArgs e)
        {
            DeviceAttached(this, e);
        }
    }
}
