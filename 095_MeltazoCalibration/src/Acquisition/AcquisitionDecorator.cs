namespace Meltazo.Calibration.Acquisition
{
    using System;
    using System.Diagnostics;
    using Meltazo.IO.ChannelDecorators;
    using Meltazo.IO.ChannelFilters;

    /// <summary>
    /// Decorator class adds acquisition capabilities to a channel.
    /// </summary>
    public class AcquisitionDecorator : ChannelDecorator, IDisposable
    {
        private Double              m_requestedSampleRate;
        private Double              m_inputFrequency;
        private AcquisitionContext  m_context;
        private Boolean             m_disposed;
        #region Constructors
        /// <summary>
        /// Create an instance of the <see cref="AcquisitionDecorator"/> class.
        /// </summary>
        /// <param name="inputFrequency">Frequency of sample input.</param>
        /// <param name="filter">Decorated channel filter.</param>
        public  AcquisitionDecorator(Double inputFrequency, ChannelFilter filter)
            : base(filter)
        {
            m_inputFrequency                = inputFrequency;
            m_context                       = new AcquisitionContext();
            // The cast applies before the division, so progress is reported about every tenth of a
            // second of input (1000 Hz gives every 100 samples). An input frequency below 10 gives
            // 0, which the ProgressInterval setter rejects, so construction fails.
            m_context.ProgressInterval      = (Int32)m_inputFrequency / 10;
            // The context starts with a step size of 1, so the initial requested rate equals the
            // input frequency.
            m_requestedSampleRate           = ActualSampleRate;
        }
        #endregion
        #region Finalization
        /// <summary>
        /// Dispose of the <see cref="AcquisitionDecorator"/> class.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Finalizes an instance of the <see cref="AcquisitionDecorator"/> class
        /// during garbage-collection.
        /// </summary>
        ~AcquisitionDecorator()
        {
            Dispose(false);
        }
        /// <summary>
        /// From the class' dispose pattern.
        /// </summary>
        protected virtual void Dispose(Boolean disposing)
        {
            // The guard ensures the context is disposed at most once. The context is touched only
            // when disposing, because during finalization it may already have been finalized.
            if (!m_disposed)
            {
                if (disposing)
                {
                    ((IDisposable)m_context).Dispose();
                }
            }
            m_disposed = true;
        }
        #endregion
        #region Functions
        /// <summary>
        /// Send the given value to the Acquisition Context for processing.
        /// </summary>
        /// <param name="value">Given value to be processed.</param>
        /// <returns>Processed value.</returns>
        public override Double Process(Double value)
        {
            // The decorated filters run first, so the acquisition records filtered values rather
            // than raw input.
            value = base.Process(value);
            value = m_context.Process(value);
            return value;
        }
        /// <summary>
        /// Reset all associated filters.
        /// </summary>
        public override void ResetFilter()
        {
            base.ResetFilter();
        }
        /// <summary>
        /// Read a waveform from the context store.
        /// </summary>
        /// <param name="buffer">Buffer to store waveform.</param>
        /// <param name="bufferOffset">Offset into buffer to write to.</param>
        /// <param name="waveformOffset">Offset into waveform for writing</param>
        /// <param name="count">Number of items to read.</param>
        /// <returns>How many items were read.</returns>
        public Int32 Read(Double [] buffer, Int32 bufferOffset, Int32 waveformOffset,
            Int32 count)
        {
            return m_context.Store.Read(buffer, bufferOffset, waveformOffset, count);
        }
        /// <summary>
        /// Start an acquisition.
        /// </summary>
        public void Start(AcquisitionCallback callback)
        {
            // This throws if the callback is null or a capture is already active. Otherwise it
            // clears the store and the cancel flag before any sample is captured.
            m_context.Start(callback);
        }
        /// <summary>
        /// Request an acquisition stops.
        /// </summary>
        public void Stop()
        {
            // This blocks until the running capture signals completion. It returns at once when no
            // capture is active.
            m_context.Stop();
        }
        /// <summary>
        /// Call to Store for error kinds addition type.
        /// </summary>
        /// <param name="errorKinds">Kind of error.</param>
        public void AddErrorKinds(AcquisitionErrorKinds errorKinds)
        {
            m_context.Store.AddErrorKinds(errorKinds);
        }
        #endregion
        #region Properties
        /// <summary>
        /// Gets a value indicating if an acquisition is busy.
        /// </summary>
        public Boolean IsBusy
        {
            get
            {
                return m_context.IsActive;
            }
        }
        /// <summary>
        /// Gets or sets a value indicating if the acquisition is normal, ascending
        /// or descending.
        /// </summary>
        public AcquisitionKind AcquisitionKind
        {
            get
            {
                return m_context.AcquisitionKind;
            }
            set
            {
                // The context rejects this change while a capture is active.
                m_context.AcquisitionKind = value;
            }
        }
        /// <summary>
        /// Gets a value indicating the number of pre-trigger events captures in the
        /// acquisition store.
        /// </summary>
        public Int32 PreTriggerCount
        {
            get
            {
                return m_context.Store.PreTriggerCount;
            }
        }
        /// <summary>
        /// Gets a value indicating the number of post-trigger events captures in the
        /// acquisition store.
        /// </summary>
        public Int32 PostTriggerCount
        {
            get
            {
                return m_context.Store.PostTriggerCount;
            }
        }
        /// <summary>
        /// Gets the number of records acquisitions in the store.
        /// </summary>
        public Int32 RecordCount
        {
            get
            {
                return m_context.Store.RecordCount;
            }
        }
        /// <summary>
        /// Gets or sets the number of sample measurements before an event (positive).
        /// </summary>
        public Int32 PreTriggerLength
        {
            get
            {
                return m_context.Store.PreTriggerLength;
            }
            set
            {
                m_context.Store.PreTriggerLength = value;
            }
        }
        /// <summary>
        /// Gets or sets the number of sample measurements after an event (positive).
        /// </summary>
        public Int32 PostTriggerLength
        {
            get
            {
                return m_context.Store.PostTriggerLength;
            }
            set
            {
                m_context.Store.PostTriggerLength = value;
            }
        }
        /// <summary>
        /// Gets the total number of samples after a pre-trigger (this includes the trigger
        /// sample, and all the post-trigger samples).
        /// </summary>
        public Int32 RecordLength
        {
            get
            {
                return m_context.Store.RecordLength;
            }
        }
        /// <summary>
        /// Gets or sets the trigger used during the acquisition.
        /// </summary>
        public Trigger Trigger
        {
            get
            {
                return m_context.Trigger;
            }
            set
            {
                // The context rejects a null trigger, and it rejects any change while a capture is
                // active.
                m_context.Trigger = value;
            }
        }
        /// <summary>
        /// Gets or sets the requested sample rate.
        /// </summary>
        /// <exception cref="InvalidOperationException"
        /// >Acquisition already in progress.</exception>
        /// <exception cref="ArgumentException"
        /// >Requested sample rate cannot be satisfied.</exception>
        public Double RequestedSampleRate
        {
            get
            {
                return m_requestedSampleRate;
            }
            set
            {
                // The step size cannot change during a capture, because the records already stored
                // would then mix two sample rates.
                if (IsBusy)
                {
                    throw new InvalidOperationException();
                }
                // The step is the input frequency divided by the requested rate, rounded to the
                // nearest whole sample. For example, with a 1000 Hz input, a request of 600 gives
                // 1.67 + 0.5, which truncates to 2, so every second sample is recorded and the
                // actual rate is 500 Hz. A request above twice the input frequency rounds to 0,
                // and a negative request gives a negative step; both are rejected below.
                Int32 sampleStepSize = (Int32)(m_inputFrequency /
                    (value) + 0.5); // 0.5 is for round off error
                if (sampleStepSize <= 0)
                {
                    String message = XLLaserSystem.Properties.Resources.
                        ArgumentOutOfRange_NeedNonNegNum;
                    throw new ArgumentOutOfRangeException("sampleStepSize", message);
                }
                // Both values are assigned only after the step has been validated, so a rejected
                // request leaves the previous rate and step unchanged.
                m_requestedSampleRate           = value;
                m_context.SampleStepSize        = sampleStepSize;
            }
        }
        /// <summary>
        /// Gets the actual sample rate.
        /// <remarks	>
        /// Actual sample rate may differ to the requested sample rate due to the input
        /// frequency of the acquisition. The actual rate is always equal to or lower than the
        /// requested value (assuming it is less than the input frequency).
        /// </remarks>
        /// </summary>
        public Double ActualSampleRate
        {
            get
            {
                // This equals the input frequency when the step is 1, and it falls in whole-number
                // divisions of the input frequency as the step grows.
                return m_inputFrequency / m_context.SampleStepSize;
            }
        }
        /// <summary>
        /// Gets the sample rate that the input values are coming in at.
        /// </summary>
        public Double SourceSampleRate
        {
            get
            {
                return m_inputFrequency;
            }
        }
        /// <summary>
        /// Gets a value indicating if the acquisition has been canceled.
        /// </summary>
        public Boolean Canceled
        {
            get
            {
                return m_context.Canceled;
            }
        }
        /// <summary>
        /// Gets a value indicating if the data buffer contains an error.
        /// </summary>
        public Boolean Error
        {
            get
            {
                return m_context.Store.Error;
            }
        }
        /// <summary>
        /// Gets the kinds of error recorded in the store.
        /// </summary>
        public AcquisitionErrorKinds ErrorKinds
        {
            get
            {
                return m_context.Store.ErrorKinds;
            }
        }
        #endregion
    }
}
