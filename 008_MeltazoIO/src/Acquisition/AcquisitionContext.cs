/*
 * Holds the state shared by one acquisition run and forwards Process, Start and Cancel to
 * whichever AcquisitionState object is current. Behaviour changes by swapping State rather than by
 * branching here. The state objects read and update the triggers, the store, the progress counter
 * and the cancel flag through this object, and they report through the callback given to Start. A
 * new context starts idle, with a fresh store, a plain Trigger as its start trigger, no end
 * trigger and a sample step size of one.
 */
using System;


namespace Meltazo.IO.Acquisition {
	internal class AcquisitionContext {
		public AcquisitionContext() {
			m_state = IdleAcquisitionState.Instance;
			m_store = new AcquisitionStore();
			m_startTrigger = new Trigger();
			m_sampleStepSize = 1;
		}

		#region Operations
		/// <summary>
		/// The current state receives this context, so while handling this sample it may replace
		/// State, and the next sample then goes to the new state.
		/// </summary>
		public double Process(double value) {
			return m_state.Process(this, value);
		}

		public void Start(AcquisitionCallback callback) {
			State.Start(this, callback);
		}

		public void Cancel() {
			State.Cancel(this);
		}

		public void SetCallback(AcquisitionCallback value) {
			m_callback = value;
		}

		/// <summary>
		/// The delegate is copied to a local before the null check, so a SetCallback(null) between
		/// the check and the call cannot make the call fail.
		/// </summary>
		public void Callback(AcquisitionNotification state) {
			AcquisitionCallback callback = m_callback;

			if (callback != null) {
				callback(state);
			}
		}
		#endregion

		#region Access
		#region Properties
		public bool IsBusy {
			// Compared by reference against the idle singleton, so every other state counts as
			// busy.
			get { return State != IdleAcquisitionState.Instance; }
		}

		public AcquisitionKind AcquisitionKind {
			get { return m_acquisitionKind; }
			set { m_acquisitionKind = value; }
		}

		public AcquisitionState State {
			get { return m_state; }

			set {
				if (value == null) {
					throw new ArgumentNullException("value");
				}
				m_state = value;
			}
		}

		public AcquisitionStore Store {
			get { return m_store; }
		}

		/// <summary>
		/// With an end trigger, either a full store or a fired end trigger ends the run. Without
		/// one, only the store decides.
		/// </summary>
		public bool IsAcquisitionComplete {
			get {
				if (m_endTrigger == null) {
					return m_store.IsAcquisitionComplete;
				} else {
					return m_store.IsAcquisitionComplete || m_endTrigger.Triggered;
				}
			}
		}

		public ITrigger StartTrigger {
			get { return m_startTrigger; }
			set { m_startTrigger = value; }
		}

		public ITrigger EndTrigger {
			get { return m_endTrigger; }
			set { m_endTrigger = value; }
		}

		public bool Canceled {
			get { return m_canceled; }
			set { m_canceled = value; }
		}

		public int ProgressStep {
			get { return m_progressStep; }
			set { m_progressStep = value; }
		}

		public int ProgressInterval {
			get { return m_progressInterval; }
			set {
				if (value <= 0) {
					throw new ArgumentOutOfRangeException("value");
				}
				m_progressInterval = value;
			}
		}

		public int SampleStepSize {
			get { return m_sampleStepSize; }
			set {
				if (value < 0) {
					throw new ArgumentOutOfRangeException("value");
				}
				m_sampleStepSize = value;
			}
		}
		#endregion
		#endregion

		#region Data
		ITrigger m_startTrigger;
		ITrigger m_endTrigger;
		volatile AcquisitionState m_state;
		AcquisitionStore m_store;
		AcquisitionCallback m_callback;
		AcquisitionKind m_acquisitionKind;
		bool m_canceled;
		int m_progressStep;
		int m_progressInterval;
		int m_sampleStepSize;
		#endregion
	}
}
