namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	using System;
	using System.Diagnostics.CodeAnalysis;
	using Devices.XL;

	/// <summary>
	/// Represents a trigger which fires once the reading departs from the first target
	/// by more than the threshold.
	/// </summary>
	public class SignDetectionTrigger : ITrigger
	{
		/// <summary>
		/// The stability offset, i.e. +/- this value to define the 'stability band'
		/// </summary>
		private double m_threshold;

		/// <summary>
		/// The triggered predicate
		/// </summary>
		private bool m_triggered;

		/// <summary>
		/// The first target
		/// </summary>
		private double m_firstTarget;

		/// <summary>
		/// Initialises a new instance of the <see cref="SignDetectionTrigger"/> class.
		/// </summary>
		/// <param name="firstTarget">The first target.</param>
		/// <param name="threshold">The trigger threshold.</param>
		public SignDetectionTrigger( double firstTarget, double threshold )
		{
			m_threshold = threshold;
			m_firstTarget = firstTarget;
		}

		/// <summary>
		/// Gets the triggered value.
		/// </summary>
		/// <value>The triggered value.</value>
		public double TriggeredValue { get; private set; }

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
			// Strictly greater: a departure exactly equal to the threshold does not fire.
			if ( Math.Abs( reading - m_firstTarget ) > m_threshold )
			{
				m_triggered = true;
				// Records the signed offset from the first target, not the raw reading, for
				// example 5.3 with a target of 5 gives 0.3.
				TriggeredValue = reading - m_firstTarget;
				return true;
			}

			return false;
		}

		/// <summary>
		/// Determines whether the target has been missed.
		/// </summary>
		/// <param name="frame">The frame.</param>
		/// <returns><c>false</c> this trigger does not call for any early stopping.</returns>
		public bool IsTargetMissed( LaserFrame frame )
		{
			return false;
		}
	}
}
