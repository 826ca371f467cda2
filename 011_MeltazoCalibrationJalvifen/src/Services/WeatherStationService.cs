/*
 * Keeps one current XC weather-station device and tells subscribers through CurrentChanged when it
 * is replaced or changes state. Until a connection succeeds, Current is a placeholder that reports
 * Unknown status, and the constructor starts the connection attempt without waiting for it. A
 * successful connection subscribes to the device's status changes. A Detached status unsubscribes,
 * raises CurrentChanged, disposes the device and starts a new attempt, so the service keeps
 * reconnecting across unplug and replug. An IOException while connecting leaves a placeholder with
 * Faulty status.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Sensors;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class WeatherStationService : IDeviceService<IXCDevice>, IDisposable
    {
        /// <summary>
        /// Shared placeholders returned by Current when no real device is in use, one instance per
        /// status.
        /// </summary>
        private static readonly IXCDevice XC80Faulty = new DefaultXC80(ConnectionStatus.Faulty);
        private static readonly IXCDevice XC80NotAvailable = new DefaultXC80(ConnectionStatus.Unknown);

        private class DefaultXC80 : IXCDevice
        {
            public DefaultXC80(ConnectionStatus status)
            {
                ConnectionStatus = status;
            }

            public string SerialNumber => string.Empty;

            public string Manufacturer => string.Empty;

            public string Model => string.Empty;

            public Version DeviceRelease => null;

            public Version FirmwareVersion => null;

            public Version PcbVersion => null;

            public Version FpgaVersion => null;

            public DateTime CalibrationDate => new DateTime();

            public string CalibrationOrg => string.Empty;

            public string CertificateNumber => string.Empty;

            public ConnectionStatus ConnectionStatus
            {
                get;
                private set;
            }

            public SensorReading AirTemperature => new SensorReading(Double.NaN, SensorStatus.Faulty);

            public SensorReading AirPressure => new SensorReading(Double.NaN, SensorStatus.Faulty);

            public SensorReading AirHumidity => new SensorReading(Double.NaN, SensorStatus.Faulty);
            public SensorReading MaterialTemperature1 => new SensorReading(Double.NaN, SensorStatus.Faulty);

            public SensorReading MaterialTemperature2 => new SensorReading(Double.NaN, SensorStatus.Faulty);

            public SensorReading MaterialTemperature3 => new SensorReading(Double.NaN, SensorStatus.Faulty);

            public SensorReading PartialPressureOfWaterVapor => new SensorReading(Double.NaN, SensorStatus.Faulty);

            public SensorDeviceInfo AirTemperatureDeviceInfo => null;

            public SensorDeviceInfo AirPressureDeviceInfo => null;

            public SensorDeviceInfo MaterialTemperature1DeviceInfo => null;

            public SensorDeviceInfo MaterialTemperature2DeviceInfo => null;

            public SensorDeviceInfo MaterialTemperature3DeviceInfo => null;

            public SensorDeviceInfo AirHumidityDeviceInfo => null;

            /// <summary>
            /// Does nothing; reconnecting a placeholder has no effect.
            /// </summary>
            public void ReconnectDevice(IXCProxy proxy)
            {
            }

#pragma warning disable 067
            /// <summary>
            /// Empty delegates let subscribers attach; these events are never raised.
            /// </summary>
            public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = (a, b) => { };
            public event EventHandler<SensorUpdatedEventArgs> SensorUpdated = (a, b) => { };
#pragma warning restore 067
        }

        private IXCConnector m_connector;
        private IXCDevice m_device;
        private XCDevicePathEnumerator m_devicePathEnumerator;

        public WeatherStationService(IXCConnector connector, XCDevicePathEnumerator devicePathEnumerator)
        {
            Guard.ArgumentNotNull(connector, nameof(connector));
            Guard.ArgumentNotNull(devicePathEnumerator, nameof(devicePathEnumerator));

            m_device = XC80NotAvailable;
            m_connector = connector;
            m_devicePathEnumerator = devicePathEnumerator;
            // The returned task is discarded, so the constructor returns while Current is still
            // the Unknown placeholder; only an IOException is handled inside the attempt.
            ConnectFirstDeviceAsync().ConfigureAwaitWithDefault();
        }

        private async Task ConnectFirstDeviceAsync()
        {
            try
            {
                var proxy = await m_connector.ConnectAsync().ConfigureAwaitWithDefault();
                // A proxy that reports the current device's serial number is handed to that
                // existing device object instead of building a new one. The detach handler leaves
                // the detached device as Current, so replugging the same unit takes this branch.
                if (proxy.ReadSerialNumber() == m_device.SerialNumber)
                {
                    m_device.ReconnectDevice(proxy);
                }
                else
                {
                    // Initialize runs before the exchange, so Current never exposes an XCDevice
                    // that has not been initialized.
                    var xc80 = new XCDevice(proxy, m_devicePathEnumerator);
                    xc80.Initialize();
                    Interlocked.Exchange(ref m_device, xc80);
                }

                // Subscribed in both branches, and the detach handler removes it again, so each
                // connection attaches it once.
                m_device.ConnectionStatusChanged += m_device_ConnectionStatusChanged;
            }
            catch (System.IO.IOException)
            {
                m_device = XC80Faulty;
            }

            // Raised after success and after an IOException alike, so subscribers should re-read
            // Current.
            CurrentChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Only Detached is acted on. Current is not replaced before CurrentChanged here, so
        /// subscribers reading it see the detached device itself.
        /// </summary>
        private void m_device_ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            if (e.ConnectionStatus == ConnectionStatus.Detached)
            {
                m_device.ConnectionStatusChanged -= m_device_ConnectionStatusChanged;
                var rawXcDevice = m_device as IDisposable;

                CurrentChanged(this, EventArgs.Empty);

                // Defer the disposal to let other clients know the device is detached.
                if (rawXcDevice != null)
                {
                    rawXcDevice.Dispose();
                }

                // Starts the next connection attempt without waiting; the handler returns before
                // the attempt finishes.
                ConnectFirstDeviceAsync().ConfigureAwaitWithDefault();
            }
        }

        public IXCDevice Current
        {
            get
            {
                return m_device;
            }
        }

        #region IDisposable Support
        private bool disposedValue = false;

        /// <summary>
        /// Only the first call does anything. It unsubscribes from whatever Current holds and
        /// disposes it if it is IDisposable; DefaultXC80 is not, so a placeholder is left as is.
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

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        /// <summary>
        /// Initialised with an empty delegate so it can be raised with no subscribers.
        /// </summary>
        public event EventHandler CurrentChanged = (a, b) => { };
    }
}
