/*
 * Base trigger that manages the armed, triggered and latched state and invokes the user callback.
 * Subclasses supply the detection test and the arming and disarming hooks. Used directly, it fires
 * only after RequestTrigger has been called. Arm must be called before samples are fed, because a
 * disarmed trigger never runs its detection test.
 */
using System.Threading;

namespace Meltazo.IO.Acquisition
{
	public class Trigger : ITrigger
	{
		#region Constructors

		public Trigger()
			: this(false)
		{
		}

		public Trigger(bool latches)
			: this(latches, null)
		{
		}

		public Trigger(bool latches, TriggerDetectedCallback userCallback)
		{
			this.m_latches = latches;
			this.m_userCallback = userCallback;
		}

		#endregion

		#region Methods

		#region Arming
		protected virtual void Arming()
		{
		}
		#endregion

		#region Disarming
		protected virtual void Disarming()
		{
		}
		#endregion

		#region InternalIsTriggerDetected
		/// <summary>
		/// The exchange clears the request as it reads it, so one request produces exactly one
		/// detection and records the sample that caused it.
		/// </summary>
		protected virtual bool InternalIsTriggerDetected(double value)
		{
			if (Interlocked.Exchange(ref this.m_requestTrigger, 0) == 1)
			{
				this.TriggerValue = value;
				return true;
			}
			return false;
		}

		#endregion

		#region OnTriggerDetected
		/// <summary>
		/// Runs synchronously on the thread that called IsTriggerDetected.
		/// </summary>
		void OnTriggerDetected()
		{
			if (this.m_userCallback != null)
			{
				this.m_userCallback(this);
			}
		}

		#endregion

		#endregion

		#region Properties
		public bool Latches
		{
			get
			{
				return this.m_latches;
			}
		}

		public bool Triggered
		{
			get
			{
				return this.m_triggered;
			}
			private set
			{
				this.m_triggered = value;
			}
		}

		public double TriggerValue
		{
			get
			{
				return this.m_triggerValue;
			}
			protected set
			{

				this.m_triggerValue = value;
			}
		}

		public bool Error
		{
			get
			{
				return this.m_error;
			}
			protected set
			{
				this.m_error = value;
			}
		}
		public bool Armed
		{
			get
			{
				return this.m_armed;
			}
		}
		#endregion

		#region ITrigger Members

		/// <summary>
		/// The subclass hook runs first, and then all state is cleared, including any trigger
		/// request made before arming.
		/// </summary>
		public void Arm()
		{
			this.Arming();

			this.m_triggered = false;
			this.m_error = false;
			this.m_armed = true;
			this.m_requestTrigger = 0;
			this.m_triggerValue = double.NaN;
		}

		public void Disarm()
		{
			this.Disarming();

			this.m_armed = false;
		}

		public bool IsTriggerDetected(double value)
		{
			// Once a latching trigger has fired, it keeps returning true without testing the
			// sample or calling the callback again.
			if (this.Latches && this.Triggered)
			{
				return true;
			}

			// The short-circuit skips the detection test while disarmed, so a subclass's sample
			// history, such as the previous value kept by the edge trigger, is not updated then.
			this.Triggered = this.Armed && this.InternalIsTriggerDetected(value);

			// A non-latching trigger calls the callback on every sample that passes the test.
			if (this.Triggered)
			{
				this.OnTriggerDetected();
			}

			return this.Triggered;
		}

		public void RequestTrigger()
		{
			this.m_requestTrigger = 1;
		}


		#endregion

		#region Variables

		bool m_triggered;
		bool m_error;
		bool m_armed;
		int m_requestTrigger;
		double m_triggerValue;
		bool m_latches;
		TriggerDetectedCallback m_userCallback;

		#endregion
	}
}
