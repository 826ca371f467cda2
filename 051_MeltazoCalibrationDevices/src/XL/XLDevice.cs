/*
 * Wraps an opened IXLProxy as a laser measuring device. Static details are read through the proxy
 * on each access, except the serial number, which is cached. StartStreaming creates a parent
 * reading token and a linked streaming token, starts the proxy stream and launches the read loop.
 * The loop reads about a twentieth of a second of frames at a time and passes them to the packet
 * processor. The processor filters them and feeds the trigger detector through HandlePostFilter. A
 * laser error flag restarts only the stream. Faults become ConnectionStatus Error, and device
 * removal becomes Detached, each raised through ConnectionStatusChanged.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;

using Meltazo.Calibration.Devices.Serialization;
using Meltazo.Calibration.Devices.XL.Serialization;
using Meltazo.Calibration.Laser;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Devices.XL
{
    public class XLDevice : IXLDevice, IDisposable
    {
        #region Public Members

        /// <summary>
        /// Starting with an empty delegate lets the class raise the event without checking for
        /// null.
        /// </summary>
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged
                            = delegate { };

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
                        MessageId = "0")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods",
                        MessageId = "1")]
        public XLDevice(IXLProxy proxy, IXLDevicePathEnumerator devicePathEnumerator)
        {
            Guard.ArgumentNotNull(proxy, nameof(proxy));
            Guard.ArgumentNotNull(devicePathEnumerator, nameof(devicePathEnumerator));

            m_proxy = proxy;
            m_devicePathEnumerator = devicePathEnumerator;

            // The detach callback is keyed by the proxy's path and removed again in Dispose.
            m_devicePathEnumerator.RegisterDetachHandler(m_proxy.Path, HandleDeviceDetached);

            ConnectionStatus = ConnectionStatus.Connected;
            // NaN marks "no reading yet", and StopStreaming sets it back.
            LatestReading = Double.NaN;
            LaserErrorStatus = LaserErrorStatus.LaserReady;

            m_triggerDetector = new TriggerDetector();
        }
        /// <summary>
        /// The serial number is read once and cached; a null or empty result is read again on the
        /// next access.
        /// </summary>
        public string SerialNumber
        {
            get
            {
                if (String.IsNullOrEmpty(m_serialNumber))
                {
                    m_serialNumber = m_proxy.ReadSerialNumber();
                }
                return m_serialNumber;
            }
        }
        /// <summary>
        /// This and the other read-through properties below query the proxy on every access with no
        /// caching.
        /// </summary>
        public string Manufacturer => m_proxy.ReadManufacturer();

        /// <summary>
        /// Every "Meltazo" substring is removed and the result trimmed, so "Meltazo XL-80" becomes
        /// "XL-80".
        /// </summary>
        public string Model => m_proxy.ReadProduct().Replace("Meltazo", "").Trim();

        public Version DeviceRelease => m_proxy.ReadDeviceRelease();

        public Version FpgaVersion => m_proxy.ReadFpgaVersion();

        public Version PcbVersion => m_proxy.ReadPcbVersion();

        public Version FirmwareVersion => m_proxy.ReadFirmwareVersion();

        public DateTime CalibrationDate => m_proxy.ReadCalibrationDate();

        public string CalibrationOrg => m_proxy.ReadCalibrationOrganization();

        public string CertificateNumber => m_proxy.ReadCertificateNumber();

        public void ClearErrors()
        {
            m_proxy.ClearErrors();
        }

        public void StartStreaming(ChannelFilter filter)
        {
            Guard.ArgumentNotNull(filter, nameof(filter));

            // Cancelling the reading source also cancels the linked streaming source, which ends
            // everything. A restart cancels only the streaming source.
            m_readingCts = new CancellationTokenSource();
            m_streamingCts = CancellationTokenSource
                .CreateLinkedTokenSource(m_readingCts.Token);

            // The processor must exist before the read loop starts, because the loop calls it
            // after the first read.
            m_packetProcessor = new XL80PacketProcessor(filter, HandlePostFilter);

            m_streamingTask = m_proxy.StartStreaming(m_streamingCts.Token);

            // Set up error handlers
            m_streamingTask
                .ContinueWith(x => x.Exception.Handle(HandleException),
                    TaskContinuationOptions.OnlyOnFaulted);

            // The read loop is not awaited. The OnlyOnFaulted continuations route real faults to
            // HandleException, while cancellation does not report an error.
            ReadAndProcessStream()
                .ContinueWith(x => x.Exception.Handle(HandleException),
                    TaskContinuationOptions.OnlyOnFaulted);
        }

        public void StopStreaming()
        {
            // Wait returns false after one second without throwing, and LatestReading is reset
            // either way.
            InternalStopStreaming().Wait(1000); // Do not allow this to hang the app
            LatestReading = Double.NaN;
        }

        /// <summary>
        /// Accepts every exception; a fault in the stream or the read loop ends streaming, so it is
        /// reported as ConnectionStatus Error.
        /// </summary>
        private bool HandleException(Exception arg)
        {
            // The status is set before the event is raised, so handlers that read ConnectionStatus
            // see Error.
            ConnectionStatus = ConnectionStatus.Error;
            ConnectionStatusChanged(this, new ConnectionStatusChangedEventArgs(ConnectionStatus.Error));
            // Returning true marks every inner exception handled, so Handle does not rethrow from
            // the continuation.
            return true;
        }

        #endregion

        #region Private Members

        public ConnectionStatus ConnectionStatus { get; private set; }

        public LaserErrorStatus LaserErrorStatus { get; private set; }

        public int SignalStrength { get; private set; }

        public double LatestReading { get; private set; }

        public double VacuumLambda => m_proxy.ReadVacuumWavelength();

        public double SampleRate => m_proxy.SampleRate;

        /// <summary>
        /// Set up a trigger, which is detected on the read thread
        /// </summary>
        /// <param name="trigger">The trigger to be set up</param>
        /// <param name="token">The cancellation token</param>
        /// <returns>A task that completes when the trigger has been detected</returns>
        public Task<double> TriggerAsync(ITrigger trigger, CancellationToken token)
        {
            // The detector is fed from HandlePostFilter on the read loop, so the task completes
            // only while streaming runs.
            return m_triggerDetector.TriggerAsync(trigger, token);
        }

        private void HandlePostFilter(LaserFrame frame)
        {
            m_triggerDetector.Process(frame);
        }

        private async Task ReadAndProcessStream()
        {
            // Example: a sample rate of 1000 gives 50 frames per read.
            int bufferSize = (int)(m_proxy.SampleRate / 20); // Print rate is 20Hz
            var buffer = new XLFrame[bufferSize];

            // The token is captured once because InternalStopStreaming sets m_readingCts to null;
            // the captured token still sees the cancel.
            var readingToken = m_readingCts.Token;
            while (!readingToken.IsCancellationRequested)
            {
                var numLoaded = await m_proxy.ReadAsync(buffer, 0, buffer.Length)
                                             .ConfigureAwaitWithDefault();
                // A batch that arrives after a stop request is dropped instead of processed.
                if (readingToken.IsCancellationRequested)
                {
                    break;
                }
                m_packetProcessor.Process(buffer, 0, numLoaded);

                // These properties copy the processor's state after every batch, so they lag by at
                // most one read.
                LaserErrorStatus = m_packetProcessor.LaserErrorStatus;
                SignalStrength = m_packetProcessor.SignalStrength;
                LatestReading = m_packetProcessor.LatestReading;

                if (LaserErrorStatus.HasFlag(LaserErrorStatus.Error))
                {
                    // The restart replaces only the stream, and the loop goes on with the same
                    // buffer and reading token.
                    await InternalRestartStreaming().ConfigureAwaitWithDefault();
                }
            }
        }

        [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "e")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private async Task InternalRestartStreaming()
        {
            // A fresh linked source is installed before the old one is cancelled, so the new
            // stream starts with a token that is not cancelled.
            var cts = Interlocked.Exchange(
                ref m_streamingCts,
                CancellationTokenSource.CreateLinkedTokenSource(m_readingCts.Token));

            if (cts == null)
            {
                return;
            }

            if (!cts.IsCancellationRequested)
            {
                cts.Cancel();
            }

            try
            {
                // A cancelled stream is expected here and disposed. Any other exception propagates
                // into the read loop, which faults and reports Error.
                await m_streamingTask.ConfigureAwaitWithDefault();
            }
            catch (OperationCanceledException)
            {
                m_streamingTask.Dispose();
            }
            // The new stream uses the token that was just swapped in, and the next restart will
            // cancel it.
            m_streamingTask = m_proxy.StartStreaming(m_streamingCts.Token);
        }

        [SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId = "e")]
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private async Task InternalStopStreaming()
        {
            // Swapping in null makes the stop run once; later calls, and calls made before
            // StartStreaming, return at once.
            var cts = Interlocked.Exchange(ref m_readingCts, null);

            if (cts == null)
            {
                return;
            }

            if (!cts.IsCancellationRequested)
            {
                // Cancelling the parent also cancels the linked streaming token, which ends both
                // the stream and the read loop.
                cts.Cancel();
            }

            try
            {
                await m_streamingTask.ConfigureAwaitWithDefault();
            }
            catch (OperationCanceledException)
            {
                // Swallow cancelled exception checked on read
            }
            catch (Exception)
            {
                // A stream fault has already been reported through HandleException.
            }
            finally
            {
                // After a stop m_streamingTask is null, and StartStreaming assigns a new one.
                m_streamingTask.Dispose();
                m_streamingTask = null;
                cts.Dispose();
            }
        }

        private void HandleDeviceDetached()
        {
            ConnectionStatus = ConnectionStatus.Detached;
            // The trigger detector is told about the removal before listeners receive the Detached
            // event.
            m_triggerDetector.NotifyDetached();

            ConnectionStatusChanged(this,
                                        new ConnectionStatusChangedEventArgs(
                                            ConnectionStatus.Detached));
        }

        #endregion

        #region IDisposable Members

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        [SuppressMessage("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", MessageId = "m_readingCts")]
        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls do nothing.
            if (disposed)
            {
                return;
            }

            disposed = true;

            if (disposing)
            {
                // dispose everything here
                try
                {
                    // The stop is limited to one second and its exceptions are ignored. The detach
                    // handler is then unregistered and the proxy closed even if the stop failed.
                    InternalStopStreaming().Wait(1000); // Do not allow this to hang the app
                }
                catch
                {
                    // Ignore results of cleaning up read thread
                }

                m_devicePathEnumerator.UnregisterDetachHandler(m_proxy.Path);
                m_proxy.Close();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region Private Members

        private TriggerDetector m_triggerDetector;

        private IXLProxy m_proxy;
        private IXLDevicePathEnumerator m_devicePathEnumerator;

        /// <summary>
        /// A new processor is created on each StartStreaming, with the given filter and
        /// HandlePostFilter as its output.
        /// </summary>
        private XL80PacketProcessor m_packetProcessor;

        /// <summary>
        /// Overall cancellation token for the read loop.
        /// </summary>
        private CancellationTokenSource m_readingCts;

        /// <summary>
        /// Cancelling and disposing this token does not abandon pending I/O calls, it just closes
        /// the data stream supplied to the frame by frame process
        /// </summary>
        private CancellationTokenSource m_streamingCts;

        /// <summary>
        /// Replaced on each restart, and disposed and set to null by InternalStopStreaming.
        /// </summary>
        private Task m_streamingTask;
        private string m_serialNumber;

        #endregion

        private bool disposed;
    }
}
