using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.IO;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// Creates a thread safe proxy for XM60 object access
    /// </summary>
    public class XM60ThreadSafeProxy : IXM60Proxy, IDisposable
    {
        /// <summary>
        /// Inner proxy; every device call is marshalled onto the reactor's synchronization context.
        /// </summary>
        readonly IXM60Proxy m_proxy;
        /// <summary>
        /// Context of the reactor's event loop thread, on which all device access runs.
        /// </summary>
        readonly System.Threading.SynchronizationContext m_context;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60ThreadSafeProxy"/> class.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        public XM60ThreadSafeProxy(IXM60Proxy proxy)
            : this(proxy, ReactorSingleton.Instance)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60ThreadSafeProxy"/> class.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        /// <param name="reactor">The reactor.</param>
        /// <exception cref="System.ArgumentNullException">proxy - proxy cannot be null</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public XM60ThreadSafeProxy(IXM60Proxy proxy, IReactor reactor)
        {
            Guard.ArgumentNotNull(proxy, "proxy");
            Guard.ArgumentNotNull(reactor, "reactor");

            m_proxy = proxy;
            // The event loop is started before its context is captured, so that Send and Post have
            // a running loop to deliver to.
            reactor.RunEventLoop();
            m_context = reactor.SynchronizationContext;
        }

        #endregion

        #region Proxy Functions

        /// <summary>
        /// Retrieves the sample rate the device operates at.
        /// </summary>
        public double SampleRate { get { return m_proxy.SampleRate; } }

        /// <summary>
        /// Gets the path of the device.
        /// </summary>
        /// <value>
        /// The path of the device.
        /// </value>
        public string Path { get { return m_proxy.Path; } }

        /// <summary>
        /// Gets the device protocol.
        /// </summary>
        /// <value>
        /// The device protocol.
        /// </value>
        public int DeviceProtocol 
        {
            get
            {
                // Unlike the other members this runs on the caller's thread, guarded only by a
                // lock on the inner proxy.
                lock(m_proxy)
                {
                    return m_proxy.DeviceProtocol;
                }
            }
        }

        /// <summary>
        /// Opens the device by initializing the USB interface with default pipes, if it is not already open.
        /// </summary>
        public void Initialize()
        {
            // Send blocks until the device has been opened on the reactor thread, and exceptions
            // from it reach the caller.
            m_context.Send( x =>
                {
                    m_proxy.Initialize();
                }
                , null);
        }
        
        /// <summary>
        /// Closes the device by disposing a USB interface initialized with default pipes, if it is not already closed.
        /// </summary>
        public void Close()
        {
            // Send blocks until the device has been closed on the reactor thread, and exceptions
            // from it reach the caller.
            m_context.Send(x =>
                {
                    m_proxy.Close();
                }
                , null);
        }

        /// <summary>
        /// Sets the device to launch mode and starts streaming.
        /// </summary>
        public Task StartLaunchStreamAsync(CancellationToken token)
        {
            // The Task is created on the reactor thread but returned to the caller to await; only
            // starting the operation is marshalled.
            Task task = null;
            this.m_context.Send(x => 
                {
                    task = this.m_proxy.StartLaunchStreamAsync(token);
                }, null);
            
            return task;
        }

        /// <summary>
        /// Reads a single packet of the device stream.
        /// </summary>
        /// <returns></returns>
        public Task<int> ReadLaunchStreamAsync(LaunchPacket[] buffer, int offset, int count)
        {
            // The buffer is filled later by the returned task, so the caller must not touch it
            // until the task completes.
            Task<int> t = null;

            this.m_context.Send(x =>
                {
                    t = this.m_proxy.ReadLaunchStreamAsync(buffer, offset, count);
                }, null);

            return t;
        }

        /// <summary>
        /// Starts the receiver stream asynchronous.
        /// </summary>
        /// <param name="token">The token.</param>
        /// <returns>The Task that represents the asynchronous operation.</returns>
        public Task StartReceiverStreamAsync(CancellationToken token)
        {
            Task t = null;

            this.m_context.Send(x =>
                {
                    t = this.m_proxy.StartReceiverStreamAsync(token);
                }, null);

            return t;
        }

        /// <summary>
        /// Starts the receiver streaming asynchronous.
        /// </summary>
        /// <param name="laser1Sampled">if set to <c>true</c> [laser1 sampled].</param>
        /// <param name="laser2Sampled">if set to <c>true</c> [laser2 sampled].</param>
        /// <param name="blankingPulseSampled">if set to <c>true</c> [blanking pulse sampled].</param>
        /// <param name="token">The token.</param>
        /// <returns>
        /// The Task that represents the asynchronous operation.
        /// </returns>
        public Task StartReceiverStreamingAsync(bool laser1Sampled, bool laser2Sampled, bool blankingPulseSampled, CancellationToken token)
        {
            Task t = null;

            this.m_context.Send(x =>
                {
                    t = this.m_proxy.StartReceiverStreamingAsync(laser1Sampled, laser2Sampled, blankingPulseSampled, token);
                }, null);

            return t;
        }

        /// <summary>
        /// Reads the receiver stream asynchronous.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="offset">The offset.</param>
        /// <param name="count">The count.</param>
        /// <returns>
        /// The Task that represents the asynchronous operation.
        /// </returns>
        public Task<int> ReadReceiverStreamAsync(ReceiverPacket[] buffer, int offset, int count)
        {
            Task<int> t = null;

            this.m_context.Send(x =>
                {
                    t = this.m_proxy.ReadReceiverStreamAsync(buffer, offset, count);
                }, null);

            return t;
        }

        /// <summary>
        /// Reads the receiver bluetooth address.
        /// </summary>
        /// <returns>The address.</returns>
        public string ReadReceiverBluetoothAddress()
        {
            // Send blocks until the lambda has run, so the value read on the reactor thread is set
            // before it is returned.
            string val = string.Empty;
            this.m_context.Send(x =>
                {
                    val = this.m_proxy.ReadReceiverBluetoothAddress();
                }, null);
            return val;
        }

        /// <summary>
        /// Reads the receiver serial number.
        /// </summary>
        /// <returns>The serial number</returns>
        public string ReadReceiverSerialNumber()
        {
            string val = string.Empty;
            this.m_context.Send(x =>
            {
                val = this.m_proxy.ReadReceiverSerialNumber();
            }, null);
            return val;
        }

        /// <summary>
        /// Reads the wavelengths.
        /// </summary>
        /// <returns>Wavelengths</returns>
        public System.Collections.Generic.IReadOnlyList<double> ReadWavelengths()
        {
            System.Collections.Generic.IReadOnlyList<double> val = null;

            this.m_context.Send(x =>
            {
                val = this.m_proxy.ReadWavelengths();
            }, null);

            return val;
        }

        /// <summary>
        /// Clears the error bits.
        /// </summary>
        public void ClearErrors()
        {
            this.m_context.Send(x =>
                {
                    m_proxy.ClearErrors();
                }, null);
        }

        /// <summary>
        /// Synchronize the launch and receiver packets
        /// </summary>
        public void Synchronize()
        {
            this.m_context.Send(x =>
                {
                    m_proxy.Synchronize();
                }, null);
        }

        /// <summary>
        /// Sets the servo level.
        /// </summary>
        /// <param name="value">The value (1-16).</param>
        public void SetServoLevel(int value)
        {
            this.m_context.Send(x =>
                {
                    m_proxy.SetServoLevel(value);
                }, null);
        }

        /// <summary>
        /// Sets the servo step.
        /// </summary>
        /// <param name="value">The value (1-16).</param>
        public void SetServoStep(int value)
        {
            this.m_context.Send(x =>
                {
                    m_proxy.SetServoStep(value);
                }, null);
        }

        /// <summary>
        /// Sets the diode mode.
        /// </summary>
        /// <param name="diode">The diode.</param>
        /// <param name="modulation">The modulation.</param>
        /// <param name="disableBlankingPulse">if set to <c>true</c> [disable blanking pulse].</param>
        public void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse)
        {
            this.m_context.Send(x =>
                {
                    m_proxy.SetDiodeMode(diode, modulation, disableBlankingPulse);
                }, null);
        }

        /// <summary>
        /// Sets the diode mode.
        /// </summary>
        /// <param name="diode">The diode.</param>
        /// <param name="modulation">The modulation.</param>
        /// <param name="disableBlankingPulse">if set to <c>true</c> [disable blanking pulse].</param>
        /// <param name="swapDiode">if set to <c>true</c> [swap diode].</param>
        /// <param name="enableRollSimulator">if set to <c>true</c> [enable roll simulator].</param>
        /// <param name="disableTracker">if set to <c>true</c> [disable tracker].</param>
        public void SetDiodeMode(DiodeSelection diode,
                                        ModulationSelection modulation,
                                        bool disableBlankingPulse,
                                        bool swapDiode,
                                        bool enableRollSimulator,
                                        bool disableTracker)
        {
            this.m_context.Send(x =>
                {
                    m_proxy.SetDiodeMode(diode, modulation, disableBlankingPulse, swapDiode, enableRollSimulator, disableTracker);
                }, null);
        }

        /// <summary>
        /// Reads the diode servo levels.
        /// </summary>
        /// <returns>
        /// The diode servo levels
        /// </returns>
        public DiodeServoParameters ReadServoLevels()
        {
            DiodeServoParameters v = null;
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadServoLevels();
                }, null);
            return v;
        }

        /// <summary>
        /// Sets the gain a.
        /// </summary>
        /// <param name="gain">The gain.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">gain</exception>
        public void SetGainA(int gain)
        {
            // Gains must fit an unsigned 16-bit value, 0 to 65535; out of range values are
            // rejected before any device call.
            if (gain < ushort.MinValue || gain > ushort.MaxValue)
            {
                throw new ArgumentOutOfRangeException(nameof(gain));
            }

            this.m_context.Send(x =>
                {
                    m_proxy.SetGainA(gain);
                }, null);

        }

        /// <summary>
        /// Sets the gain b.
        /// </summary>
        /// <param name="gain">The gain.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">gain</exception>
        public void SetGainB(int gain)
        {
            // Same 0 to 65535 range check as SetGainA.
            if (gain < ushort.MinValue || gain > ushort.MaxValue)
            {
                throw new ArgumentOutOfRangeException(nameof(gain));
            }

            this.m_context.Send(x =>
                {
                    m_proxy.SetGainB(gain);
                }, null);
        }

        /// <summary>
        /// Read values from device.
        /// </summary>
        public XM60Gains ReadGains()
        {
            XM60Gains v = null;
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadGains();
                }, null);
            return v;
        }

        /// <summary>
        /// Reads the device configuration.
        /// </summary>
        /// <returns>
        /// The device configuration
        /// </returns>
        public XM60Configuration ReadDeviceConfiguration()
        {
            XM60Configuration par = null;
            this.m_context.Send(x =>
                {
                    par = this.m_proxy.ReadDeviceConfiguration();
                }, null);

            return par;
        }

        /// <summary>
        /// Resets the elapsed time and event counter.
        /// </summary>
        public void ResetCounters()
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.ResetCounters();
                }, null);
        }

        /// <summary>
        /// Reads the last error.
        /// </summary>
        /// <returns></returns>
        public XM60ErrorInfo ReadLastError()
        {
            XM60ErrorInfo e = null;
            this.m_context.Send(x =>
                {
                    e = this.m_proxy.ReadLastError();
                }, null);
            return e;
        }

        /// <summary>
        /// Enables the trigger out.
        /// </summary>
        public void EnableTriggerOut()
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.EnableTriggerOut();
                }, null);
        }

        /// <summary>
        /// Disables the trigger out.
        /// </summary>
        public void DisableTriggerOut()
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.DisableTriggerOut();
                }, null);
        }

        /// <summary>
        /// Reads the decimation factor.
        /// </summary>
        /// <returns>
        /// The decimation factor
        /// </returns>
        public InterferometerFilterConfiguration ReadFilterConfiguration()
        {
            InterferometerFilterConfiguration f = null;
            this.m_context.Send(x =>
                {
                    f = this.m_proxy.ReadFilterConfiguration();
                }, null);
             // The value holds the whole filter configuration, not only the decimation factor.
             return f;
        }

        /// <summary>
        /// Sets the filter configuration.
        /// </summary>
        /// <param name="factor">The factor.</param>
        /// <param name="tap">The tap.</param>
        public void SetFilterConfiguration(DecimationFactor factor, ExponentialFilterTap tap)
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.SetFilterConfiguration(factor, tap);
                }, null);
        }

        /// <summary>
        /// Reads the manufacturer.
        /// </summary>
        /// <returns>
        /// Name of the manufacturer
        /// </returns>
        public string ReadManufacturer()
        {
            string v = string.Empty;
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadManufacturer();
                }, null);
            return v;
        }

        /// <summary>
        /// Reads the product.
        /// </summary>
        /// <returns>
        /// The device product name
        /// </returns>
        public string ReadProduct()
        {
            string v = string.Empty;
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadProduct();
                }, null);
            return v;
        }

        /// <summary>
        /// Reads the serial number.
        /// </summary>
        /// <returns>
        /// The device serial number
        /// </returns>
        public string ReadSerialNumber()
        {
            string v = string.Empty;
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadSerialNumber();
                }, null);
            return v;
        }

        /// <summary>
        /// Reads the date the device was calibrated.
        /// </summary>
        /// <returns>
        /// The date the device was calibrated
        /// </returns>
        public DateTime ReadCalibrationDate()
        {
            // Stays default if the inner call throws; Send passes the exception on, so the caller
            // never sees this default.
            DateTime v = new DateTime();
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadCalibrationDate();
                }, null);
            return v;
        }

        /// <summary>
        /// Reads the name of the organization that calibrated the device.
        /// </summary>
        /// <returns>
        /// The calibration organization
        /// </returns>
        public string ReadCalibrationOrganization()
        {
            string v = string.Empty;
            this.m_context.Send(x =>
                {
                    v = this.m_proxy.ReadCalibrationOrganization();
                }, null);
            return v;
        }

        /// <summary>
        /// Reads the certificate number.
        /// </summary>
        /// <returns>
        /// The calibration certificate number
        /// </returns>
        public string ReadCertificateNumber()
        {
            string val = string.Empty;
            this.m_context.Send(x =>
            {
                val = this.m_proxy.ReadCertificateNumber();
            }, null);
            return val;
        }

        /// <summary>
        /// Reads the device release version.
        /// </summary>
        /// <returns>
        /// The release version
        /// </returns>
        public Version ReadDeviceRelease()
        {
            Version val = null;
            this.m_context.Send(x =>
                {
                    val = this.m_proxy.ReadDeviceRelease();
                }, null);
            return val;
        }

        /// <summary>
        /// Read versions for the miscellaneous hardware devices.
        /// </summary>
        /// <returns>
        /// The hardware version info
        /// </returns>
        public VersionInfoDictionary ReadVersionInfo()
        {
            VersionInfoDictionary val = null;
            this.m_context.Send(x =>
                {
                    val = this.m_proxy.ReadVersionInfo();
                }, null);
            return val;
        }

        /// <summary>
        /// Reads the receiver device versions.
        /// </summary>
        /// <returns>
        /// The versions for the miscellaneous hardware devices
        /// </returns>
        public VersionInfoDictionary ReadReceiverVersionInfo()
        {
            VersionInfoDictionary val = null;
            this.m_context.Send(x =>
                {
                    val = this.m_proxy.ReadReceiverVersionInfo();
                }, null);
            return val;
        }

        /// <summary>
        /// Reads the elapsed time since last counter reset.
        /// </summary>
        /// <returns>
        /// The elapsed time since last counter reset
        /// </returns>
        public TimeSpan ReadElapsedTime()
        {
            TimeSpan val = new TimeSpan();
            this.m_context.Send(x =>
            {
                val = this.m_proxy.ReadElapsedTime();
            }, null);
            return val;
        }

        /// <summary>
        /// Reads the event count since last counter reset.
        /// </summary>
        /// <returns>
        /// The event count since last counter reset
        /// </returns>
        public int ReadEventCount()
        {
            int val = 0;
            this.m_context.Send(x =>
                {
                    val = this.m_proxy.ReadEventCount();
                }, null);
            return val;
        }

        /// <summary>
        /// Reads the receiver features.
        /// </summary>
        /// <returns>The features.</returns>
        public ReceiverFeatures ReadReceiverFeatures()
        {
            ReceiverFeatures val = null;
            this.m_context.Send(x =>
                {
                    val = this.m_proxy.ReadReceiverFeatures();
                }, null);
            return val;
        }

        /// <summary>
        /// Sets the receiver features.
        /// </summary>
        /// <param name="features">The features.</param>
        public void SetReceiverFeatures(ReceiverFeatures features)
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.SetReceiverFeatures(features);
                }, null);
        }

        /// <summary>
        /// Powers off the receiver.
        /// </summary>
        public void PowerOffReceiver()
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.PowerOffReceiver();
                }, null);
        }

        /// <summary>
        /// Powers the on receiver.
        /// </summary>
        public void PowerOnReceiver()
        {
            this.m_context.Send(x =>
                {
                    this.m_proxy.PowerOnReceiver();
                }, null);
        }
        #endregion

        #region IDisposable Support
        /// <summary>
        /// Makes Dispose idempotent; the inner proxy is disposed at most once.
        /// </summary>
        private bool disposedValue = false; // To detect redundant calls

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    // The inner proxy is disposed only when it implements IDisposable; the reactor
                    // is not stopped here.
                    IDisposable dispose = m_proxy as IDisposable;
                    if (dispose != null)
                    {
                        dispose.Dispose();
                    }
                }

                disposedValue = true;
            }
        }

        /// <summary>
        /// Releases all resources used by this instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // No finalizer is declared here, so this only matters to derived classes that add one.
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
