/*
 * Detects a crossing of a level between the previous sample and the current one, for rising,
 * falling or either slope. The result is recomputed on every sample rather than latched. The base
 * Trigger then records the value that fired.
 */
using System.Threading;

namespace Meltazo.Calibration.Acquisition
{
	/// <summary>
	/// Edge trigger (with level).
	/// </summary>
	public class EdgeTrigger : Trigger
	{
		public EdgeTrigger()
		{
			// With a NaN level it never fires until a level is set.
			m_lastValue = double.NaN;
			Level = double.NaN;
		}

		public override void Arm()
		{
			// Forgetting the previous sample means at least two samples after arming are needed to
			// fire.
			m_lastValue = double.NaN;
			base.Arm();
		}

		public override bool IsTriggerDetected(double value)
		{
			double level = Level;
			// A NaN in either sample breaks the pair. It is still stored as the previous value, so
			// the next sample cannot fire either.
			if(double.IsNaN(level) || double.IsNaN(m_lastValue) || double.IsNaN(value))
			{
				Triggered = false;
			}
			else
			{
				switch(TriggerSlopeKind)
				{
					case TriggerSlopeKind.Rising:
						// Example at level 2.0: 1.5 then 2.0 fires, but 2.0 then 2.5 does not.
						Triggered = m_lastValue < level &&
									value >= level;
						break;

					case TriggerSlopeKind.Falling:
						Triggered = m_lastValue > level &&
									value <= level;
						break;

					default:
						{
							bool fromBelow = m_lastValue < level &&
											 value >= level;
							bool fromAbove = m_lastValue > level &&
											 value <= level;
							Triggered = fromBelow || fromAbove;
						}
						break;
				}
			}

			m_lastValue = value;
			return base.IsTriggerDetected(value);
		}

		public TriggerSlopeKind TriggerSlopeKind
		{
			get
			{
				return m_slopeKind;
			}
			set
			{
				m_slopeKind = value;
			}
		}

		public double Level
		{
			get
			{
				// Reads and writes the double atomically, since another thread may change the
				// level while samples are processed.
				return Interlocked.CompareExchange(ref m_level, 0.0, 0.0);
			}
			set
			{
				Interlocked.Exchange(ref m_level, value);
			}
		}

		double m_level;

		double m_lastValue;

		TriggerSlopeKind m_slopeKind;
	}
}
