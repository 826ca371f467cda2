namespace Meltazo.Calibration.Devices.XL
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Threading;
    using System.Threading.Tasks;
    using Meltazo.IO.Usb;
    using Meltazo.Net.DeviceIO;

    /// <summary>
    /// Used to connect to a XL-80 Laser unit.
    /// </summary>
    public class XL80Connector : IXLConnector
    {
        /// <summary>
        /// Pipe factory to create control and stream pipes.
        /// </summary>
        private BasePipeFactory m_pipeFactory;

        /// <summary>
        /// Enumerator used when polling for attached laser units.
        /// </summary>
        private XL80DevicePathEnumerator m_deviceEnumerator;

        /// <summary>
        /// Delay used when polling for attached laser units.
        /// </summary>
        private IDelay m_delay;

        /// <summary>
        /// Polling flag used to support asynchonous polling.
        /// </summary>
        private int m_polling;

        /// <summary>
        /// Initializes a new instance of the <see cref="XL80Connector"/> class.
        /// </summary>
        /// <param name="delay">The delay to use.</param>
        /// <param name="devicePathEnumerator">Enumerator used when polling for attached laser units.</param>
        /// <param name="pipeFactory">Pipe factory used to create control and stream pipes.</param>
        public XL80Connector(IDelay delay, BaseDevicePathEnumerator devicePathEnumerator, BasePipeFactory pipeFactory)
        {
            Guard.ArgumentNotNull(devicePathEnumerator, "devicePathEnumerator");
            Guard.ArgumentNotNull(pipeFactory, "pipeFactory");
            Guard.ArgumentNotNull(delay, "delay");

            m_deviceEnumerator = new XL80DevicePathEnumerator(devicePathEnumerator);
            m_pipeFactory = pipeFactory;
            m_delay = delay;
        }

        /// <summary>
        /// Connect to the XL-80.
        /// </summary>
        /// <returns>A Task.</returns>
        public async Task<IXLProxy> ConnectAsync()
        {
            // Only one poll may run at a time; a second concurrent call throws instead of racing
            // for the same devices.
            if (Interlocked.Exchange(ref m_polling, 1) == 1)
            {
                throw new InvalidOperationException();
            }

            try
            {
                IXLProxy result = null;

                // Polls every 100 ms with no limit, so the returned task completes only when a
                // unit is found.
                while (!this.TryConnect(out result))
                {
                    await this.m_delay.Delay(100).ConfigureAwaitWithDefault();
                }

                return result;
            }
            finally
            {
                // The flag is cleared in finally so a failed or faulted poll does not block later
                // calls.
                Interlocked.Exchange(ref m_polling, 0);
            }
        }

        /// <summary>
        /// Search for connected devices that match the driver interface.
        /// </summary>
        /// <param name="device">The resulting XL-80 device found.</param>
        /// <returns>True if the device matches, false otherwise.</returns>
        private bool TryConnect(out IXLProxy device)
        {
            device = null;
            foreach (string path in m_deviceEnumerator.GetAttachedDevices())
            {
                // The first path that initializes wins; any remaining paths are not tried.
                if (TryCreate(path, out device))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Try to create a device.
        /// </summary>
        /// <param name="path">The device path to create.</param>
        /// <param name="proxy">The created device.</param>
        /// <returns>True if created, false otherwise.</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public bool TryCreate(string path, out IXLProxy proxy)
        {
            // Only IOException is caught; any other failure from construction or Initialize
            // escapes and ends the poll.
            proxy = null;
            try
            {
                proxy = new XL80Proxy(path, m_pipeFactory);
                proxy.Initialize();
                return true;
            }
            catch (IOException)
            {
                // When the constructor itself throws, proxy is still null and nothing is disposed;
                // when Initialize fails, the half-open proxy is disposed to release the device.
                IDisposable disposable = proxy as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
            }

            return false;
        }
    }
}
