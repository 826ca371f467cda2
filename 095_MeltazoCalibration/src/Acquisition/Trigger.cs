namespace Meltazo.Calibration.Acquisition
{
	public class Trigger
	{
		public Trigger()
		{ }

		/// <summary>
		/// Arms the event trigger.
		/// </summary>
		public virtual void Arm()
		{
			// Rearming clears both the trigger latch and its error.
			Triggered = false;
			Error = false;
		}

		/// <summary>
		/// Returns true if trigger is detected.
		/// </summary>
		public virtual bool IsTriggerDetected(double value)
		{
			// TriggerValue is only updated on a detected trigger, so it keeps the sample that
			// fired.
			if(Triggered)
			{
				TriggerValue = value;
			}
			return Triggered;
		}

		/// <summary>
		/// Forces a trigger; the latch stays set until Arm is called again.
		/// </summary>
		public virtual void RequestTrigger()
		{
			Triggered = true;
		}

		/// <summary>
		/// Disarms an active trigger.
		/// </summary>
		public virtual void Disarm()
		{
		}

		public bool Triggered
		{
			get
			{
				return m_triggered;
			}
			protected set
			{
				m_triggered = value;
			}
		}

		public double TriggerValue
		{
			get
			{
				return m_triggerValue;
			}
			protected set
			{
				m_triggerValue = value;
			}
		}

		public bool Error
		{
			get
			{
				return m_error;
			}
			protected set
			{
				m_error = value;
			}
		}

		bool m_triggered;

		double m_triggerValue;

		bool m_error;
	}
}
