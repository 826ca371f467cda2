/*
 * Holds the single XM60 device exposed through Current and replaces it as the hardware comes and
 * goes. The constructor starts a background connect loop. Until that loop finishes, Current is an
 * inert NotAvailable default. When it finishes, Current becomes a real XM60Device, or a FaultyXM60
 * if construction or Initialize throws. The service listens to the current device's status and
 * fatal-error events. A fatal error swaps in a FaultyXM60 that watches the path enumerator. A
 * Detached status swaps in the Detached default and starts connecting again. Every swap raises
 * CurrentChanged so listeners re-read Current.
 */
using Meltazo.Calibration.Devices.Infrastructure;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Devices.XM.RollTuning;
using Meltazo.Calibration.Jalvifen.Services;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Net.DeviceIO;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60Service : IDeviceService<IXM60Device>, IDisposable
    {
        /// <summary>
        /// Number of ConnectAsync calls one connect loop makes before it stops retrying and carries
        /// on with a null proxy.
        /// </summary>
        private const int ConnectionAttemptLimit = 5;

        /// <summary>
        /// Starts with an empty handler, so the Invoke calls below need no null check even when
        /// nobody has subscribed.
        /// </summary>
        public event EventHandler CurrentChanged = (a, b) => { };

        public XM60Service(IXM60Connector connector, XM60DevicePathEnumerator devicePathEnumerator, IPerformSelfTuning performSelfTuning, IDelay delay)
        {
            Guard.ArgumentNotNull(connector, "connector");
            Guard.ArgumentNotNull(devicePathEnumerator, "devicePathEnumerator");
            Guard.ArgumentNotNull(performSelfTuning, "performSelfTuning");
            Guard.ArgumentNotNull(devicePathEnumerator, "devicePathEnumerator");
            Guard.ArgumentNotNull(delay, "delay");

            // Current is never null: it holds the shared NotAvailable default from construction
            // until the connect loop replaces it.
            m_device = XM60NotAvailable;
            m_connector = connector;
            m_performSelfTuning = performSelfTuning;
            m_devicePathEnumerator = devicePathEnumerator;
            m_delay = delay;

            // The task is not awaited, so the constructor returns before any connection attempt
            // completes; the result arrives later through CurrentChanged.
            ConnectFirstDeviceAsync().ConfigureAwaitWithDefault();
        }

        private async Task ConnectFirstDeviceAsync()
        {
            int retryAttempts = 0;
            IXM60Proxy proxy = null;

            // Example: three null results then a proxy makes four ConnectAsync calls and three
            // waits of 500 through m_delay. Five null results end the loop with proxy still null
            // after five waits.
            while (proxy == null && retryAttempts < ConnectionAttemptLimit)
            {
                proxy = await m_connector.ConnectAsync().ConfigureAwaitWithDefault();
                if (proxy == null)
                {
                    ++retryAttempts;
                    await m_delay.Delay(500);
                }
            }

            try
            {
                // Also reached when every attempt failed and proxy is null; whatever the
                // constructor or Initialize throws lands in the catch below.
                var device = new XM60Device(proxy,m_devicePathEnumerator,m_performSelfTuning);
                device.Initialize();
                Interlocked.Exchange(ref m_device, device);
            }
            catch (Exception)
            {
                // proxy?.Path is null when no proxy was obtained, so this FaultyXM60 can then only
                // match a detach event whose DeviceName is null.
                m_device = new FaultyXM60(ConnectionStatus.Error, m_devicePathEnumerator, proxy?.Path);
            }

            // Wires whichever device was chosen, real or faulty, so a Detached status restarts the
            // connect loop and a fatal error swaps in a FaultyXM60.
            m_device.ConnectionStatusChanged += m_device_ConnectionStatusChanged;
            m_device.FatalErrorOccurred += XM60_FatalErrorOccurred;

            CurrentChanged.Invoke(this, EventArgs.Empty);
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        void XM60_FatalErrorOccurred(object sender, XM60FatalErrorEventArgs e)
        {
            // Keeps the failing device's path so that, when the enumerator later reports that path
            // detached, the FaultyXM60 raises Detached and the service reconnects. The failing
            // device itself is disposed by ChangeDevice.
            ChangeDevice(new FaultyXM60(ConnectionStatus.Error, m_devicePathEnumerator, e.Path));
        }

        void m_device_ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            // Only Detached is acted on; other statuses leave Current unchanged. The device
            // raising this event is disposed by ChangeDevice from inside its own event call,
            // before the new connect loop starts.
            if (e.ConnectionStatus == ConnectionStatus.Detached)
            {
                ChangeDevice(XM60Detached);
                ConnectFirstDeviceAsync().ConfigureAwaitWithDefault();
            }
        }

        private void ChangeDevice(IXM60Device device)
        {
            // Unhooks the outgoing device first, so any event it raises during its own Dispose no
            // longer reaches this service.
            m_device.ConnectionStatusChanged -= m_device_ConnectionStatusChanged;
            m_device.FatalErrorOccurred -= XM60_FatalErrorOccurred;

            var disposable = m_device as IDisposable;
            m_device = device;

            m_device.ConnectionStatusChanged += m_device_ConnectionStatusChanged;
            m_device.FatalErrorOccurred += XM60_FatalErrorOccurred;

            // Raised before the old device is disposed, so handlers already see the new Current
            // while the previous object still exists.
            CurrentChanged.Invoke(this, EventArgs.Empty);

            // The shared defaults do not implement IDisposable and are skipped here; a FaultyXM60
            // or any disposable device is torn down.
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }

        public IXM60Device Current
        {
            get { return m_device; }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The flag makes repeated calls no-ops. Only the device held at that moment is disposed,
        /// and a shared default is left alone.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;

                if (disposing)
                {
                    var disposable = m_device as IDisposable;
                    if (disposable != null)
                    {
                        disposable.Dispose();
                    }
                }
            }
        }

        private IXM60Connector m_connector;
        private XM60DevicePathEnumerator m_devicePathEnumerator;
        private IXM60Device m_device;
        private IPerformSelfTuning m_performSelfTuning;
        private IDelay m_delay;
        private bool disposed;

        /// <summary>
        /// Static, so every XM60Service shares these two objects. XM60Default is not IDisposable,
        /// so neither ChangeDevice nor Dispose ever disposes them.
        /// </summary>
        private static readonly IXM60Device XM60Detached = new XM60Default(ConnectionStatus.Detached);
        private static readonly IXM60Device XM60NotAvailable = new XM60Default(ConnectionStatus.NotAvailable);

        /// <summary>
        /// An inert device in a given status that subscribes to the path enumerator and turns
        /// itself Detached when its own path goes away. That status change feeds the service's
        /// detach handler and so triggers a reconnect.
        /// </summary>
        private class FaultyXM60 : XM60Default, IDisposable
        {
            public FaultyXM60(ConnectionStatus status, XM60DevicePathEnumerator devicePathEnumerator, string path)
                : base(status)
            {
                m_devicePathEnumerator = devicePathEnumerator;
                m_devicePathEnumerator.DeviceDetached += DevicePathEnumerator_DeviceDetached;
                m_path = path;
            }

            private void DevicePathEnumerator_DeviceDetached(object sender, DeviceChangedEventArgs e)
            {
                // Compares names case-insensitively. With a null m_path only a null DeviceName
                // matches, since the comparer treats two nulls as equal.
                if (StringComparer.OrdinalIgnoreCase.Equals(e.DeviceName, m_path))
                    ConnectionStatus = ConnectionStatus.Detached;
            }

            /// <summary>
            /// Unsubscribing drops the enumerator's reference to this instance, so a disposed
            /// FaultyXM60 can no longer raise Detached.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                if (!disposedValue)
                {
                    if (disposing)
                    {
                        m_devicePathEnumerator.DeviceDetached -= DevicePathEnumerator_DeviceDetached;
                    }

                    disposedValue = true;
                }
            }

            public void Dispose()
            {
                Dispose(true);
            }

            private string m_path;
            private XM60DevicePathEnumerator m_devicePathEnumerator;
            private bool disposedValue = false;
        }

        /// <summary>
        /// A device with no hardware behind it. Measurements read NaN; levels, temperatures and
        /// LaunchStatus read zero; versions are empty. Every operation throws
        /// InvalidOperationException, so callers must check ConnectionStatus before acting.
        /// </summary>
        private class XM60Default : IXM60Device
        {
            protected ConnectionStatus m_connectionStatus;

            public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = (a, b) => { };

            public event EventHandler<XM60FatalErrorEventArgs> FatalErrorOccurred = (a, b) => { };

            public XM60Default(ConnectionStatus status)
            {
                m_connectionStatus = status;
            }

            public void Initialize()
            {
                throw new InvalidOperationException();
            }

            public ConnectionStatus ConnectionStatus
            {
                get
                {
                    return m_connectionStatus;
                }

                // Protected, so only FaultyXM60 can change the status, and each change raises
                // ConnectionStatusChanged even if the value is unchanged.
                protected set
                {
                    m_connectionStatus = value;
                    ConnectionStatusChanged.Invoke(this, new ConnectionStatusChangedEventArgs(m_connectionStatus));
                }
            }

            [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
            public string SerialNumber { get; private set; }

            public Task PerformRollTuning(CancellationToken token)
            {
                throw new InvalidOperationException();
            }

            public Devices.XM.LaunchStatus LaunchStatus
            {
                get { return 0; }
            }

            public int SignalStrength
            {
                get { return 0; }
            }

            public double Distance
            {
                get { return double.NaN; }
            }

            public double Yaw
            {
                get { return double.NaN; }
            }

            public double Pitch
            {
                get { return double.NaN; }
            }

            public ReceiverStatus ReceiverStatus
            {
                get { return ReceiverStatus.NotAvailable; }
            }

            public double StraightnessX
            {
                get { return double.NaN; }
            }

            public double StraightnessY
            {
                get { return double.NaN; }
            }

            public double Roll
            {
                get { return double.NaN; }
            }

            public double Intensity
            {
                get { return double.NaN; }
            }

            public double BatteryLevel
            {
                get { return 0.0; }
            }

            public double LaunchTemperature
            {
                get { return 0.0; }
            }

            public double ReceiverTemperature
            {
                get { return 0.0; }
            }

            public bool Aligned
            {
                get
                {
                    return false;
                }
            }

            public void RestoreDefaultRollTuningParameters()
            {
                throw new InvalidOperationException();
            }

            public bool IsSynchronized
            {
                get { return false; }
            }

            public void Datum()
            {
                throw new InvalidOperationException();
            }

            public bool IsRollTuning
            {
                get { return false; }
            }

            public Task MonitorAmbientLight(CancellationToken token)
            {
                throw new InvalidOperationException();
            }

            public double CalculateAmbientLightLevel()
            {
                return double.NaN;
            }

            public double SampleRate
            {
                get { return 109; }
            }

            public double MaterialExpansionFactor { get; set; }

            public XM60Lambdas Lambdas { get; set; }

            public System.Collections.Generic.IReadOnlyList<double> VacuumWavelengths
            {
                // Builds a new list of three zeros on every read, so callers never share one
                // instance.
                get { return new System.Collections.Generic.List<double> { 0.0, 0.0, 0.0 }.AsReadOnly(); }
            }

            public Action<XM60Frame> PostProcess { get; set; }

            public double AveragingPeriod { get; set; }

            public double RawStraightnessX
            {
                get { return double.NaN; }
            }

            public double RawStraightnessY
            {
                get { return double.NaN; }
            }

            public double RawRoll
            {
                get { return double.NaN; }
            }

            public Version FpgaVersion
            {
                // new Version() is 0.0; the other version properties below report the same.
                get { return new Version(); }
            }

            public Version PcbVersion
            {
                get { return new Version(); }
            }

            public Version FirmwareVersion
            {
                get { return new Version(); }
            }

            public Version ProcessorFpgaVersion
            {
                get { return new Version(); }
            }

            public Version DiodePcbVersion
            {
                get { return new Version(); }
            }

            public Version DiodeFpgaVersion
            {
                get { return new Version(); }
            }

            public Version DeviceRelease
            {
                get { return new Version(); }
            }

            public string CertificateNumber
            {
                get { return string.Empty; }
            }

            public DateTime CalibrationDate
            {
                // new DateTime() is DateTime.MinValue.
                get { return new DateTime(); }
            }

            public string CalibrationOrg
            {
                get { return string.Empty; }
            }

            public double AbsolutePitch => 0.0;

            public double AbsoluteYaw => 0.0;
        }
    }
}
