using System;
using System.Collections.Generic;
using System.IO;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Instrumentation;
using Meltazo.Calibration.Sensors;
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;
using System.Diagnostics;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// XLInstrument is the class representing an Meltazo XL-80 laser system. This class may be used 
    /// create instances of the XL-80 interferometer.
    /// </summary>
    public class XLInstrument : Instrument
    {

        #region Construction

        /// <summary>
        /// Constructs an instance of XLInstrument with default GUID.
        /// </summary>
        public XLInstrument()
            : this(XLProductCodes.XL80Guid, XLProductCodes.IdAnyProduct)
        {
        }

        /// <summary>
        /// Constructs an instance of XLInstrument with the specified GUID. Depending on the identifier 
        /// the IdProduct is determined differentely. For XL80 AnyProduct is used. For XL30 explicitely 
        /// it is set to XL30.
        /// </summary>
        /// <param name="guid">The GUID to be used to constructs the instance.</param>
        public XLInstrument(Guid guid)
            : this(guid, ((guid == XLProductCodes.XL30Guid) ? XLProductCodes.IdXL30Product : XLProductCodes.IdAnyProduct))
        {
        }

        /// <summary>
        /// Constructs an instance of XLInstrument with the supplied GUID and product ID. This is the main constructor.
        /// </summary>
        /// <param name="guid">The GUID to use.</param>
        /// <param name="idProduct">tThe product ID to use. Normally either XL80 or any product.</param>
        public XLInstrument(Guid guid, int idProduct)
            : base(new XLMeasurementParameters())
        {
            // The protocol is created before any handler is attached, so the three subscriptions
            // below see every device event from the first connect onwards.
            m_protocol = new XLProtocol(guid, idProduct);
            m_protocol.AttachingDevice += AttachingDevice;
            m_protocol.DetachingDevice += DetachingDevice;
            m_protocol.DeviceConnectionStatusChanged += DeviceConnectionStatusChanged;
        }

        #endregion

        #region Message handlers

        /// <summary>
        /// Restarts the packet reader when the device comes back; before the first successful
        /// Connect there is no reader and the event is ignored.
        /// </summary>
        private void AttachingDevice(object sender, EventArgs e)
        {
            if (m_source != null)
            {
                m_source.Start();
            }
        }

        /// <summary>
        /// Stops the packet reader when the device goes away but keeps it, so AttachingDevice can
        /// start the same reader again.
        /// </summary>
        private void DetachingDevice(object sender, EventArgs e)
        {
            if (m_source != null)
            {
                m_source.Stop();
            }
        }

        /// <summary>
        /// Mirrors the protocol's connection status, except that an Error status sticks until the
        /// device reports Detached.
        /// </summary>
        private void DeviceConnectionStatusChanged(object sender, EventArgs e)
        {

            ConnectionStatus status = m_protocol.ConnectionStatus;

            // Error is set by Connect when the device sends invalid data; keeping it here stops a
            // later Attached or Connected event from hiding that failure.
            if (base.ConnectionStatus != ConnectionStatus.Error)
            {
                // unless we are in error, follow the lower level device changes
                base.ConnectionStatus = status;
            }
            else if (status == ConnectionStatus.Detached)
            {
                // if we are in error and a detached message comes through, pass the message on
                base.ConnectionStatus = ConnectionStatus.Detached;
            }

            // notify the virtual code about the state of the connection
            OnConnectionStatusChanged();
        }

        #endregion

        #region Protocol overrides

        /// <inheritdoc/>
        public override bool Connect(ChannelFilter filter)
        {
            return Connect(null, filter);
        }

        /// <inheritdoc/>
        public override bool Connect(string resourceName, ChannelFilter filter)
        {
            return Connect(resourceName, filter, CreateDefaultPacketDecoder());
        }

        /// <summary>
        /// Try to connect to the instrument which is identified by 
        /// the specified GUID in the constructor and is attached to a USB port.
        /// </summary>
        /// <param name="resourceName">The resource name to be used to connect, e.g. "USB0:ID::INSTR". 
        /// Can be null to use GUID search.</param>
        /// <param name="filter">The channel filter to run every sample through.</param>
        /// <param name="decoder">The packet decoder.</param>
        /// <returns><c>true</c> if the instrument was connected, otherwise <c>false</c>.</returns>
        public bool Connect(string resourceName, ChannelFilter filter, IXLPacketDecoder decoder)
        {
            // Any status other than Detached, including Error, counts as already connected, so a
            // second call returns true without touching the device again.
            if (ConnectionStatus != ConnectionStatus.Detached)
            {
                return true;
            }

            if (null == filter)
            {
                throw new ArgumentNullException("filter");
            }

            if (null == decoder)
            {
                throw new ArgumentNullException("decoder");
            }

            // connect to the XL-80 laser
            if (!m_protocol.Connect(resourceName))
            {
                // The device could not be opened; no state has changed yet, so the caller may
                // simply retry.
                return false;
            }

            // The order below matters: the device info must be filled in before it is published,
            // Edlen must exist before OnEnvironmentUpdated can compute a wavelength, and the
            // position is reset before the reader thread starts.
            try
            {
                // create a new device info provider and pre-populate the version info property
                IDeviceInfoProvider info = m_protocol.GetDeviceInfoProvider();
                m_protocol.ReadVersionInfo(info.VersionInfo);

                // set the device info provider (so the user can get current environmental info.. including version)
                // (NOTE: this must be done after the device-info is populated, and before env info is updated)
                SetDeviceInfoProvider(info);

                // obtain the lambda factor from the laser
                double lambda = m_protocol.ObtainWavelength();

                // create the edlen environmental calculator
                m_edlen = new Edlen(lambda);

                // calculate the lambda based on the current environment
                OnEnvironmentUpdated();

                // override the absoloute lambda with the new one
                m_lambda = NewLambda;

                // ensure we are running high priority
                Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.High;

                // do this here before we start the reader so there is no risk of a race
                ResetPosition();

                // create the packet reader thread to do all the work
                m_source = new XLChannelSource(filter, m_protocol, decoder);

                // store the static instance for easy access
                m_statistics = m_source.ChannelStatistics;

                // start the packet reader
                m_source.Start();

                // update the connection status
                ConnectionStatus = m_protocol.ConnectionStatus;
            }
            catch (InvalidDataException)
            {
                // The device is open but returned data that could not be read; the status becomes
                // Error and true is still returned, so callers must check ConnectionStatus as well
                // as the return value.
                ConnectionStatus = ConnectionStatus.Error;
            }
            return true;
        }

        /// <inheritdoc/>
        public override void Disconnect()
        {
            if (m_source != null)
            {
                // The reader is stopped before it is disposed, and both happen before the protocol
                // closes, so the reader thread never uses a closed device.
                m_source.Stop();
                m_source.Dispose();
                // Clearing the reader makes the property getters throw InvalidOperationException
                // until the next Connect and stops the attach and detach handlers from using it.
                m_source = null;
            }
            m_protocol.Disconnect();
        }

        /// <inheritdoc/>
        public override void RestartCommunications()
        {
            m_protocol.RestartCommunications();
        }

        /// <summary>
        /// Clear the channel statistics.
        /// </summary>
        public void ClearChannelStatistics()
        {
            if (null == m_statistics)
            {
                // Statistics only exist after a successful Connect has created the reader.
                throw new System.InvalidOperationException();
            }
            m_statistics.Clear();
        }

        #endregion

        #region IInstrument Members

        /// <inheritdoc/>
        public override void ClearErrors()
        {
            m_protocol.ClearErrors();
        }

        /// <inheritdoc/>
        public override void ResetPosition()
        {
            m_protocol.ResetPosition();
        }

        /// <summary>
        /// Cancels preheat mode if in preheat mode.
        /// </summary>
        public void CancelPreheat()
        {
            m_protocol.CancelPreheat();
        }

        /// <summary>
        /// Gets the attached laser device enumeration.
        /// </summary>
        public IEnumerable<IDeviceInfoProvider> GetAttachedDevices()
        {
            return m_protocol.GetAttachedDevices();
        }

        /// <inheritdoc/>
        protected override Reading OnEnvironmentUpdated()
        {
            // get the current stored environmental record
            EnvironmentalRecord record = base.EnvironmentalRecord;

            // check if edlen object has been initialized. it is not initialized
            // if the constructor is in the wrong order, and virtual method onenvironmentupdated
            // is called. otherwise shouldn't happen.
            if (m_edlen == null)
            {
                // Before Connect has created Edlen, for example when the base class calls this
                // early, no wavelength can be computed, so null is returned and NewLambda stays
                // unchanged.
                return (null);
            }

            // calculate the wavelength based on the current environment conditions
            double lambda = m_edlen.CalculateFromPartialPressure(
                            record.AirTemperature.ValueOf,
                            record.AirPressure.ValueOf,
                            record.PartialPressureOfWaterVapor.ValueOf);

            // update the new lambda
            NewLambda = new LambdaReading(lambda, record, record.Valid);

            return (NewLambda);
        }

        /// <summary>
        /// Get the elapsed time.
        /// </summary>
        /// <returns>The elapsed time.</returns>
        public TimeSpan GetElapsedTime()
        {
            return m_protocol.GetElapsedTime();
        }

        /// <summary>
        /// Get the event count.
        /// </summary>
        /// <returns>The event count.</returns>
        public int GetEventCount()
        {
            return m_protocol.GetEventCount();
        }
        /// <inheritdoc/>
        public override bool IsMeasurementKindSupported(MeasurementKind kind)
        {
            return kind == MeasurementKind.Angular
                || kind == MeasurementKind.Linear
                || kind == MeasurementKind.Straightness;
        }

        #endregion

        #region Helper functions

        /// <summary>
        /// Converts the raw status word into error flags. It is only called when the status changes
        /// or when IgnoreLatchedBeamLoss is set, and the result is cached in m_errorKinds.
        /// </summary>
        private XLInstrumentErrorKinds ExtractXLErrorKinds(XLLaserStatus status)
        {
            // interpret the 'status' variable to determine the global instrument error status
            XLInstrumentErrorKinds kinds = XLInstrumentErrorKinds.None;

            // set the error kind to NoSignal if a beam loss is detected
            if ((status & XLLaserStatus.DataLoss) != 0)
            {
                kinds |= XLInstrumentErrorKinds.DataLoss;
            }

            // record overflow kinds
            if ((status & XLLaserStatus.Overflow) != 0)
            {
                kinds |= XLInstrumentErrorKinds.Overflow;
            }

            // record speed warnings
            if ((status & XLLaserStatus.Overspeed) != 0)
            {
                kinds |= XLInstrumentErrorKinds.Overspeed;
            }

            // record signal saturation warnings
            if ((status & XLLaserStatus.Saturation) != 0)
            {
                kinds |= XLInstrumentErrorKinds.Saturation;
            }

            // record beam low warning
            if ((status & XLLaserStatus.BeamLow) != 0)
            {
                kinds |= XLInstrumentErrorKinds.BeamLow;
            }

            // record beam loss status (latched)
            if ((status & XLLaserStatus.BeamLoss) != 0 && !IgnoreLatchedBeamLoss)
            {
                // The latched beam loss bit can be masked by IgnoreLatchedBeamLoss, but the
                // unlatched bit below always reports BeamLoss.
                kinds |= XLInstrumentErrorKinds.BeamLoss;
            }

            // record beam loss status (unlatched)
            if ((status & XLLaserStatus.UnlatchedBeamLoss) != 0)
            {
                kinds |= XLInstrumentErrorKinds.BeamLoss;
            }

            // record laser states
            XLLaserState currentState = (XLLaserState)(((int)status & 0x1C00) >> 10);
            // The laser state is held in bits 10 to 12 of the status word. Mask 0x1C00 shifted
            // right by 10 gives a value from 0 to 7; for example, status 0x0800 gives state 2.
            switch (currentState)
            {
                case XLLaserState.PowerOn:
                case XLLaserState.Preheat:
                case XLLaserState.SuperPreheat:
                    kinds |= XLInstrumentErrorKinds.Preheat;
                    kinds |= XLInstrumentErrorKinds.Unstable;
                    // Every warm-up state counts as both Preheat and Unstable;
                    // StabilizingFrequency is Unstable only. Any other state adds no flag.
                    break;
                case XLLaserState.StabilizingFrequency:
                    kinds |= XLInstrumentErrorKinds.Unstable;
                    break;
            }
            return kinds;
        }

        /// <summary>
        /// Stores the new status and reports whether it differs, so the error flags are recomputed
        /// only when the status word changes.
        /// </summary>
        private bool LaserStatusChanged(XLLaserStatus newStatus)
        {
            XLLaserStatus oldStatus = m_laserStatus;
            m_laserStatus = newStatus;
            return m_laserStatus != oldStatus;
        }

        #endregion

        #region Public members

        /// <summary>
        /// Gets the current sample rate the XL-80 is operating at.
        /// </summary>
        public double SampleRate
        {
            get
            {
                double rate = 0.0f;
                // Before Connect there is no frame, so the rate is taken from a freshly made
                // default decoder for this product.
                if (m_source == null) //in case the instrument has not been connected
                {
                    IXLPacketDecoder decoder = CreateDefaultPacketDecoder();
                    rate = decoder.CountSampleRate;
                }
                else
                {
                    rate = m_source.XLFrame.CountSampleRate;
                }
                return rate;
            }
        }

        /// <summary>
        /// The XL-30 product ID selects its own packet format; every other ID, including the
        /// any-product value, uses the standard decoder.
        /// </summary>
        private IXLPacketDecoder CreateDefaultPacketDecoder()
        {
            IXLPacketDecoder decoder;
            if (m_protocol.IdProduct == XLProductCodes.IdXL30Product)
            {
                decoder = XLPacketDecoderFactory.CreateXL30Decoder();
            }
            else
            {
                decoder = XLPacketDecoderFactory.CreateXLStandardDecoder();
            }
            return decoder;
        }

        /// <summary>
        /// Gets channel statistics properties.
        /// </summary>
        public XLChannelStatistics ChannelStatistics
        {
            get
            {
                if (null == m_statistics)
                {
                    throw new System.InvalidOperationException();
                }
                return m_statistics;
            }
        }

        /// <summary>
        /// Gets the vacuum wavelength.
        /// </summary>
        public double VacuumWavelength
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }

                // The check is on the reader, not on Edlen. Edlen is created before the reader in
                // Connect, so it is always set whenever the reader exists.
                return m_edlen.VacuumWavelength;
            }
        }

        /// <summary>
        /// Gets the signal strength value, 0 - 1000.
        /// </summary>
        public int SignalStrength
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }

                return m_source.XLFrame.SignalStrength;
            }
        }

        /// <summary>
        /// Gets the timestamp, in units of 20ms since the XL was switched on.
        /// </summary>
        public int Timestamp
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }

                return m_source.XLFrame.Timestamp;
            }
        }

        /// <summary>
        /// Gets the detected XL error conditions.
        /// If error condition exists - call <see cref="ClearErrors"/>.
        /// If after clearing the problem persists, then this program cannot
        /// be fixed in software, an external change is required.
        /// If beam loss, realign the beam.
        /// If too fast, slow down or use a different retroreflector.
        /// </summary>
        public XLInstrumentErrorKinds ErrorKinds
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }

                // extract the laser status
                XLLaserStatus status = m_source.XLFrame.LaserStatus;
                // The status is compared against the last one seen, so reading this property also
                // updates the cached m_errorKinds.
                if (LaserStatusChanged(status))
                {
                    m_errorKinds = ExtractXLErrorKinds(status);
                }

                // prepare a local variable with the current errors
                XLInstrumentErrorKinds kinds = m_errorKinds;

                // special case the communications error.
                if (m_source.CommunicationsError)
                {
                    // The communications flag is added on every read and is never stored in the
                    // cache, so it clears as soon as the reader recovers.
                    kinds |= XLInstrumentErrorKinds.CommunicationsError;
                }

                // return the current status
                return (kinds);
            }
        }

        /// <summary>
        /// Gets which axis caused the overflow condition.
        /// It is only valid to call this if <see cref="ErrorKinds"/> shows the
        /// instrument is in an overflow condition.
        /// </summary>
        /// <seealso cref="ErrorKinds"/>
        public XLOverflowKinds OverflowKinds
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }

                XLLaserStatus status = m_source.XLFrame.LaserStatus;
                // The overflow bits are bits 16 to 21 of the status word. Mask 0x3F0000 shifted
                // right by 16 gives a value from 0 to 63; for example, 0x030000 gives 3.
                uint overflowStatus = ((uint)status & 0x3F0000u);
                overflowStatus >>= 16;
                return ((XLOverflowKinds)overflowStatus);
            }
        }

        // flag to latch the lambda (used primarily for stability tests where air pressure varies)
        private bool m_lambdaFrozen;
        private bool m_ignoreBeamLoss;

        private Edlen m_edlen;
        private LambdaReading m_lambda;
        private LambdaReading m_newLambda;
        private XLChannelSource m_source;
        private XLChannelStatistics m_statistics;
        private XLProtocol m_protocol;
        private XLLaserStatus m_laserStatus;
        /// <summary>
        /// NotAvailable is reported until the first status change replaces it; the default
        /// m_laserStatus already matches a zero status word, so a zero status keeps NotAvailable.
        /// </summary>
        private XLInstrumentErrorKinds m_errorKinds = XLInstrumentErrorKinds.NotAvailable;

        /// <summary>
        /// Gets the absolute values of the current wavelength compensation
        /// </summary>
        public LambdaReading Lambda
        {
            get
            {
                // only update the wavelength reading if it isn't frozen
                if (!IsLambdaFrozen)
                {
                    // While frozen, the last wavelength read before freezing is returned and newer
                    // environment updates are held back; unfreezing picks up the latest one on the
                    // next read.
                    m_lambda = m_newLambda;
                }
                return (m_lambda);
            }
        }

        /// <summary>
        /// Gets/Sets whether the lambda reading is frozen. When this is true, the true value
        /// of the device wavelength is returned. When this is false, the lambda reflects the 
        /// sensor wavelength compensation.
        /// </summary>
        public bool IsLambdaFrozen
        {
            get 
            { 
                return m_lambdaFrozen; 
            }
            set 
            {
                m_lambdaFrozen = value; 
            }
        }

        /// <summary>
        /// Gets the relative values of the current wavelength compensation
        /// </summary>
        private LambdaReading NewLambda
        {
            get
            {
                return (m_newLambda);
            }
            set
            {
                m_newLambda = value;
            }
        }

        /// <summary>
        /// Gets the estimated trigger kind from recent measurements.
        /// </summary>
        public XLTriggerKind TriggerKind
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }
                return m_source.XLFrame.TriggerKind;
            }
        }

        /// <summary>
        /// Gets the estimated trigger time from recent measurements
        /// If trigger is not detected, it will be between 0.0 and 1.0.
        /// When trigger is detected, it will be between 19.0 and 27.0.
        /// </summary>
        public double TriggerTime
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }
                return m_source.XLFrame.TriggerTime;
            }
        }

        /// <summary>
        /// For testing purposes. The 24-bit count from the XL.
        /// </summary>
        public double RawCount
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }
                return m_source.XLFrame.FullCount;
            }
        }

        /// <inheritdoc/>
        public override bool IsClearErrorRequired
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }
                XLInstrumentErrorKinds kinds = XLInstrumentErrorKinds.BeamLoss
                            | XLInstrumentErrorKinds.Overspeed;
                // BeamLoss and Overspeed are the conditions that ClearErrors is expected to reset.
                return !((ErrorKinds & kinds) == 0);
            }
        }

        /// <inheritdoc/>
        public override bool IsResetPositionRequired
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }
                // An overflow of the count needs ResetPosition rather than ClearErrors.
                return !((ErrorKinds & XLInstrumentErrorKinds.Overflow) == 0);
            }
        }

        /// <inheritdoc/>
        public override bool InError
        {
            get
            {
                if (null == m_source)
                {
                    throw new System.InvalidOperationException();
                }
                return !((ErrorKinds & XLInstrumentErrorKinds.Error) == 0);
            }
        }

        /// <summary>
        /// Gets/Sets if the beam loss is ignored (latched).
        /// </summary>
        public bool IgnoreLatchedBeamLoss
        {
            get
            {
                return m_ignoreBeamLoss;
            }
            set
            {
                m_ignoreBeamLoss = value;
                // Recomputes the cached error flags at once so the new masking applies without
                // waiting for a status change; this is only done while a reader is connected.
                if (m_source != null)
                {
                    m_errorKinds = this.ExtractXLErrorKinds(m_source.XLFrame.LaserStatus);
                }
            }
        }

        /// <summary>
        /// Gets/Sets the XL measurement parameters. When set to null, no XL-specific settings will be applied.
        /// </summary>
        public XLMeasurementParameters XLMeasurementParameters
        {
            get
            {
                // only return this instance if it's the right kind..otherwise return null
                return base.MeasurementParameters as XLMeasurementParameters;
            }
            set
            {
                // pass through to the base class
                base.MeasurementParameters = value;
            }
        }

        #endregion
    }
}
