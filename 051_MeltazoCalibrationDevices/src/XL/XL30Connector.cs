/*
 * Finds and opens an attached device by polling. ConnectAsync asks the path enumerator for
 * attached paths and tries to build and initialise a proxy on each, waiting between rounds until
 * one succeeds. The caller owns and disposes the returned proxy.
 */
using Meltazo.IO.Usb;
using Meltazo.Net.DeviceIO;
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XL
{
    public class XL30Connector : IXLConnector
    {
        private XL30DevicePathEnumerator m_deviceEnumerator;
        private BasePipeFactory m_pipeFactory;
        private IDelay m_delay;
        private int m_polling;

        public XL30Connector(IDelay delay, BaseDevicePathEnumerator devicePathEnumerator, BasePipeFactory pipeFactory)
        {
            Guard.ArgumentNotNull(devicePathEnumerator, nameof(devicePathEnumerator));
            Guard.ArgumentNotNull(pipeFactory, nameof(pipeFactory));
            Guard.ArgumentNotNull(delay, nameof(delay));

            m_deviceEnumerator = new XL30DevicePathEnumerator(devicePathEnumerator);
            m_pipeFactory = pipeFactory;
            m_delay = delay;
        }

        public async Task<IXLProxy> ConnectAsync()
        {
            // The flag allows one polling loop at a time. A concurrent call throws, and the
            // finally block clears the flag even when the loop ends with an exception.
            if (Interlocked.Exchange(ref m_polling, 1) == 1)
            {
                throw new InvalidOperationException();
            }

            try
            {
                IXLProxy device = null;
                // The loop has no timeout or token; it ends only when some device initialises or
                // an exception escapes.
                while (!TryConnect(out device))
                {
                    await m_delay.Delay(100).ConfigureAwaitWithDefault();
                }
                return device;
            }
            finally
            {
                Interlocked.Exchange(ref m_polling, 0);
            }
        }

        private bool TryConnect(out IXLProxy device)
        {
            device = null;
            foreach (var path in m_deviceEnumerator.GetAttachedDevices())
            {
                if (TryCreate(path, out device))
                {
                    return true;
                }
            }
            return false;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Caller must dispose.")]
        public bool TryCreate(string path, out IXLProxy proxy)
        {
            proxy = null;
            try
            {
                // An IOException from construction or Initialize disposes any proxy already
                // created and returns false, so the next path gets tried; other exceptions
                // propagate.
                proxy = new XL30Proxy(path, m_pipeFactory);
                proxy.Initialize();
                return true;
            }
            catch (IOException)
            {
                (proxy as IDisposable)?.Dispose();
            }

            return false;
        }
    }
}
