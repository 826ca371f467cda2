namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Threading;
	using Devices.XL;

	/// <summary>
	/// Represents a trigger which takes place after a number of records have been received
	/// </summary>
	public class TimeBasedTrigger : ITrigger
	{
	    private volatile bool m_triggered;
		[SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
		private IProgress<double> m_progress;
		/// <summary>
		/// Starts at -2 so that the first report is always passed on.
		/// </summary>
		private double m_previousProgress = -2;

		/// <summary>
		/// Initialises a new instance of the <see cref="TimeBasedTrigger"/> class.
		/// </summary>
		/// <param name="triggerPeriod">The trigger period in seconds.</param>
		/// <param name="samplingRate">The sampling rate in Hz.</param>
		/// <param name="progress">The progress reporting interface.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
		public TimeBasedTrigger( double triggerPeriod, double samplingRate, System.IProgress<double> progress )
		{
			Guard.ArgumentNotNull( progress, nameof(progress) );

			m_progress = progress;
			// Rounds up, for example 2.5 s at 3 Hz gives ceil(7.5) = 8 frames. A zero period fires
			// on the first frame.
			TriggerRepeatCount = (int) Math.Ceiling( triggerPeriod * samplingRate );
		}

		/// <summary>
		/// Gets the trigger repeat count.
		/// </summary>
		/// <value>The trigger repeat count.</value>
		private readonly int TriggerRepeatCount;

		/// <summary>
		/// Gets or sets the number of records received since the trigger was initiated.
		/// </summary>
		/// <value>The trigger count.</value>
		private int m_triggerCount;

		/// <summary>
		/// The value during the trigger.
		/// </summary>
		private double m_triggeredValue;

		/// <summary>
		/// Triggered value
		/// </summary>
		public double TriggeredValue
		{
			// CompareExchange with equal values performs an atomic read of the double.
			get { return Interlocked.CompareExchange( ref m_triggeredValue, 0, 0 ); }
			set { Interlocked.Exchange( ref m_triggeredValue, value ); }
		}

		/// <summary>
		/// Determines whether [is trigger detected] [the specified frame].
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns><c>true</c>if the trigger point is detected with the supplied frame; otherwise <c>false</c> </returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTriggerDetected( LaserFrame frame )
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			// Once fired the trigger stays latched and keeps returning true.
			if ( m_triggered )
			{
				return true;
			}

			// Counts every frame received, whatever its reading; the value is taken from the frame
			// that reaches the count.
			if ( ++m_triggerCount < TriggerRepeatCount )
			{
				ReportProgress( m_triggerCount * 100.0 / TriggerRepeatCount );
				return false;
			}

			TriggeredValue = frame.LatestReading;
			m_triggered = true;
			ReportProgress( 100 );
			return m_triggered;
		}

		/// <summary>
		/// Determines whether the target has been missed, this trigger method never misses the trigger 
		/// due to it being time based.
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns><c>false</c> this trigger method never misses the trigger due to it being time based.</returns>
		public bool IsTargetMissed( LaserFrame frame )
		{
			return false;
		}

		/// <summary>
		/// Reports the progress.
		/// </summary>
		/// <param name="progress">The progress value.</param>
		private void ReportProgress( double progress )
		{
			// Reports only steps larger than one percent, to limit progress traffic.
			if ( progress - m_previousProgress > 1.0 )
			{
				m_progress.Report( progress );
				m_previousProgress = progress;
			}
		}
	}
}
