namespace Meltazo.Calibration.Acquisition
{
    using System;
    using System.Diagnostics;
    using System.Threading;

    /// <summary>
    /// Class stores state, with the purpose of
    /// acquiring a waveform of data following a trigger.
    /// <para>
    /// The acquisition occurs after one or more pre-triggers occur.
    /// The acquisition occurs for a fixed number of samples, after
    /// which a record is formed. After this, the sequence of pre-triggers
    /// followed by an acquisition of fixed size is reentered.
    /// </para>
    /// </summary>
    public class AcquisitionContext : IDisposable
    {
        private Trigger                 m_trigger;
        private AcquisitionState        m_state;
        private AcquisitionStore        m_store;
        private AcquisitionCallback     m_callback;
        private AcquisitionKind         m_acquisitionKind;
        private AutoResetEvent          m_completedCapture;
        private Boolean                 m_canceled;
        private Int32                   m_active;
        private Int32                   m_progressStep;
        private Int32                   m_progressInterval;
        private Int32                   m_sampleStepSize;
        private Boolean                 m_disposed;
        #region Constructors
        /// <summary>
        /// Create an instance of the <see cref="AcquisitionContext"/> class.
        /// </summary>
        public AcquisitionContext()
        {
            m_state = IdleAcquisitionState.Instance;
            m_completedCapture = new AutoResetEvent(false);
            m_store = new AcquisitionStore();
            m_trigger = new Trigger();
            SampleStepSize = 1;
        }
        #endregion
        #region Finalization
        /// <summary>
        /// Dispose of the <see cref="AcquisitionContext"/> class.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Finalizes an instance of the <see cref="AcquisitionContext"/> class
        /// during garbage-collection.
        /// </summary>
        ~AcquisitionContext()
        {
            Dispose(false);
        }
        /// <summary>
        /// From the class' dispose pattern.
        /// </summary>
        protected virtual void Dispose(Boolean disposing)
        {
            if (!m_disposed)
            {
                if (disposing)
                {
                    m_completedCapture.Close();
                }
            }
            m_disposed = true;
        }
        #endregion
        #region Functions
        /// <summary>
        /// Run the given value through the current state object.
        /// </summary>
        /// <param name="value">
        /// Value to be processed.
        /// </param>
        /// <returns>
        /// Processed value.
        /// </returns>
        public Double Process(Double value)
        {
            return m_state.Process(this, value);
        }
        /// <summary>
        /// Attempt to start the current acquisition context.
        /// </summary>
        /// <param name="callback">
        /// Callback function is instantiated with the record index and
        /// count that has been acquired.
        /// </param>
        /// <exception cref="InvalidOperationException">
        /// Acquisition already in progress.
        /// </exception>
        public void Start(AcquisitionCallback callback)
        {
            if (callback == null)
            {
                throw new ArgumentNullException("callback");
            }
            if (!SetActive())
            {
                throw new InvalidOperationException();
            }
            Callback                    = callback;
            Canceled                    = false;
            Store.Initialize();
            ProgressStep                = ProgressInterval;
            State                       = StartingAcquisitionState.Instance;
        }
        /// <summary>
        /// Stop an acquisition, if in progress.
        /// <note type="caution">This method blocks until the acquisition terminates.</note>
        /// </summary>
        public void Stop()
        {
            if (ClearActive())
            {
                CompletedCapture.WaitOne();
            }
        }
        #endregion
        #region Properties
        /// <summary>
        /// Thread blocking event when capture is complete / terminated.
        /// </summary>
        public AutoResetEvent CompletedCapture
        {
            get
            {
                return m_completedCapture;
            }
        }
        /// <summary>
        /// Set a flag designating acquisition as in progress.
        /// </summary>
        public Boolean SetActive()
        {
            return (Interlocked.Exchange(ref m_active, 1) == 0);
        }
        /// <summary>
        /// Clear a flag designating acquisition as in progress.
        /// </summary>
        public Boolean ClearActive()
        {
            return (Interlocked.Exchange(ref m_active, 0) == 1);
        }
        /// <summary>
        /// Indicates if an acquisition is currently being made.
        /// </summary>
        public Boolean IsActive
        {
            get
            {
                return (m_active != 0);
            }
        }
        /// <summary>
        /// Get or set the acquisition kind (normal, ascend or descend).
        /// </summary>
        public AcquisitionKind AcquisitionKind
        {
            get
            {
                return m_acquisitionKind;
            }
            set
            {
                if (IsActive)
                {
                    throw new InvalidOperationException();
                }
                else
                {
                    m_acquisitionKind = value;
                }
            }
        }
        /// <summary>
        /// Get or set the delegate for signalling an acquisition event.
        /// </summary>
        public AcquisitionCallback Callback
        {
            get
            {
                return m_callback;
            }
            private set
            {
                m_callback = value;
            }
        }
        /// <summary>
        /// Get or set the current state of the acquisition.
        /// </summary>
        public AcquisitionState State
        {
            get
            {
                return m_state;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                else
                {
                    m_state = value;
#if TRACE
                    Trace.WriteLine("State is: " + m_state.ToString());
#endif
                }
            }
        }
        /// <summary>
        /// Stores the data buffer and related events (e.g. trigger events).
        /// </summary>
        public AcquisitionStore Store
        {
            get
            {
                return m_store;
            }
        }
        /// <summary>
        /// Trigger that is applied during progression of acquisition.
        /// </summary>
        /// <exception cref="InvalidOperationException">Attempt inside acquisition.</exception>
        /// <exception cref="ArgumentNullException">Value is null.</exception>
        public Trigger Trigger
        {
            get
            {
                return m_trigger;
            }
            set
            {
                if (IsActive)
                {
                    throw new InvalidOperationException();
                }
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                m_trigger = value;
            }
        }
        /// <summary>
        /// Get or set flag indicating that the acquisition has been canceled
        /// (premature termination).
        /// </summary>
        public Boolean Canceled
        {
            get
            {
                return m_canceled;
            }
            set
            {
                m_canceled = value;
            }
        }
        /// <summary>
        /// Get or set the current step of progression.
        /// </summary>
        public Int32 ProgressStep
        {
            get
            {
                return m_progressStep;
            }
            set
            {
                m_progressStep = value;
            }
        }
        /// <summary>
        /// Get or set the interval at which the delegate is executed.
        /// </summary>
        public Int32 ProgressInterval
        {
            get
            {
                return m_progressInterval;
            }
            set
            {
                if (value <= 0)
                {
                    String message = XLLaserSystem.Properties.Resources.ArgumentOutOfRange_PosNum;
                    throw new ArgumentOutOfRangeException("value", message);
                }
                else
                {
                    m_progressInterval = value;
                }
            }
        }
        /// <summary>
        /// Get or set the sample step size (the rate at which samples are recorded).
        /// A value of one implied every sample is recorded.
        /// </summary>
        public Int32 SampleStepSize
        {
            get
            {
                return m_sampleStepSize;
            }
            set
            {
                if (value < 0)
                {
                    String message = XLLaserSystem.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum;
                    throw new ArgumentOutOfRangeException("value", message);
                }
                else
                {
                    m_sampleStepSize = value;
                }
            }
        }
        #endregion
    }
}
