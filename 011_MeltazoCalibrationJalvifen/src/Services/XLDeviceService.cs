/*
 * Keeps one current XL laser device for the application and signals each replacement through
 * CurrentChanged. Current starts as an Unknown placeholder while the constructor's connection
 * attempt runs unawaited. Success swaps in a new XLDevice, and an IOException swaps in a Faulty
 * placeholder. When the device reports Detached, the service swaps in a Detached placeholder,
 * raises CurrentChanged, disposes the old device and tries to connect again, so every reconnect
 * builds a fresh XLDevice.
 */
using System;
using System.Threading;
using Meltazo.Calibration.Devices.XL;
using System.Threading.Tasks;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class XLDeviceService : IDeviceService<IXLDevice>, IDisposable
    {
        [SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible")]
        private static readonly IXLDevice XL80Faulty = new DefaultXL(ConnectionStatus.Faulty);
        private static readonly IXLDevice XL80NotAvailable = new DefaultXL(ConnectionStatus.Unknown);
        private static readonly IXLDevice XL80Detached = new DefaultXL(ConnectionStatus.Detached);

        private IXLDevicePathEnumerator m_devicePathEnumerator;
        private IXLConnector m_connector;
        private IXLDevice m_device;

        public XLDeviceService(IXLConnector connector, IXLDevicePathEnumerator devicePathEnumerator)
        {
            Guard.ArgumentNotNull(connector, nameof(connector));
            Guard.ArgumentNotNull(devicePathEnumerator, nameof(devicePathEnumerator));

            m_device = XL80NotAvailable;
            m_devicePathEnumerator = devicePathEnumerator;
            m_connector = connector;
            // The task is discarded, so the constructor returns with Current still the Unknown
            // placeholder.
            ConnectFirstDeviceAsync().ConfigureAwaitWithDefault();
        }

        public IXLDevice Current
        {
            get
            {
                return m_device;
            }
        }

        public event EventHandler CurrentChanged = (a, b) => { };


        private class DefaultXL : IXLDevice
        {
            public DefaultXL(ConnectionStatus status)
            {
                ConnectionStatus = status;
            }

            public ConnectionStatus ConnectionStatus { get; private set; }

            public string SerialNumber => string.Empty;

            public void StartStreaming(Meltazo.IO.ChannelFilters.ChannelFilter filter)
            {
            }

            public void StopStreaming()
            {
            }

            public Laser.LaserErrorStatus LaserErrorStatus => Laser.LaserErrorStatus.NoError;

            public int SignalStrength => 0;

            public double LatestReading => Double.NaN;

            public void ClearErrors()
            {
                throw new InvalidOperationException();
            }

            public double VacuumLambda => Double.NaN;

            public double SampleRate => Double.NaN;

            public Task<double> TriggerAsync(ITrigger trigger, CancellationToken token)
            {
                throw new InvalidOperationException();
            }


            #region RawDevice
#pragma warning disable 067

            /// <summary>
            /// Subscribers can attach, but this event is never raised.
            /// </summary>
            public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = (a, b) => { };

#pragma warning restore 067

            public string Manufacturer => string.Empty;

            public string Model => string.Empty;

            public Version DeviceRelease => null;

            public Version FirmwareVersion => null;

            public Version PcbVersion => null;

            public Version FpgaVersion => null;

            public DateTime CalibrationDate => new DateTime();

            public string CalibrationOrg => string.Empty;

            public string CertificateNumber => string.Empty;
            #endregion
        }

        private async Task ConnectFirstDeviceAsync()
        {
            try
            {
                var proxy = await m_connector.ConnectAsync().ConfigureAwaitWithDefault();
                // No serial comparison is made, so a new XLDevice is built for every successful
                // connection.
                var xl80 = new XLDevice(proxy, m_devicePathEnumerator);
                Interlocked.Exchange(ref m_device, xl80);

                m_device.ConnectionStatusChanged += m_device_ConnectionStatusChanged;
            }
            catch (System.IO.IOException)
            {
                m_device = XL80Faulty;
            }

            // Raised after both success and an IOException, so subscribers should re-read Current.
            CurrentChanged(this, EventArgs.Empty);
        }

        private void m_device_ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            if (e.ConnectionStatus == ConnectionStatus.Detached)
            {
                // Unsubscribing first keeps the old device from calling this handler after it is
                // replaced.
                m_device.ConnectionStatusChanged -= m_device_ConnectionStatusChanged;
                var rawXlDevice = m_device as IDisposable;
                // Current becomes the Detached placeholder before CurrentChanged fires, so
                // subscribers see Detached status rather than the device about to be disposed.
                Interlocked.Exchange(ref m_device, XL80Detached);
                CurrentChanged(this, EventArgs.Empty);

                // Defer the disposal to let other clients know the device is detached.
                if (rawXlDevice != null)
                {
                    rawXlDevice.Dispose();
                }
                // Starts the next attempt without waiting; each successful attempt subscribes the
                // new device again.
                ConnectFirstDeviceAsync().ConfigureAwaitWithDefault();
            }
        }

        #region IDisposable Support
        private bool disposedValue = false;

        /// <summary>
        /// Only the first call does anything. It unsubscribes from the current device and disposes
        /// it if it is IDisposable; DefaultXL is not, so a placeholder is left as is.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Actual device.
                    m_device.ConnectionStatusChanged -= m_device_ConnectionStatusChanged;
                    (m_device as IDisposable)?.Dispose();
                }
                disposedValue = true;
            }
        }

        /// <summary>
        /// GC.SuppressFinalize follows the standard dispose pattern, so the object is not queued
        /// for finalization after an explicit Dispose.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
