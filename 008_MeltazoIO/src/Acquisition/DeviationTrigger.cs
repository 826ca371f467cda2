/*
 * Wraps another trigger and shifts every sample by a fixed target before passing it on, so the
 * inner trigger's level is measured relative to that target. All state and arming are handled by
 * the inner trigger, and every other member forwards to it.
 */
using System;

namespace Meltazo.IO.Acquisition
{
	public class DeviationTrigger : ITrigger
	{
		#region Constructors
		/// <summary>
		/// A target of zero passes samples to the inner trigger unchanged.
		/// </summary>
		public DeviationTrigger(ITrigger trigger)
			: this(trigger, 0.0)
		{
		}

		public DeviationTrigger(ITrigger trigger, double target)
		{
			if (trigger == null)
			{
				throw new ArgumentNullException("trigger");
			}

			this.m_trigger = trigger;
			this.m_target = target;
		}

		#endregion

		#region Properties
		public double Target
		{
			get
			{
				return this.m_target;
			}
		}

		#endregion

		#region ITrigger Members
		public bool Latches
		{
			get
			{
				return this.m_trigger.Latches;
			}
		}

		public bool Triggered
		{
			get
			{
				return this.m_trigger.Triggered;
			}
		}

		public double TriggerValue
		{
			get
			{
				return this.m_trigger.TriggerValue;
			}
		}

		public bool Error
		{
			get
			{
				return this.m_trigger.Error;
			}
		}
		public bool Armed
		{
			get
			{
				return this.m_trigger.Armed;
			}
		}
		public void Arm()
		{
			this.m_trigger.Arm();
		}

		public void Disarm()
		{
			this.m_trigger.Disarm();
		}

		public bool IsTriggerDetected(double value)
		{
			// With a target of 5.0, a sample of 7.0 reaches the inner trigger as 2.0.
			value -= this.Target;

			return this.m_trigger.IsTriggerDetected(value);
		}

		public void RequestTrigger()
		{
			this.m_trigger.RequestTrigger();
		}

		#endregion

		#region Variables
		readonly double m_target;
		ITrigger m_trigger;
		#endregion
	}
}
