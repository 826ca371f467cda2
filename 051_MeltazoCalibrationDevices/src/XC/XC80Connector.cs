/*
 * Finds an attached XC80 unit and returns an open proxy to it. ConnectAsync probes all enumerated
 * paths once and returns at once on a match. If there is no match it marks the connector pending
 * and starts the timer, with TimeToTryConnect as the callback and the completion source as state.
 * Each tick repeats the probe until an XC80 is found, then stops the timer and completes the
 * returned task. IsPending blocks a second ConnectAsync meanwhile, and m_polling stops two ticks
 * from probing together.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.IO.Usb;
using Meltazo.Net.DeviceIO;

namespace Meltazo.Calibration.Devices.XC
{
    public class XC80Connector : IXCConnector
    {
        /// <summary>
        /// Set when the first probe fails, and cleared by TryConnect when a later probe succeeds.
        /// </summary>
        public bool IsPending { get; protected set; }

        public XC80Connector(
                            ITimer timer,
                            BaseDevicePathEnumerator devicePathEnumerator,
                            BasePipeFactory pipeFactory)
        {
            Guard.ArgumentNotNull(devicePathEnumerator, nameof(devicePathEnumerator));
            Guard.ArgumentNotNull(pipeFactory, nameof(pipeFactory));
            Guard.ArgumentNotNull(timer, nameof(timer));

            m_deviceEnumerator = new XCDevicePathEnumerator(devicePathEnumerator);
            m_pipeFactory = pipeFactory;
            m_timer = timer;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public Task<IXCProxy> ConnectAsync()
        {
            // While a poll is pending, a new call throws InvalidOperationException instead of
            // starting a second timer.
            if (IsPending)
            {
                throw new InvalidOperationException();
            }

            IXCProxy proxy;
            if (TryConnect(out proxy))
            {
                return Task.FromResult(proxy);
            }

            IsPending = true;

            var taskCompletionSource = new TaskCompletionSource<IXCProxy>();
            // The task source is passed as timer state; the callback reads it back and completes
            // it on success.
            m_timer.Start(TimeToTryConnect, taskCompletionSource, 100, 100);

            return taskCompletionSource.Task;
        }

        private void TimeToTryConnect(object state)
        {
            // A tick that finds the flag already at 1 returns without probing, so slow probes
            // never overlap.
            if (Interlocked.Exchange(ref m_polling, 1) == 1)
            {
                return;
            }

            try
            {
                var completion = state as TaskCompletionSource<IXCProxy>;
                if (IsPending)
                {
                    IXCProxy device;
                    if (TryConnect(out device))
                    {
                        // The timer stops first so that no later tick runs after SetResult.
                        m_timer.Stop();
                        completion.SetResult(device);
                    }
                }
            }
            finally
            {
                // Resetting in finally keeps polling possible after a probe throws.
                Interlocked.Exchange(ref m_polling, 0);
            }
        }

        private bool TryConnect(out IXCProxy device)
        {
            device = null;

            foreach (string path in m_deviceEnumerator.GetAttachedDevices())
            {
                // A new proxy is made for each path. A proxy that opens but reports another
                // product is closed, and only IOException is caught.
                device = new XCProxy();
                try
                {
                    device.Initialize(m_pipeFactory, path);
                    // Only an XC80 is accepted, and an open proxy for any other product is closed
                    // before the next path.
                    if (device.ProductId == XCProductId.XC80)
                    {
                        IsPending = false;
                        return true;
                    }
                    device.Close();
                }
                catch (System.IO.IOException)
                {
                    device.Close();
                }
            }

            return false;
        }

        private XCDevicePathEnumerator m_deviceEnumerator;
        private BasePipeFactory m_pipeFactory;
        private ITimer m_timer;

        private int m_polling;
    }
}
