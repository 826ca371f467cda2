namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    using System;
    using System.Diagnostics;
    using System.Threading;
    using Meltazo.Calibration.Instrumentation;
    using Meltazo.Calibration.Sensors;
    using Meltazo.Calibration.XLLaserSystem.Laser;
    using Meltazo.IO;
    using Meltazo.IO.SmartField;
    using Meltazo.IO.ChannelDecorators;
    using Meltazo.IO.ChannelFilters;
    using Meltazo.IO.Serialization;
    using System.Collections.ObjectModel;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Class interface for local use, no COM.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class ComXLLaser : Connectable, IDisposable
    {
        /// <summary>
        /// Passed to both the trigger and the readout decorators as the instrument sample rate.
        /// </summary>
        const int InstrumentSampleRate = 50000;
        const double LinearRetroOpticalFactor = 1.0;
        const double LinearPlaneOpticalFactor = 0.5;
        const double AngularOpticalFactor = 33.333333333333336;
        const double StraightnessShortFactor = 44.4641;
        const double StraightnessLongFactor = 444.536;
        XLInstrument m_instrument;
        XLChannel m_channel;
        DatumDecorator m_datum;
        PostChoiceDecorator m_averageChoice;
        SpecialisedDroDecorator m_dro;
        DroCallback m_droCallback;
        MaterialExpansionDecorator m_materialExpansion;
        XLTpinDecorator m_tpin;
        TpinCallback m_tpinCallback;
        ChannelDecorator m_firstDecorator;
        XLStatus m_lastStatus;
        Dx10SdkLaserReading m_reading;
        Dx10SdkLaserReading m_xlTriggeredReading;
        bool disposed;
        bool m_isFastAveraging;
        volatile ConnectionStatus m_connectionStatus;

        AutoResetEvent m_commandCompleted;
        int m_resetDatalinkRequested;
        bool m_isConnected;


        /// <summary>
        /// Initializes a new instance of the <see cref="ComXLLaser"/> class.
        /// </summary>
        public ComXLLaser()
        {
            m_instrument = new XLInstrument();
            m_channel = new XLChannel(m_instrument);
            // The decorators nest in order. Datum wraps the channel, averaging wraps datum,
            // material expansion wraps averaging, the trigger wraps expansion, and the readout
            // wraps the trigger. Connect hands m_firstDecorator (the readout) to the instrument,
            // so reordering these lines changes which stages a reading goes through.
            m_datum = new DatumDecorator(m_instrument, m_channel);
            
            Collection<ChannelFilter> filters = new Collection<ChannelFilter>();
            BoxcarFilter fastFilter = new BoxcarFilter(185037);
            BoxcarFilter slowFilter = new BoxcarFilter(23125);
            
            // The order of Add fixes the indices 0 and 1 that SetFastAveraging and
            // SetSlowAveraging select. A SelectedIndex of -1 means no averaging.
            filters.Add(slowFilter);
            filters.Add(fastFilter);
            m_averageChoice = new PostChoiceDecorator(filters, m_datum);
            m_materialExpansion = new MaterialExpansionDecorator(m_averageChoice);
            m_tpinCallback = new TpinCallback(TPinReadingReceived);
            m_tpin = new XLTpinDecorator(m_instrument, 0.1, InstrumentSampleRate, m_tpinCallback, m_materialExpansion);
            m_droCallback = new DroCallback(InstrumentReadingUpdated);
            // Subscribed before any Connect so that no status change is missed.
            m_instrument.ConnectionStatusChanged += new EventHandler<ConnectionStatusChangedEventArgs>(m_instrument_ConnectionStatusChanged);
            m_dro = new SpecialisedDroDecorator(m_channel, 20.0, InstrumentSampleRate, m_droCallback, m_tpin);
            m_firstDecorator = m_dro;
            m_reading = new Dx10SdkLaserReading();
            // Applying the reading's default mode installs DX10SdkMeasurementParameters on the
            // instrument. The direct casts in MeasurementMode and OpticsFactor rely on that type.
            MeasurementMode = m_reading.MeasurementMode;
            // Starts unsignalled. Only InstrumentReadingUpdated sets it, and only while a
            // ResetDataLink request is pending.
            m_commandCompleted = new AutoResetEvent(false);
        }


        /// <summary>
        /// Handles the ConnectionStatusChanged event of the instrument.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="ConnectionStatusChangedEventArgs"/> instance containing the event data.</param>
        private void m_instrument_ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            ConnectionStatus status = e.ConnectionStatus;
            // The reading callbacks and GetLaserMeasurement read this field without a lock.
            m_connectionStatus = status;
            OnXL10StatusChanged();
        }

        /// <summary>
        /// Tpin reading received.
        /// </summary>
        /// <param name="record">The record.</param>
        private void TPinReadingReceived(XLTriggerRecord record)
        {
            ConnectionStatus connStatus = m_connectionStatus;
            double reading = record.InterpolatedValue;
            // Only the newest trigger record is kept. A record that GetLaserMeasurement has not
            // yet taken is replaced.
            Dx10SdkLaserReading a = new Dx10SdkLaserReading(reading, connStatus, m_instrument.ErrorKinds, m_channel.XLMeasurementParameters as DX10SdkMeasurementParameters);
            Interlocked.Exchange(ref m_xlTriggeredReading, a);
        }

        /// <summary>
        /// Instruments the reading updated.
        /// </summary>
        /// <param name="value">The value.</param>
        private void InstrumentReadingUpdated(double value)
        {
            ConnectionStatus connStatus = m_connectionStatus;
            double reading = value;
            Dx10SdkLaserReading a = new Dx10SdkLaserReading(reading, connStatus, m_instrument.ErrorKinds, m_channel.XLMeasurementParameters as DX10SdkMeasurementParameters);
            // Published before the reset signal below, so the new reading is already in place when
            // a waiting ResetDataLink returns.
            Interlocked.Exchange(ref m_reading, a);
            // Exchanging the flag to 0 means only the first reading after a reset request sets the
            // event.
            int resetRequest = Interlocked.Exchange(ref m_resetDatalinkRequested, 0);
            if (resetRequest != 0)
            {
                m_commandCompleted.Set();
            }
            // The status event is raised before the reading event. Each runs only while connected
            // and not disposed.
            OnXL10StatusChanged();
            OnLaserReadingReceived();
        }

        
        /// <summary>
        /// Gets the XL10 serial number.
        /// </summary>
        /// <value></value>
        public string SerialNumber 
        {
            get
            {
                Trace.WriteLine(IsConnected);
                // Unlike most members, this returns an empty string instead of throwing when not
                // connected.
                if (!IsConnected)
                {
                    return string.Empty;
                }
                return m_instrument.DeviceInfo.SerialNumber;
            }
        }

        /// <summary>
        /// Gets the XL10 status.
        /// </summary>
        /// <value></value>
        public XLStatus XL10Status 
        {
            get
            {
                Dx10SdkLaserReading reading = null;
                // Takes m_reading once so that every flag comes from the same reading. The field
                // is never null after construction.
                Interlocked.Exchange(ref reading, m_reading);
                XLStatus lastStatus = reading.Status;

                if (m_tpin.Enabled)
                {
                    lastStatus |= XLStatus.TPInSelected;
                }
                // -1 means averaging is off. The speed flag matters only while a filter is
                // selected.
                if (m_averageChoice.SelectedIndex != -1)
                {
                    if (!m_isFastAveraging)
                    {
                        lastStatus |= XLStatus.LongTermAveragingOn;
                    }
                    lastStatus |= XLStatus.AveragingOn;
                }

                return lastStatus;
            }
        }

        /// <summary>
        /// Gets the XL10 version.
        /// </summary>
        /// <value></value>
        public string XL10Version
        {
            get
            {
                EnsureConnected();
                return m_instrument.VersionInfo["Firmware"].ToString();
            }
        }

        /// <summary>
        /// Gets or sets the expansion coefficient.
        /// </summary>
        /// <value>The expansion coefficient.</value>
        public double ExpansionCoefficient
        {
            // There is no connection check, so the coefficient can be read or set before
            // connecting.
            get
            {
                return m_materialExpansion.ExpansionCoefficient;
            }
            set
            {
                m_materialExpansion.ExpansionCoefficient = value;
            }
        }

        /// <summary>
        /// Gets or sets the measurement mode.
        /// </summary>
        /// <value>The measurement mode.</value>
        public MeasurementModeKind MeasurementMode
        {
            get 
            { 
                DX10SdkMeasurementParameters parameters = (DX10SdkMeasurementParameters)m_instrument.XLMeasurementParameters;
                return parameters.MeasurementMode;
            }
            set 
            {
                // Only the mode is passed, so an optics factor set earlier is not passed on. Set
                // OpticsFactor after MeasurementMode.
                DX10SdkMeasurementParameters newParams = new DX10SdkMeasurementParameters(value);
                m_instrument.XLMeasurementParameters = newParams;
            }
        }

        /// <summary>
        /// Gets or sets the optic factor.
        /// </summary>
        /// <value>The optic factor.</value>
        public double OpticsFactor
        {
            get
            {
                return m_instrument.XLMeasurementParameters.OpticalFactor;
            }
            set
            {
                // Keeps the current mode and replaces only the factor. The cast relies on the
                // parameters installed by the constructor.
                DX10SdkMeasurementParameters oldParams = (DX10SdkMeasurementParameters)m_instrument.XLMeasurementParameters;
                DX10SdkMeasurementParameters newParams = new DX10SdkMeasurementParameters(oldParams.MeasurementMode, value);
                m_instrument.XLMeasurementParameters = newParams;
            }
        }

        /// <summary>
        /// Signal strength reading
        /// </summary>
        /// <value></value>
        public double SignalStrength
        {
            get
            {
                EnsureConnected();
                return m_instrument.SignalStrength;
            }
        }

        /// <summary>
        /// Cancels the preheat.
        /// </summary>
        public void CancelPreheat()
        {
            EnsureConnected();
            m_instrument.CancelPreheat();
        }

        /// <summary>
        /// Clears the errors.
        /// </summary>
        public void ClearErrors()
        {
            EnsureConnected();
            m_instrument.ClearErrors();
        }

        /// <summary>
        /// Clears the TPIn.
        /// </summary>
        public void ClearTPIn()
        {
            EnsureConnected();
            m_tpin.Enabled = false;
        }

        /// <summary>
        /// Gets the reading.
        /// </summary>
        /// <param name="status">The status.</param>
        /// <returns></returns>
        public double GetLaserMeasurement(out CountStatus status)
        {
            EnsureConnected();

            // A trigger reading take priority of the next reading.
            Dx10SdkLaserReading record = Interlocked.Exchange(ref m_xlTriggeredReading, null);
            // Taking the trigger reading swaps in null. Each one is therefore returned once, and
            // later calls fall back to the live reading.
            if (record != null)
            {
                status = CountStatus.TPInOccurred;
                // Error is added to TPInOccurred rather than replacing it, so callers must test
                // individual bits.
                if (!record.Valid || m_connectionStatus != ConnectionStatus.Connected)
                {
                    status |= CountStatus.Error;
                }
            }
            else
            {
                // Starts as Error and becomes Ok only for a valid reading while connected. Datumed
                // then replaces Ok rather than adding to it.
                status = CountStatus.Error;
                record = m_reading;
                if (record.Valid && (m_connectionStatus == ConnectionStatus.Connected))
                {
                    status = CountStatus.Ok;
                    if (m_datum.IsDatumComplete)
                    {
                        status = CountStatus.Datumed;
                    }
                }
            }
            // The value is returned even when the status carries Error.
            return record.ValueOf;
        }
        /// <summary>
        /// Gets the lambda.
        /// </summary>
        /// <param name="record">The record.</param>
        /// <returns></returns>
        public Reading GetLambda(EnvironmentalRecord record)
        {
            // Neither this nor GetMaterialCompensationFactor checks the connection.
            return m_instrument.SetEnvironment(record);
        }

        /// <summary>
        /// Gets the material compensation factor.
        /// </summary>
        /// <param name="materialTemp">The material temperature.</param>
        /// <returns></returns>
        public Reading GetMaterialCompensationFactor(double materialTemp)
        {
            return m_materialExpansion.Update(new Reading(materialTemp));
        }
        
        /// <summary>
        /// Datums the laser.
        /// </summary>
        public void Datum()
        {
            EnsureConnected();
            m_datum.Datum();          
        }

        /// <summary>
        /// Resets the data link.
        /// </summary>
        public void ResetDataLink()
        {
            // Returns silently when not connected, unlike the members that throw.
            if (!IsConnected)
            {
                return;
            }
            m_instrument.RestartCommunications();
            // Set after the restart. The next InstrumentReadingUpdated clears it and signals the
            // event.
            m_resetDatalinkRequested = 1;
            // Waits at most 1000 ms and ignores the result, so the call returns whether or not a
            // reading arrived.
            m_commandCompleted.WaitOne(1000, true);
        }

        /// <summary>
        /// Sets to fast averaging.
        /// </summary>
        public void SetFastAveraging()
        {
            EnsureConnected();
            m_averageChoice.SelectedIndex = 0;
            // Remembered so that ToggleAveraging can restore the speed and XL10Status can report
            // long-term averaging.
            m_isFastAveraging = true;
        }

        /// <summary>
        /// Sets to slow avering.
        /// </summary>
        public void SetSlowAveraging()
        {
            EnsureConnected();
            m_averageChoice.SelectedIndex = 1;
            m_isFastAveraging = false;
        }

        /// <summary>
        /// Sets the TPIn.
        /// </summary>
        public void SetTPIn()
        {
            EnsureConnected();
            m_tpin.Enabled = true;
        }

        /// <summary>
        /// Toggles the average.
        /// </summary>
        public void ToggleAveraging()
        {
            EnsureConnected();
            // Switching averaging off leaves m_isFastAveraging unchanged, so the next toggle
            // restores the last speed. The flag starts false, so the first toggle on calls
            // SetSlowAveraging.
            if (m_averageChoice.SelectedIndex != -1)
            {
                m_averageChoice.SelectedIndex = -1;
            }
            else if (m_isFastAveraging)
            {
                SetFastAveraging();
            }
            else
            {
                SetSlowAveraging();
            }
        }

        #region IDisposable Members
        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                // Set first so that a second Dispose does nothing.
                this.disposed = true;
                if (disposing)
                {
                    // Dispose managed resources.
                    m_isConnected = false;
                    // m_isConnected is already false here, so the event helpers stop raising
                    // events before the wait handle and the instrument are released.
                    m_commandCompleted.Close();
                    m_instrument.Dispose();
                }
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="ComXLLaser"/> class.
        /// </summary>
        ~ComXLLaser()
        {
            // With disposing false, nothing is released here.
            Dispose(false);
        }


        /// <summary>
        /// Occurs when a laser reading is received.
        /// </summary>
        public event EventHandler<EventArgs> LaserReadingReceived;

        /// <summary>
        /// Occurs when [XL10 status changed].
        /// </summary>
        public event EventHandler<LaserStatusChangedEventArgs> LaserStatusChanged;

        /// <summary>
        /// Called when [XL10 status changed].
        /// </summary>
        private void OnXL10StatusChanged()
        {
            // Raised only when the status differs from the last one sent. m_lastStatus is updated
            // after the handler runs, so if a handler throws, the same change is raised again next
            // time.
            if (IsConnected && LaserStatusChanged != null && !disposed)
            {
                XLStatus lastStatus = this.XL10Status;
                if (m_lastStatus != lastStatus)
                {
                    LaserStatusChanged(this, new LaserStatusChangedEventArgs(lastStatus));
                    m_lastStatus = lastStatus;
                }
            }
        }

        /// <summary>
        /// Called when [laser reading received].
        /// </summary>
        private void OnLaserReadingReceived()
        {
            if (IsConnected && LaserReadingReceived != null && !disposed)
            {
                // EventArgs is null, so handlers must not use it.
                LaserReadingReceived(this, null);
            }
        }
        /// <summary>
        /// Connect to the instrument identified by the serialNumber
        /// [Instrument Support : Public Property of Connectable]
        /// </summary>
        /// <param name="serialNumber">Identity of the instrument</param>
        /// <returns>If ture the connection was successful</returns>
        public override bool Connect(string serialNumber)
        {         
            // Connects through the outermost decorator so that every reading passes through the
            // whole chain.
            bool result = m_instrument.Connect(m_firstDecorator);
            // IsConnected reflects only this result.
            m_isConnected = result;
            return result;
        }
        /// <summary>
        /// Gets a value indicating whether the instrument is connected.
        /// [Instrument Support : Public Property of Connectable]
        /// </summary>
        public override bool IsConnected
        {
            get { return m_isConnected; }
        }
        /// <summary>
        /// Disconnect from the instrument.
        /// [Instrument Support : Public Property of Connectable]
        /// </summary>
        public override void Disconnect()
        {
            m_isConnected = false;
            m_instrument.Disconnect();
            Power.SetThreadExecutionState(ExecutionStates.Continuous);
        }

        /// <summary>
        /// Ensures the connected.
        /// </summary>
        private void EnsureConnected()
        {
            if (!IsConnected)
            {
                // A COMException is used so that older COM clients receive a failed HRESULT.
                throw new COMException(ComDX10AdaptorResources.ComInterop_LaserNotConnected);
            }
        }
    }
}
