using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;
using System;


namespace Meltazo.IO.Acquisition {
	/// <summary>
	/// Puts the acquisition engine at the end of a filter chain, capturing the filtered values and
	/// exposing capture settings and results.
	/// </summary>
	public class AcquisitionDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="AcquisitionDecorator"/> class.
		/// </summary>
		/// <param name="inputFrequency">The input frequency.</param>
		/// <param name="filter">The filter.</param>
		public AcquisitionDecorator(double inputFrequency, ChannelFilter filter) : base(filter) {
			m_inputFrequency = inputFrequency;
			m_context = new AcquisitionContext();
			// Progress is reported about ten times per second of input; for example, 1000 Hz gives
			// an interval of 100 samples. The int cast applies before the division, and an input
			// frequency below 10 gives 0, which ProgressInterval rejects with an exception.
			m_context.ProgressInterval = (int) m_inputFrequency / 10;
			// The step size starts at 1, so the initial requested rate equals the input frequency.
			m_requestedSampleRate = ActualSampleRate;
		}
		#endregion

		#region Overridables
		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// The engine stores the output of the wrapped filter, and its return value passes on
			// to the caller.
			value = base.Process(value);
			return m_context.Process(value);
		}
		#endregion

		#region Operations
		/// <summary>
		/// Reads the specified buffer.
		/// </summary>
		/// <param name="buffer">The buffer.</param>
		/// <param name="bufferOffset">The buffer offset.</param>
		/// <param name="waveformOffset">The waveform offset.</param>
		/// <param name="count">The count.</param>
		/// <returns></returns>
		public int Read(double[] buffer, int bufferOffset, int waveformOffset, int count) {
			// Counts and offsets are in stored samples, with the pre-trigger samples first and
			// then the post-trigger samples.
			return m_context.Store.Read(buffer, bufferOffset, waveformOffset, count);
		}

		/// <summary>
		/// Starts the specified callback.
		/// </summary>
		/// <param name="callback">The callback.</param>
		public void Start(AcquisitionCallback callback) {
			// Throws InvalidOperationException unless the engine is idle.
			m_context.Start(callback);
		}

		/// <summary>
		/// Adds the error kinds.
		/// </summary>
		/// <param name="errorKinds">The error kinds.</param>
		public void AddErrorKinds(AcquisitionErrorKinds errorKinds) {
			m_context.Store.AddErrorKinds(errorKinds);
		}

		/// <summary>
		/// Cancels this instance.
		/// </summary>
		public void Cancel() {
			m_context.Cancel();
		}
		#endregion

		#region Access
		/// <summary>
		/// Gets a value indicating whether this instance is busy.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is busy; otherwise, <c>false</c>.
		/// </value>
		public bool IsBusy {
			get { return m_context.IsBusy; }
		}

		/// <summary>
		/// Gets or sets the kind of the acquisition.
		/// </summary>
		/// <value>The kind of the acquisition.</value>
		public AcquisitionKind AcquisitionKind {
			get { return m_context.AcquisitionKind; }
			set { m_context.AcquisitionKind = value; }
		}

		/// <summary>
		/// Gets the count of the number of pre-trigger samples captured.
		/// </summary>
		/// <value>The pre trigger count.</value>
		public int PreTriggerCount {
			get { return m_context.Store.PreTriggerCount; }
		}

		/// <summary>
		/// Gets the count of the number of post-trigger samples captured.
		/// </summary>
		/// <value>The post trigger count.</value>
		public int PostTriggerCount {
			get { return m_context.Store.PostTriggerCount; }
		}

		/// <summary>
		/// Gets the count of the number of samples captured (including pre- and post-trigger data).
		/// </summary>
		/// <value>The record count.</value>
		public int RecordCount {
			get { return m_context.Store.RecordCount; }
		}

		/// <summary>
		/// Gets or sets the maximum number of pre-trigger samples to be captured.
		/// </summary>
		/// <value>The pre trigger length.</value>
		public int PreTriggerLength {
			get { return m_context.Store.PreTriggerLength; }
			set { m_context.Store.PreTriggerLength = value; }
		}

		/// <summary>
		/// Gets or sets the maximum number of post-trigger samples to be captured.
		/// </summary>
		/// <value>The post trigger length.</value>
		public int PostTriggerLength {
			get { return m_context.Store.PostTriggerLength; }
			set { m_context.Store.PostTriggerLength = value; }
		}

		/// <summary>
		/// Gets the maximum number of samples (including pre- and post-trigger data) to be captured.
		/// </summary>
		/// <value>The length of the record.</value>
		public int RecordLength {
			get { return m_context.Store.RecordLength; }
		}

		/// <summary>
		/// Gets or sets the start trigger.
		/// </summary>
		/// <value>The start trigger.</value>
		public ITrigger StartTrigger {
			get { return m_context.StartTrigger; }
			set { m_context.StartTrigger = value; }
		}

		/// <summary>
		/// Gets or sets the end trigger.
		/// </summary>
		/// <value>The end trigger.</value>
		public ITrigger EndTrigger {
			get { return m_context.EndTrigger; }
			set { m_context.EndTrigger = value; }
		}

		/// <summary>
		/// Gets or sets the requested sample rate.
		/// </summary>
		/// <value>The requested sample rate.</value>
		/// <exception cref="System.InvalidOperationException"></exception>
		/// <exception cref="System.ArgumentOutOfRangeException">sampleStepSize</exception>
		public double RequestedSampleRate {
			get { return m_requestedSampleRate; }

			set {
				if (IsBusy) {
					throw new InvalidOperationException();
				}

				// Rounds the input frequency divided by the requested rate to the nearest whole
				// step. Example: input 1000 Hz and request 300 Hz give 3.83, which rounds to a
				// step of 4 and an actual rate of 250 Hz.
				int sampleStepSize = (int) ((m_inputFrequency / value) + 0.5);

				// A requested rate more than twice the input frequency rounds the step to 0 and is
				// rejected here.
				if (sampleStepSize <= 0) {
					throw new ArgumentOutOfRangeException("sampleStepSize");
				}

				// The requested rate is kept as given; ActualSampleRate reports the rate the whole
				// step really achieves.
				m_requestedSampleRate = value;
				// The step takes effect as the store's downsampling factor only on the next
				// time-based Start.
				m_context.SampleStepSize = sampleStepSize;
			}
		}

		/// <summary>
		/// Gets the actual sample rate.
		/// </summary>
		/// <value>The actual sample rate.</value>
		public double ActualSampleRate {
			// Example: input 1000 Hz with a step of 4 gives 250 Hz.
			get { return m_inputFrequency/m_context.SampleStepSize; }
		}

		/// <summary>
		/// Gets the source sample rate.
		/// </summary>
		/// <value>The source sample rate.</value>
		public double SourceSampleRate {
			get { return m_inputFrequency; }
		}

		/// <summary>
		/// Gets a value indicating whether this instance is canceled.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is canceled; otherwise, <c>false</c>.
		/// </value>
		public bool Canceled {
			get { return m_context.Canceled; }
		}

		/// <summary>
		/// Gets a value indicating whether an error has been generated.
		/// </summary>
		/// <value>
		///     <c>true</c> if an error has been generated; otherwise, <c>false</c>.
		/// </value>
		public bool Error {
			// True after NaN samples, buffer overflow or errors added by the caller.
			get { return m_context.Store.Error; }
		}

		/// <summary>
		/// Gets the error kinds.
		/// </summary>
		/// <value>The error kinds.</value>
		public AcquisitionErrorKinds ErrorKinds {
			get { return m_context.Store.ErrorKinds; }
		}
		#endregion

		#region Data
		double m_requestedSampleRate;
		private double m_inputFrequency;
		AcquisitionContext m_context;
		#endregion
	}
}
