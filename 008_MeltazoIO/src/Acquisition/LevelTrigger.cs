/*
 * Fires while a sample is strictly above or strictly below a fixed level. It keeps no history, so
 * each sample is judged on its own once the base class has armed the trigger.
 */
using System.Threading;

namespace Meltazo.IO.Acquisition
{
	public class LevelTrigger : Trigger
	{
		#region Constructors
		/// <summary>
		/// Uses level 0.0 and no latching.
		/// </summary>
		public LevelTrigger(TriggerLevelKind levelKind)
			: this(levelKind, 0.0, false)
		{
		}

		public LevelTrigger(TriggerLevelKind levelKind, double level)
			: this(levelKind, level, false)
		{
		}

		public LevelTrigger(TriggerLevelKind levelKind, double level, bool latches)
			: this(levelKind, level, latches, null)
		{
		}

		public LevelTrigger(TriggerLevelKind levelKind, double level, bool latches, TriggerDetectedCallback userCallback)
			: base(latches, userCallback)
		{
			if (double.IsNaN(level))
			{
				throw new System.ArgumentOutOfRangeException("level");
			}

			this.m_level = level;
			this.m_levelKind = levelKind;
		}

		#endregion

		#region Methods
		#region InternalIsTriggerDetected
		protected override bool InternalIsTriggerDetected(double value)
		{
			// NaN samples never fire.
			if (double.IsNaN(value))
			{
				return false;
			}

			switch (this.TriggerLevelKind)
			{
				case TriggerLevelKind.HigherThan:
					// The comparison is strict, so a sample equal to the level does not fire.
					return value > this.Level;

				// LowerThan and any other level kind land here, also with a strict comparison.
				default:
					return value < this.Level;
			}

		}


		#endregion


		#endregion

		#region Properties

		public TriggerLevelKind TriggerLevelKind
		{
			get
			{
				return this.m_levelKind;
			}
			set
			{
				this.m_levelKind = value;
			}
		}

		public double Level
		{
			get
			{
				// Comparing and exchanging with 0.0 leaves the value unchanged and reads it
				// atomically.
				return Interlocked.CompareExchange(ref this.m_level, 0.0, 0.0);
			}
			set
			{
				if (double.IsNaN(value))
				{
					throw new System.ArgumentOutOfRangeException("value");
				}

				Interlocked.Exchange(ref this.m_level, value);
			}
		}

		#endregion

		#region Variables
		TriggerLevelKind m_levelKind;
		double m_level;
		#endregion
	}
}
