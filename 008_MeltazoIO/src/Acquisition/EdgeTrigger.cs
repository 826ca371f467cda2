/*
 * Fires when successive samples cross a level in the chosen direction. It keeps the previous
 * sample between calls, so detection depends on the order in which samples are fed in. The base
 * class resets this history through the Arming hook and calls the detection method only while
 * armed.
 */
using System;
using System.Threading;

namespace Meltazo.IO.Acquisition
{
	public class EdgeTrigger : Trigger
	{
		#region Constructors
		public EdgeTrigger(TriggerSlopeKind slopeKind, double level)
			: this(slopeKind, level, false)
		{
		}

		public EdgeTrigger(TriggerSlopeKind slopeKind, double level, bool latches)
			: this(slopeKind, level, latches, null)
		{
		}

		public EdgeTrigger(TriggerSlopeKind slopeKind, double level, bool latches, TriggerDetectedCallback userCallback)
			: base(latches, userCallback)
		{
			if (Double.IsNaN(level))
			{
				throw new ArgumentOutOfRangeException("level");
			}

			this.m_level = level;
			this.m_slopeKind = slopeKind;
			this.m_lastValue = Double.NaN;
		}

		#endregion

		#region Methods

		/// <summary>
		/// Clearing the previous sample means the first sample after arming can never fire, because
		/// there is nothing yet to compare it with.
		/// </summary>
		protected override void Arming()
		{
			this.m_lastValue = Double.NaN;

			base.Arming();
		}

		#region InternalIsTriggerDetected

		protected override bool InternalIsTriggerDetected(double value)
		{
			// The current sample is stored before the checks, so a NaN sample also becomes the
			// history and blocks detection on the next call.
			double lastValue = this.m_lastValue;
			this.m_lastValue = value;

			if (double.IsNaN(lastValue) || double.IsNaN(value))
			{
				return false;
			}

			switch (this.TriggerSlopeKind)
			{
				case TriggerSlopeKind.Rising:
					// With level 1.0, going from 0.5 to 1.0 fires, but going from 1.0 to 1.5 does
					// not, because the previous sample is not below the level.
					return (lastValue < this.Level) && (value >= this.Level);

				case TriggerSlopeKind.Falling:
					return (lastValue > this.Level) && (value <= this.Level);

				// Covers Either and any other slope value, and fires on a crossing in either
				// direction.
				default:
					double level = this.Level;
					return ((lastValue < level) && (value >= level)) || ((lastValue > level) && (value <= level));
			}
		}

		#endregion

		#endregion

		#region Properties
		public TriggerSlopeKind TriggerSlopeKind
		{
			get
			{
				return this.m_slopeKind;
			}
			set
			{
				this.m_slopeKind = value;
			}
		}

		public double Level
		{
			get
			{
				// Comparing and exchanging 0.0 with 0.0 leaves the field unchanged and returns it
				// as one atomic read of the double.
				return Interlocked.CompareExchange(ref this.m_level, 0.0, 0.0);
			}
			set
			{
				if (double.IsNaN(value))
				{
					throw new ArgumentOutOfRangeException("level");
				}

				// The constructor rejects NaN as well, so the level is never NaN.
				Interlocked.Exchange(ref this.m_level, value);
			}
		}

		#endregion

		#region Variables
		TriggerSlopeKind m_slopeKind;
		double m_level;
		double m_lastValue;
		#endregion
	}
}
