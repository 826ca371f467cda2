/*
 * Drives a device with launch and receiver streams through its proxy. Initialize reads the
 * configuration and wavelengths into a packet processor, starts both device streams, and starts
 * two read loops. The loops feed each batch of packets to the processor, the roll proxy, the
 * diode-mode monitor and, while it is active, the ambient light monitor. Most readings are getters
 * over the processor's latest state. The loops also resend clear-errors and synchronize commands
 * while the status calls for them, and load gains when the receiver connects. A fault in any
 * started task raises FatalErrorOccurred, and detaching the device path raises
 * ConnectionStatusChanged.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using Meltazo.Calibration.Compensation;
    using Meltazo.Calibration.Devices.XM;
    using Meltazo.Calibration.Devices.XM.RollTuning;
    using Meltazo.Net.DeviceIO;

    public class XM60Device : IXM60Device, IDisposable
    {
        private IXM60Proxy m_proxy;
        private XM60RollProxy m_rollProxy;
        private XM60DevicePathEnumerator m_devicePathEnumerator;
        private XM60PacketProcessor m_packetProcessor;
        private IPerformSelfTuning m_selfTuning;
        /// <summary>
        /// Counts AutoClearErrors calls while an error persists; 0 means the next call with an
        /// error sends ClearErrors at once, and -1 is used to restart the cycle.
        /// </summary>
        private int m_clearErrorsPacketCount;
        private int m_clearErrorsRetryCount = 10;
        /// <summary>
        /// Same cycle as m_clearErrorsPacketCount, applied to Synchronize commands in the receiver
        /// loop.
        /// </summary>
        private int m_synchronizePacketCount;
        private int m_synchronizeRetryCount = 10;
        /// <summary>
        /// Null until ReadWavelengths runs, which lets VacuumWavelengths read on demand.
        /// </summary>
        private IReadOnlyList<double> m_wavelengths;
        /// <summary>
        /// Created in Initialize and its token is shared by all four started tasks; Dispose cancels
        /// it, so Dispose expects Initialize to have run.
        /// </summary>
        private CancellationTokenSource m_cts;
        private Task m_launchStreamTask;
        private Task m_receiverStreamTask;
        /// <summary>
        /// Written only by the receiver loop; becomes true once a batch arrives whose status has
        /// none of the error flags that CheckReceiverConnection tests.
        /// </summary>
        private bool m_receiverConnected;
        /// <summary>
        /// Read by both stream loops and by the fault and detach handlers to decide whether the
        /// light monitor is fed or notified; MonitorAmbientLight sets it only after the new monitor
        /// is in place.
        /// </summary>
        private bool m_monitoringAmbientLight;
        private DiodeModeMonitor m_diodeModeMonitor;
        /// <summary>
        /// Starts as the null monitor and goes back to it on detach, so calls on it need no null
        /// check.
        /// </summary>
        private XM60LightMonitor m_ambientLightMonitor;

        private Action<XM60Frame> m_postProcess;
        private string m_serialNumber;

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public XM60Device(IXM60Proxy proxy, XM60DevicePathEnumerator devicePathEnumerator, IPerformSelfTuning performSelfTuning)
        {
            Guard.ArgumentNotNull(proxy, "proxy");
            Guard.ArgumentNotNull(devicePathEnumerator, "devicePathEnumerator");
            Guard.ArgumentNotNull(performSelfTuning, "performSelfTunig");

            m_receiverConnected = false;
            m_proxy = proxy;
            m_selfTuning = performSelfTuning;
            m_rollProxy = new XM60RollProxy(proxy);
            // Assigned through the property so the field never holds null; HandlePostFilter
            // invokes it whenever the processor hands over a frame.
            PostProcess = (a) => { };
            m_devicePathEnumerator = devicePathEnumerator;
            // Removed again in Dispose; the handler ignores detach events for other device names.
            m_devicePathEnumerator.DeviceDetached += devicePathEnumerator_deviceDetatched;
            ConnectionStatus = ConnectionStatus.Connected;
            m_ambientLightMonitor = XM60LightMonitor.NullMonitor;
            m_diodeModeMonitor = new DiodeModeMonitor();
        }

        /// <summary>
        /// Acts only when the detached name matches the proxy path, ignoring case. It tells the
        /// roll proxy, reports Disconnected and raises the event. If ambient light monitoring is
        /// on, it fails and disposes that monitor and swaps in the null one, so the read loops stop
        /// feeding it.
        /// </summary>
        private void devicePathEnumerator_deviceDetatched(object sender, DeviceChangedEventArgs e)
        {
            if (String.Compare(e.DeviceName, m_proxy.Path, StringComparison.OrdinalIgnoreCase) != 0)
            {
                return;
            }

            m_rollProxy.NotifyDetached();
            ConnectionStatus = ConnectionStatus.Disconnected;
            ConnectionStatusChanged(this, new ConnectionStatusChangedEventArgs(ConnectionStatus));

            if (m_monitoringAmbientLight)
            {
                m_monitoringAmbientLight = false;
                m_ambientLightMonitor.NotifyFailed();
                m_ambientLightMonitor.Dispose();
                m_ambientLightMonitor = XM60LightMonitor.NullMonitor;
            }
        }

        /// <summary>
        /// Order matters: the packet processor must exist before ReadWavelengths, because setting
        /// Lambdas writes into it. Counters are reset before the streams start.
        /// </summary>
        public void Initialize()
        {
            var deviceConfiguration = m_proxy.ReadDeviceConfiguration();

            // Copies the device's stored roll scale into the shared roll calibrator before the
            // processor receives that calibrator.
            m_selfTuning.RollCalibrator.RollScale = deviceConfiguration.RollScale;

            m_packetProcessor = new XM60PacketProcessor(deviceConfiguration, HandlePostFilter, m_selfTuning.RollCalibrator);

            ReadWavelengths();

            m_proxy.ResetCounters();

            m_cts = new CancellationTokenSource();
            m_launchStreamTask = m_proxy.StartLaunchStreamAsync(m_cts.Token);
            m_launchStreamTask.ContinueWith((x) =>
            {
                // A Handle predicate that returns true marks every inner exception handled, so
                // this continuation completes without rethrowing.
                x.Exception.Handle(HandleAndNotifyFaulted);
            }, TaskContinuationOptions.OnlyOnFaulted);

            m_receiverStreamTask = m_proxy.StartReceiverStreamAsync(m_cts.Token);
            m_receiverStreamTask.ContinueWith((x) =>
            {
                x.Exception.Handle(HandleAndNotifyFaulted);
            }, TaskContinuationOptions.OnlyOnFaulted);

            // The read-loop tasks are not stored, so only these continuations observe their
            // faults; the loops end when m_cts is cancelled.
            ReadAndProcessLaunchStream().ContinueWith((x) =>
            {
                x.Exception.Handle(HandleAndNotifyFaulted);
            }, TaskContinuationOptions.OnlyOnFaulted);

            ReadAndProcessReceiverStream().ContinueWith((x) =>
            {
                x.Exception.Handle(HandleAndNotifyFaulted);
            }, TaskContinuationOptions.OnlyOnFaulted);
        }

        /// <summary>
        /// Loads the receiver gains into the processor; runs when CheckReceiverConnection first
        /// sees a clean receiver status.
        /// </summary>
        public void InitialiseReceiver()
        {
            m_packetProcessor.Gains = m_proxy.ReadGains();
        }

        private bool HandleException(Exception arg)
        {
            return true;
        }

        /// <summary>
        /// Every fault continuation uses this. It fails an active ambient light monitor, raises
        /// FatalErrorOccurred with the proxy path, and returns true to mark the exception handled.
        /// </summary>
        private bool HandleAndNotifyFaulted(Exception exception)
        {
            if (m_monitoringAmbientLight)
            {
                m_ambientLightMonitor.NotifyFailed();
            }

            FatalErrorOccurred(this, new XM60FatalErrorEventArgs() { Path = m_proxy.Path });
            return true;
        }

        /// <summary>
        /// Tuning runs through the roll proxy, and the gains are read back from the device
        /// afterwards so the processor uses the post-tuning values.
        /// </summary>
        public async Task PerformRollTuning(CancellationToken token)
        {
            await m_selfTuning.PerformTuningAsync(m_rollProxy, token);

            m_packetProcessor.Gains = m_proxy.ReadGains();
        }

        public void RestoreDefaultRollTuningParameters()
        {
            m_selfTuning.RestoreDefaultRollTuningParameters(m_rollProxy);
            m_packetProcessor.Gains = m_proxy.ReadGains();
        }

        private void HandlePostFilter(XM60Frame frame)
        {
            PostProcess(frame);
        }

        public ConnectionStatus ConnectionStatus { get; private set; }

        /// <summary>
        /// A null assignment is replaced by a no-op, so HandlePostFilter can invoke it without a
        /// check.
        /// </summary>
        public Action<XM60Frame> PostProcess
        {
            get
            {
                return m_postProcess;
            }

            set
            {
                if (value == null)
                {
                    m_postProcess = (a) => { };
                    return;
                }

                m_postProcess = value;
            }
        }

        /// <summary>
        /// Cached after the first non-empty read; a null or empty result is read again on the next
        /// access.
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
        /// Both events start with an empty handler, so raising them needs no null check.
        /// </summary>
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = (a, b) => { };

        public event EventHandler<XM60FatalErrorEventArgs> FatalErrorOccurred = (a, b) => { };

        /// <summary>
        /// Needs m_packetProcessor, because the Lambdas setter writes to it, and needs at least
        /// three wavelengths. Each value is multiplied by 1,000,000 before an Edlen is built, and
        /// its NtpLambda is divided by the same factor.
        /// </summary>
        private void ReadWavelengths()
        {
            m_wavelengths = m_proxy.ReadWavelengths();
            var edlenA = new Edlen(m_wavelengths[0] * 1000000);
            var edlenB = new Edlen(m_wavelengths[1] * 1000000);
            var edlenC = new Edlen(m_wavelengths[2] * 1000000);

            this.Lambdas = new XM60Lambdas
            {
                LambdaA = edlenA.NtpLambda / 1000000,
                LambdaB = edlenB.NtpLambda / 1000000,
                LambdaC = edlenC.NtpLambda / 1000000
            };
        }

        /// <summary>
        /// Reads up to five launch packets per pass. The token is checked only between reads, so a
        /// pending read finishes before the loop exits. Each batch goes to the processor, then to
        /// an active light monitor, and then drives the clear-errors retry.
        /// </summary>
        private async Task ReadAndProcessLaunchStream()
        {
            var buffer = new LaunchPacket[5];
            while (!m_cts.Token.IsCancellationRequested)
            {

                var count = await m_proxy.ReadLaunchStreamAsync(buffer, 0, buffer.Length).ConfigureAwaitWithDefault();
                m_packetProcessor.Process(buffer, 0, count);

                if (m_monitoringAmbientLight)
                {
                    m_ambientLightMonitor.Process(buffer, 0, count);
                }

                AutoClearErrors();
            }
        }

        /// <summary>
        /// While HasClearableError holds, the first call finds the counter at 0, sends ClearErrors
        /// and leaves it at 2. Later calls count it up to 10; the next call sets it to -1 and
        /// increments it to 0, and the call after that sends again. So ClearErrors goes out once
        /// every ten launch reads. Any read without a clearable error resets the counter, so a new
        /// error is cleared at once.
        /// </summary>
        private void AutoClearErrors()
        {
            if (!HasClearableError())
            {
                Interlocked.Exchange(ref m_clearErrorsPacketCount, 0);
                return;
            }

            if (Interlocked.CompareExchange(ref m_clearErrorsPacketCount, 1, 0) == 0)
            {
                m_proxy.ClearErrors();
            }
            else if (m_clearErrorsPacketCount >= m_clearErrorsRetryCount)
            {
                Interlocked.Exchange(ref m_clearErrorsPacketCount, -1);
            }

            Interlocked.Increment(ref m_clearErrorsPacketCount);
        }

        /// <summary>
        /// An error counts as clearable only while signal strength is above 12 and one of these
        /// bad-data or bad-signal flags is set on the launch or receiver status.
        /// </summary>
        private bool HasClearableError()
        {
            return SignalStrength > 12
                && (LaunchStatus.HasFlag(LaunchStatus.BadIpStatus)
                || LaunchStatus.HasFlag(LaunchStatus.BadOpdStatus)
                || LaunchStatus.HasFlag(LaunchStatus.LaunchBadTwinData)
                || LaunchStatus.HasFlag(LaunchStatus.LaunchBadSignal)
                || ReceiverStatus.HasFlag(ReceiverStatus.RxBadTwinReceived));
        }

        /// <summary>
        /// For each batch, the roll proxy is updated first, then the diode-mode monitor sees each
        /// filled packet, then the processor runs. The synchronization and connection checks come
        /// after, because they read the status the processor has just updated.
        /// </summary>
        private async Task ReadAndProcessReceiverStream()
        {
            var buffer = new ReceiverPacket[5];
            while (!m_cts.Token.IsCancellationRequested)
            {
                var count = await m_proxy.ReadReceiverStreamAsync(buffer, 0, buffer.Length).ConfigureAwaitWithDefault();
                m_rollProxy.Update(buffer, count);
                // Iterates only the first count entries, the packets this read filled.
                foreach (var packet in buffer.Take(count))
                {
                    m_diodeModeMonitor.Process(packet);
                }

                m_packetProcessor.Process(buffer, 0, count);
                CheckSynchronization();
                // Last() throws on an empty sequence, so when a read returns no packets the whole
                // five-slot buffer is passed instead, holding whatever earlier reads left there.
                CheckReceiverConnection(count > 0 ? buffer.Take(count).ToArray() : buffer);

                if (m_monitoringAmbientLight)
                {
                    m_ambientLightMonitor.Process(buffer, 0, count);
                }
            }
        }

        /// <summary>
        /// Connects on the first batch whose receiver status has none of these flags, then reloads
        /// gains and sets absolute pitch and yaw from the newest packet. It disconnects only when
        /// the status equals ReceiverDetatched alone, so that flag combined with others leaves the
        /// receiver marked connected.
        /// </summary>
        private void CheckReceiverConnection(ReceiverPacket[] buffer)
        {
            if (!m_receiverConnected && (ReceiverStatus & (ReceiverStatus.ReceiverError
                                                    | ReceiverStatus.SynchronisationBit
                                                    | ReceiverStatus.ReceiverDetatched
                                                    | ReceiverStatus.ReceiverSignalLost
                                                    | ReceiverStatus.RxBadTwinReceived
                                                    | ReceiverStatus.ReceiverBufferOverflow)) == 0)
            {
                m_receiverConnected = true;
                InitialiseReceiver();
                m_packetProcessor.CalculateAbsolutePitchAndYaw(buffer.Last());
                return;
            }

            if (m_receiverConnected && ReceiverStatus == ReceiverStatus.ReceiverDetatched)
            {
                m_receiverConnected = false;
            }
        }

        /// <summary>
        /// Uses the same ten-read retry cycle as AutoClearErrors, but sends Synchronize. It sends
        /// while the processor is unsynchronized and CanSynchronize allows it; any read that is
        /// synchronized or blocked resets the counter.
        /// </summary>
        private void CheckSynchronization()
        {
            if (IsSynchronized || !CanSynchronize())
            {
                Interlocked.Exchange(ref m_synchronizePacketCount, 0);
                return;
            }

            if (Interlocked.CompareExchange(ref m_synchronizePacketCount, 1, 0) == 0)
            {
                m_proxy.Synchronize();
            }
            else if (m_synchronizePacketCount >= m_synchronizeRetryCount)
            {
                Interlocked.Exchange(ref m_synchronizePacketCount, -1);
            }

            Interlocked.Increment(ref m_synchronizePacketCount);
        }

        /// <summary>
        /// Blocks synchronization during roll tuning, while the laser is unlocked or warming up,
        /// when the synchronisation bit is already set, or when the receiver is detached.
        /// </summary>
        private bool CanSynchronize()
        {
            return !m_rollProxy.IsPerformingTuning
                    && !LaunchStatus.HasFlag(LaunchStatus.LaserNotLocked)
                    && !LaunchStatus.HasFlag(LaunchStatus.LaserWarmingUp)
                    && !ReceiverStatus.HasFlag(ReceiverStatus.SynchronisationBit)
                    && !ReceiverStatus.HasFlag(ReceiverStatus.ReceiverDetatched);
        }

        public bool IsRollTuning
        {
            get
            {
                return m_rollProxy != null && m_rollProxy.IsPerformingTuning;
            }
        }

        /// <summary>
        /// These readings reflect the processor's latest state, which both stream loops update;
        /// they need Initialize to have created the processor.
        /// </summary>
        public LaunchStatus LaunchStatus
        {
            get
            {
                return m_packetProcessor.LaunchStatus;
            }
        }

        public ReceiverStatus ReceiverStatus
        {
            get
            {
                return m_packetProcessor.ReceiverStatus;
            }
        }

        public int SignalStrength
        {
            get
            {
                return m_packetProcessor.SignalStrength;
            }
        }

        public double Distance
        {
            get
            {
                return m_packetProcessor.Distance;
            }
        }

        public double Pitch
        {
            get
            {
                return m_packetProcessor.Pitch;
            }
        }

        public double Yaw
        {
            get
            {
                return m_packetProcessor.Yaw;
            }
        }

        public double BatteryLevel
        {
            get
            {
                return m_packetProcessor.BatteryLevel;
            }
        }

        public double LaunchTemperature
        {
            get
            {
                return m_packetProcessor.LaunchTemperature;
            }
        }

        public double ReceiverTemperature
        {
            get
            {
                return m_packetProcessor.ReceiverTemperature;
            }
        }

        public double StraightnessX
        {
            get
            {
                return m_packetProcessor.StraightnessX;
            }
        }

        public double StraightnessY
        {
            get
            {
                return m_packetProcessor.StraightnessY;
            }
        }

        public double Roll
        {
            get
            {
                return m_packetProcessor.Roll;
            }
        }

        public double RawStraightnessX
        {
            get
            {
                return m_packetProcessor.RawStraightnessX;
            }
        }
        public double RawStraightnessY
        {
            get
            {
                return m_packetProcessor.RawStraightnessY;
            }
        }
        public double RawRoll
        {
            get
            {
                return m_packetProcessor.RawRoll;
            }
        }

        public double AbsolutePitch
        {
            get
            {
                return m_packetProcessor.AbsolutePitch;
            }
        }

        public double AbsoluteYaw
        {
            get
            {
                return m_packetProcessor.AbsoluteYaw;
            }
        }

        public double Intensity
        {
            get
            {
                return m_packetProcessor.Intensity;
            }
        }

        public bool Aligned
        {
            get
            {
                return m_packetProcessor.Aligned;
            }
        }

        public bool IsSynchronized
        {
            get
            {
                return m_packetProcessor.IsSynchronized;
            }
        }

        public void Datum()
        {
            m_packetProcessor.Datum();
        }

        public double SampleRate
        {
            get
            {
                return m_proxy.SampleRate;
            }
        }

        public double MaterialExpansionFactor
        {
            get
            {
                return m_packetProcessor.MaterialExpansionFactor;
            }

            set
            {
                m_packetProcessor.MaterialExpansionFactor = value;
            }
        }

        /// <summary>
        /// Stored in the packet processor rather than here, so this property needs Initialize to
        /// have run.
        /// </summary>
        public XM60Lambdas Lambdas
        {
            get
            {
                return m_packetProcessor.Lambda;
            }

            set
            {
                m_packetProcessor.Lambda = value;
            }
        }

        /// <summary>
        /// If Initialize has not filled the field, this reads from the device on first access, and
        /// that read also resets Lambdas.
        /// </summary>
        public IReadOnlyList<double> VacuumWavelengths
        {
            get
            {
                if (m_wavelengths == null)
                {
                    ReadWavelengths();
                }
                return m_wavelengths;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        bool disposed;

        /// <summary>
        /// Runs only once. It cancels the token and waits up to one second on each stream task,
        /// swallowing what Wait throws for faulted or cancelled tasks. It then disposes the token
        /// source, unsubscribes, disposes the current light monitor and closes the proxy. The read
        /// loops are not waited on.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
            {
                return;
            }

            disposed = true;

            if (disposing)
            {
                m_cts.Cancel();

                // Ignore any exceptions.
                try { m_launchStreamTask.Wait(1000); } catch { }
                try { m_receiverStreamTask.Wait(1000); } catch { }

                m_cts.Dispose();
                m_devicePathEnumerator.DeviceDetached -= devicePathEnumerator_deviceDetatched;
                m_ambientLightMonitor.Dispose();
                m_proxy.Close();
            }
        }

        /// <summary>
        /// The period is the processor's averaging size divided by SampleRate, and size 1 is
        /// reported as 0. Setting 0 picks size 1; any other value is multiplied by SampleRate and
        /// truncated. At a rate of 1000, 0.0255 gives size 25, which reads back as 0.025.
        /// </summary>
        public double AveragingPeriod
        {
            get
            {
                if (m_packetProcessor.AveragingSize == 1)
                {
                    return 0.0;
                }

                return m_packetProcessor.AveragingSize / SampleRate;
            }
            set
            {
                if (value == 0)
                {
                    m_packetProcessor.AveragingSize = 1;
                    return;
                }

                m_packetProcessor.AveragingSize = (int)(value * SampleRate);
            }
        }

        /// <summary>
        /// This getter and the version, certificate and calibration getters below query the proxy
        /// on every access and cache nothing.
        /// </summary>
        public string Manufacturer
        {
            get
            {
                return m_proxy.ReadManufacturer();
            }
        }

        public string Model
        {
            get
            {
                // Removes that literal text wherever it occurs in the product string, then trims
                // the ends.
                return m_proxy.ReadProduct().Replace("Meltazo", "").Trim();
            }
        }

        /// <summary>
        /// Each version getter reads the whole version table again and picks its entry by key.
        /// </summary>
        public Version FpgaVersion
        {
            get
            {
                return m_proxy.ReadVersionInfo()["Fpga"];
            }
        }

        public Version PcbVersion
        {
            get
            {
                return m_proxy.ReadVersionInfo()["Pcb"];
            }
        }

        public Version FirmwareVersion
        {
            get
            {
                return m_proxy.ReadVersionInfo()["Firmware"];
            }
        }

        public Version ProcessorFpgaVersion
        {
            get
            {
                return m_proxy.ReadVersionInfo()["ProcessorFpga"];
            }
        }

        public Version DiodePcbVersion
        {
            get
            {
                return m_proxy.ReadVersionInfo()["DiodePcb"];
            }
        }

        public Version DiodeFpgaVersion
        {
            get
            {
                return m_proxy.ReadVersionInfo()["DiodeFpga"];
            }
        }

        public Version DeviceRelease
        {
            get
            {
                return m_proxy.ReadVersionInfo()["DeviceRelease"];
            }
        }

        public string CertificateNumber
        {
            get
            {
                return m_proxy.ReadCertificateNumber();
            }
        }

        public DateTime CalibrationDate
        {
            get
            {
                return m_proxy.ReadCalibrationDate();
            }
        }

        public string CalibrationOrg
        {
            get
            {
                return m_proxy.ReadCalibrationOrganization();
            }
        }

        public async Task MonitorAmbientLight(CancellationToken token)
        {
            // Registered first, so cancellation clears the flag, stops the monitor and switches
            // the diode back to Alignment; that mode notification is not awaited. If the token is
            // already cancelled, the callback runs immediately, before the steps below.
            token.Register(() =>
            {
                System.Diagnostics.Trace.WriteLine("Stop monitoring ambient light");
                m_monitoringAmbientLight = false;
                m_ambientLightMonitor.StopMonitoring();
                m_proxy.SetDiodeMode(DiodeSelection.Alignment, ModulationSelection.SawTooth, false);
                m_diodeModeMonitor.NotifyDiodeModeUpdatedAsync(DiodeSelection.Alignment, CancellationToken.None);
            });

            // Switches to TestShoot and awaits the diode-mode monitor's notification task before
            // creating the light monitor, so light readings start after the mode change.
            m_proxy.SetDiodeMode(DiodeSelection.TestShoot, ModulationSelection.SawTooth, false);
            await m_diodeModeMonitor.NotifyDiodeModeUpdatedAsync(DiodeSelection.TestShoot, CancellationToken.None);
            m_ambientLightMonitor = new XM60LightMonitor();
            var task = m_ambientLightMonitor.MonitorLightLevels(token);
            // Set only after the new monitor exists and has started, so the stream loops route
            // packets to it and not to the previous one.
            m_monitoringAmbientLight = true;
            await task;
        }

        /// <summary>
        /// Reads from whichever monitor is current, which is the null monitor before any monitoring
        /// starts and after a detach.
        /// </summary>
        public double CalculateAmbientLightLevel()
        {
            var result = m_ambientLightMonitor.CalculateLightInterferenceLevel();
            System.Diagnostics.Trace.WriteLine("Ambient light level: " + result);
            return result;
        }
    }
}
