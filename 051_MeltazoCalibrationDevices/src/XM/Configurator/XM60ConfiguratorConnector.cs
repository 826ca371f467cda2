/*
 * Waits for a configurator USB device and returns an initialised proxy for it. ConnectAsync
 * creates a fresh completion source, subscribes to device-attached events and makes one immediate
 * attempt. Each later attach event makes another attempt until one succeeds, sets the result and
 * unsubscribes. A lock on m_syncObj serialises the attempts, so the result is set only once.
 */
using Meltazo.IO.Usb;
using Meltazo.Net.DeviceIO;
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.Configurator
{
    public class XM60ConfiguratorConnector
    {
        private XM60DevicePathEnumerator m_deviceEnumerator;
        private BasePipeFactory m_pipeFactory;
        private TaskCompletionSource<IXM60ConfiguratorProxy> m_tcs;
        private object m_syncObj = new object();

        public XM60ConfiguratorConnector(BaseDevicePathEnumerator devicePathEnumerator, BasePipeFactory basePipeFactory)
        {
            Guard.ArgumentNotNull(devicePathEnumerator, nameof(devicePathEnumerator));
            Guard.ArgumentNotNull(basePipeFactory, nameof(basePipeFactory));

            m_deviceEnumerator = new XM60DevicePathEnumerator(devicePathEnumerator);
            m_pipeFactory = basePipeFactory;
        }

        private void HandleDeviceAttached(object sender, DeviceChangedEventArgs e)
        {
            TryCompleteConnection();
        }

        private void TryCompleteConnection()
        {
            // The unlocked check skips the lock once connected; the check inside the lock stops
            // two attach events that both passed it from setting the result twice.
            if (m_tcs.Task.IsCompleted)
            {
                return;
            }

            lock (m_syncObj)
            {
                if (m_tcs.Task.IsCompleted)
                {
                    return;
                }

                XM60ConfiguratorProxy proxy;
                if (TryConnect(out proxy))
                {
                    m_tcs.SetResult(proxy);
                    m_deviceEnumerator.DeviceAttached -= HandleDeviceAttached;
                }
            }
        }

        public Task<IXM60ConfiguratorProxy> ConnectAsync()
        {
            // Only one connection can be pending; a new call is allowed once the previous task has
            // completed.
            if (m_tcs != null && !m_tcs.Task.IsCompleted)
            {
                throw new InvalidOperationException();
            }
            m_tcs = new TaskCompletionSource<IXM60ConfiguratorProxy>();

            // Subscribing before the immediate attempt means a device that attaches in between
            // still gets an attempt through the handler.
            m_deviceEnumerator.DeviceAttached += HandleDeviceAttached;

            TryCompleteConnection();

            return m_tcs.Task;
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Caller must dispose.")]
        protected virtual XM60ConfiguratorProxy CreateProxy(UsbIOInterface device)
        {
            return new XM60ConfiguratorProxy(device);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Caller must dispose.")]
        private bool TryConnect(out XM60ConfiguratorProxy proxy)
        {
            proxy = null;

            // A device that cannot be acquired or throws IOException is disposed and the next path
            // is tried; other exceptions, such as NotSupportedException from Initialize, propagate
            // to the caller.
            foreach (var devicePath in m_deviceEnumerator.GetAttachedDevices())
            {
                UsbIOInterface device = null;
                try
                {
                    var pipeIO = m_pipeFactory.CreateControl(devicePath);
                    device = new UsbIOInterface(devicePath, pipeIO);
                    if (device.AcquireDevice())
                    {
                        proxy = CreateProxy(device);
                        proxy.Initialize();
                        return true;
                    }

                    device.Dispose();
                }
                catch (IOException)
                {
                    device?.Dispose();
                }
            }
            return false;
        }
    }
}
