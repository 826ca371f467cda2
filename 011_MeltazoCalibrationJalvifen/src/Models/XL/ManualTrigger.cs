namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Threading;
	using Devices.XL;
	using Infrastructure;
	using Microsoft.Practices.Prism.PubSubEvents;

	/// <summary>
	/// Represents a trigger which uses manual intervention to activate the trigger.
	/// </summary>
	public class ManualTrigger : ITrigger
	{
		private volatile bool m_triggered;
		private volatile bool m_triggerRequested;

		/// <summary>
		/// The value during the trigger.
		/// </summary>
		private double m_triggeredValue;

		/// <summary>
		/// Initialises a new instance of the <see cref="ManualTrigger"/> class.
		/// </summary>
		/// <param name="eventAggregator">The event aggregator.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public ManualTrigger(IEventAggregator eventAggregator)
		{
			Guard.ArgumentNotNull( eventAggregator, nameof(eventAggregator) );

			// The subscription only sets a flag; the value is captured from the next frame
			// processed.
			eventAggregator.GetEvent<ManualTriggerRequestedEvent>().Subscribe(
				x =>
					{
						m_triggerRequested = true;
					} );
		}

		/// <summary>
		/// Triggered value
		/// </summary>
		public double TriggeredValue
		{
			// Atomic read, since the flags are volatile and the value may be read from another
			// thread.
			get { return Interlocked.CompareExchange( ref m_triggeredValue, 0, 0 ); }
			set { Interlocked.Exchange( ref m_triggeredValue, value ); }
		}

		/// <summary>
		/// Determines whether [is trigger detected] [the specified frame].
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns>
		///   <c>true</c> if the trigger point is detected with the supplied frame; otherwise <c>false</c>
		/// </returns>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTriggerDetected( LaserFrame frame )
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			// Once fired, later requests and frames have no effect.
			if ( m_triggered )
			{
				return true;
			}

			double v = frame.LatestReading;
			// Requests that come before the first frame still count, and the reading of the next
			// frame is used.
			if ( m_triggerRequested )
			{
				TriggeredValue = v;
				m_triggered = true;
			}

			return m_triggered;
		}

		/// <summary>
		/// Determines whether the target has been missed, this trigger method never misses 
		/// due to it being a manual trigger.
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns><c>false</c> this trigger method never misses the trigger due to manual trigger.</returns>
		public bool IsTargetMissed( LaserFrame frame )
		{
			return false;
		}
	}
}
