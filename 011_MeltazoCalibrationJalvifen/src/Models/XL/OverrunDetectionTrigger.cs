namespace Meltazo.Calibration.Jalvifen.Models.XL
{
	using System.Diagnostics.CodeAnalysis;
	using Devices.XL;

	/// <summary>
	/// Represents a trigger which is designed to detect an overrun
	/// as well as hit the target position.
	/// </summary>
	public class OverrunDetectionTrigger : ITrigger
	{
		/// <summary>
		/// The approach direction kind.
		/// </summary>
		private readonly ApproachDirectionKind m_direction;

		/// <summary>
		/// A value indicating whether this instance is triggered.
		/// </summary>
		private bool m_triggered;

		/// <summary>
		/// A value indicating whether the first threshold has been reached. 
		/// The first threshold is used to verify whether the overrun
		/// threshold has been detected.
		/// </summary>
		private bool m_firstThresholdReached;

		/// <summary>
		/// The first threshold used to test whether we have been close enough to
		/// test for the trigger.
		/// </summary>
		private readonly double m_firstThreshold;

		/// <summary>
		/// The second threshold.
		/// </summary>
		private readonly double m_secondThreshold;

		/// <summary>
		/// The initial factor.
		/// </summary>
		private double InitialFactor = 0.7;

		/// <summary>
		/// The secondary factor.
		/// </summary>
		private double SecondaryFactor = 0.4;

		/// <summary>
		/// Initialises a new instance of the <see cref="OverrunDetectionTrigger"/> class.
		/// </summary>
		/// <param name="target">The target.</param>
		/// <param name="overrun">The overrun.</param>
		/// <param name="direction">The direction.</param>
		public OverrunDetectionTrigger( double target, double overrun, ApproachDirectionKind direction )
		{
			if (direction == ApproachDirectionKind.Reverse)
			{
				// Moving in the negative direction, the reading must first pass 0.7 of the overrun
				// beyond the target and then return within 0.4 of it. For target 100 and overrun
				// 10 the thresholds are 93 and 96.
				m_firstThreshold = target - ( InitialFactor * overrun );
				m_secondThreshold = target - ( SecondaryFactor * overrun );
			}
			else
			{
				// Positive case with the same numbers: the thresholds are 107, then back down to
				// 104.
				m_firstThreshold = target + ( InitialFactor * overrun );
				m_secondThreshold = target + ( SecondaryFactor * overrun );
			}
			m_direction = direction;
		}

        /// <summary>
        /// Triggereds the value.
        /// </summary>
        /// <value>The triggered value.</value>
        /// <remarks>This method does not return a meaningful value. Any readings taken whilst detecting 
        /// an overrun are discarded.</remarks>
        public double TriggeredValue
        {
            get
            {
                // Always returns zero; readings taken during overrun detection are not recorded.
                return 0;
            }
        }

        /// <summary>
        /// Determines whether [is trigger detected] [the specified frame].
        /// </summary>
        /// <param name="frame">The frame.</param>
        /// <returns><c>true</c> if the trigger point is detected with the supplied frame; otherwise <c>false</c> </returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public bool IsTriggerDetected( LaserFrame frame )
		{
			Guard.ArgumentNotNull( frame, nameof(frame) );
			return IsTriggerDetected( frame.LatestReading );
		}

		/// <summary>
		/// Determines whether [is trigger detected] [the specified value].
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns><c>true</c> if the trigger point is detected with the supplied value; otherwise <c>false</c> </returns>
		public bool IsTriggerDetected( double value )
		{
			if ( m_triggered )
			{
				return true;
			}

			// Negative direction
			if ( m_direction == ApproachDirectionKind.Reverse )
			{
				if ( !m_firstThresholdReached )
				{
                    // The return check is not made on the frame that first reaches the outer
                    // threshold; it starts on the next frame.
                    m_firstThresholdReached = value <= m_firstThreshold;
				}
				else
				{
                    // Fires once the reading comes back toward the target past the second
                    // threshold, and stays latched.
                    if(value >= m_secondThreshold)
                    {
                        m_triggered = true;
					    return true;
                    }
				}
			}
			else // Positive direction
			{
				if ( !m_firstThresholdReached )
				{
					m_firstThresholdReached = value >= m_firstThreshold;
				}
				else
				{
                    if(value <= m_secondThreshold)
                    {
                        m_triggered = true;
					    return true;
                    }
				}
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
