namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using Devices.XL;

	/// <summary>
	/// Represents a trigger which waits for the reading to dwell at the target position within a stability
	/// factor for the desired number of readings.
	/// </summary>
	public class Trigger : ITrigger
	{
		/// <summary>
		/// The target that we are comparing with to check whether we are sufficiently 'stable'
		/// </summary>
		private readonly double m_target;

		/// <summary>
		/// The settings associated with the trigger.
		/// </summary>
		private readonly TriggerSettings m_settings;

		/// <summary>
		/// The stability buffer.
		/// </summary>
		private StabilityBuffer m_stability;

		/// <summary>
		/// The triggered predicate
		/// </summary>
		private bool m_triggered;

		/// <summary>
		/// The missed trigger detection enabled predicate
		/// </summary>
		private bool m_missedTriggerDetectionEnabled;

		/// <summary>
		/// Initialises a new instance of the <see cref="Trigger"/> class.
		/// </summary>
		/// <param name="target">The target.</param>
		/// <param name="samplingRate">The sampling rate in Hz.</param>
		/// <param name="settings">The trigger settings</param>
		/// <param name="progress">The progress reporting interface.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
		public Trigger( double target, double samplingRate, TriggerSettings settings, IProgress<double> progress )
		{
			Guard.ArgumentNotNull( settings, nameof(settings) );

			m_target = target;
			m_settings = settings;

			int readingMaxCount = 100; // Number of readings to be used for calculation limit is 100.

			// For example 2 s at 1000 Hz gives 2000 readings, above the limit of 100, so the dwell
			// uses 100 readings, taking every 20th in-band frame.
			double readingCount = Math.Ceiling(settings.TriggerDwell * samplingRate);
			double factor = 1;

			if(readingCount > readingMaxCount)
			{
				factor = readingCount / readingMaxCount;
				readingCount = readingMaxCount;
			}

			// Without any downsampling the factor is one, so every in-band frame is checked
			// unless the reading count is capped.
			DownsamplingCount = (int)Math.Ceiling(factor);

			m_stability = new StabilityBuffer(m_settings.TriggerStability, readingCount, progress);
		}

		/// <summary>
		/// Gets the triggered value.
		/// </summary>
		/// <value>The triggered value.</value>
		public double TriggeredValue { get; private set; }

		/// <summary>
		/// Gets count of triggered frames.
		/// </summary>
		/// <value>Count of triggered frames.</value>
		private readonly int DownsamplingCount;

		/// <summary>
		/// Gets or Sets current number of triggered frames.
		/// </summary>
		/// <value>Count of current triggered frame.</value>
		private int m_frameCount = 0;

		/// <summary>
		/// Determines whether the trigger detected in the specified frame
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns><c>true</c> if a valid trigger has been detected; otherwise <c>false</c> </returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTriggerDetected( LaserFrame frame )
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			if ( m_triggered )
			{
				return true;
			}
			double reading = frame.LatestReading;
			// Leaving the trigger width clears the dwell progress, so a stable dwell must be
			// continuous inside the band.
			if ( Math.Abs( reading - m_target ) > m_settings.TriggerWidth )
			{
				m_stability.Reset();
				return false;
			}
			// Missed-target checks begin only after the reading has entered the band once.
			m_missedTriggerDetectionEnabled = true;

			// Only every DownsamplingCount-th in-band frame goes to the stability buffer.
			if(++m_frameCount < DownsamplingCount)
			{
				return false;
			}

			m_frameCount = 0;
			if(m_stability.CheckStability(reading))
			{
				TriggeredValue = reading;
				m_triggered = true;
				return true;
			}

			return false;
		}

		/// <summary>
		/// Determines whether the target has been missed.
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns><c>true</c> if the trigger point has been missed; otherwise <c>false</c></returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTargetMissed( LaserFrame frame )
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			// trigger disabled
			if ( m_settings.TriggerLimit == 0.0 )
			{
				return false;
			}

			// trigger timer not running
			if ( double.IsNaN( m_settings.TriggerLimit ) )
			{
				return false;
			}

			//Not processed any triggers yet
			if(!m_missedTriggerDetectionEnabled)
			{
				return false;
			}

			// Inclusive: a reading exactly at the limit counts as missed.
			if ( Math.Abs( frame.LatestReading - m_target ) >= m_settings.TriggerLimit )
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Gets a null trigger used to prevent null reference exceptions
		/// </summary>
		public static readonly ITrigger Null = new NullTrigger();

		/// <summary>
		/// A 'NULL' trigger to avoid null references when no trigger
		/// is to be used.
		/// </summary>
		private class NullTrigger : ITrigger
		{
			/// <summary>
			/// Gets the triggered value.
			/// </summary>
			/// <value>The triggered value.</value>
			/// <exception cref="System.InvalidOperationException"></exception>
			public double TriggeredValue
			{
				// Has no value; read it only after IsTriggerDetected returns true, which this
				// trigger never does.
				get { throw new InvalidOperationException(); }
			}

			/// <summary>
			/// Determines whether the trigger detected in the specified frame
			/// </summary>
			/// <param name="frame">The frame.</param>
			/// <returns>
			///   <c>true</c> if a valid trigger has been detected; otherwise <c>false</c>
			/// </returns>
			public bool IsTriggerDetected( LaserFrame frame )
			{
				return false;
			}

			/// <summary>
			/// Determines whether the target has been missed, this trigger doesn't call for any early stopping.
			/// </summary>
			/// <param name="frame">The frame.</param>
			/// <returns><c>false</c> if the trigger point has been missed; otherwise <c>false</c></returns>
			public bool IsTargetMissed( LaserFrame frame )
			{
				return false;
			}
		}
	}
}
