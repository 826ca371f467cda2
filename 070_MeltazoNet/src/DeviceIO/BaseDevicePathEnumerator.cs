/*
 * Relays device attach and detach notifications from the static DeviceEvents events to
 * per-instance events, which subclasses can intercept by overriding OnDeviceAttached and
 * OnDeviceDetached. Registration, unregistration and the device list go straight to DeviceEvents
 * and DevicePathEnumerator. Those registrations are therefore shared process-wide rather than
 * owned by one instance. Dispose unsubscribes from DeviceEvents and also unregisters every device
 * class, including classes registered through other objects.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Base class forwarding device attachment and removal events for registered device classes.
    /// </summary>
    public class BaseDevicePathEnumerator : IDisposable
    {
        #region Constructors

        public BaseDevicePathEnumerator()
        {
            // Subscribing to static events keeps this instance reachable until Dispose removes the
            // handlers, and every instance sees events for all registered class GUIDs.
            DeviceEvents.DeviceAttachedEvent += DeviceAttachedEvent;
            DeviceEvents.DeviceDetachedEvent += DeviceDetachedEvent;
        }

        #endregion

        #region Public Methods

        public virtual void RegisterDevice(Guid guid)
        {
            DeviceEvents.RegisterDevice(guid);
        }

        public virtual void UnregisterDevice(Guid guid)
        {
            DeviceEvents.UnregisterDevice(guid);
        }

        public virtual IEnumerable<string> GetAttachedDevices(Guid classGuid)
        {
            return DevicePathEnumerator.GetAttachedDevices(classGuid);
        }

        #endregion

        #region Public Events

        public virtual event EventHandler<DeviceChangedEventArgs> DeviceAttached;

        public virtual event EventHandler<DeviceChangedEventArgs> DeviceDetached;

        #endregion

        #region Protected Methods

        protected virtual void OnDeviceAttached(DeviceChangedEventArgs args)
        {
            // Copying to a local means that a handler removed on another thread between the null
            // check and the call cannot cause a NullReferenceException.
            EventHandler<DeviceChangedEventArgs> handler = DeviceAttached;
            if (handler != null)
            {
                handler(this, args);
            }
        }

        protected virtual void OnDeviceDetached(DeviceChangedEventArgs args)
        {
            EventHandler<DeviceChangedEventArgs> handler = DeviceDetached;
            if (handler != null)
            {
                handler(this, args);
            }
        }

        #endregion

        #region Private Methods

        private void DeviceAttachedEvent(object sender, DeviceChangedEventArgs e)
        {
            // Logs the device path before raising the instance event, so the trace appears even
            // when nothing has subscribed.
            Trace.Write("DeviceAttached: ");
            Trace.WriteLine(e.DeviceName);
            OnDeviceAttached(e);
        }

        private void DeviceDetachedEvent(object sender, DeviceChangedEventArgs e)
        {
            Trace.Write("DeviceDetached: ");
            Trace.WriteLine(e.DeviceName);
            OnDeviceDetached(e);
        }

        #endregion

        #region IDisposable Members

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                OnDispose();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region IDisposable Methods

        private void OnDispose()
        {
            // Clears all DeviceEvents registrations and stops its window thread, not just the
            // registrations made through this instance.
            DeviceEvents.UnregisterAllDevices();
            DeviceEvents.DeviceAttachedEvent -= DeviceAttachedEvent;
            DeviceEvents.DeviceDetachedEvent -= DeviceDetachedEvent;
        }

        #endregion
    }
}
