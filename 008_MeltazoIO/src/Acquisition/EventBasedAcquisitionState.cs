/*
 * Event-based capture. Each time the start trigger fires, its TriggerValue rather than the raw
 * input is appended as one post-trigger sample. A double trigger adds the DoubleTrigger error
 * kind, and the run completes once the context reports completion. The input is always returned
 * unchanged.
 */
using System;


namespace Meltazo.IO.Acquisition {
	internal sealed class EventBasedAcquisitionState : AcquisitionState {
		EventBasedAcquisitionState() {
		}

		public static AcquisitionState Instance {
			get { return m_state; }
		}

		public override double Process(AcquisitionContext context, double value) {
			if (context.StartTrigger.IsTriggerDetected(value)) {
				context.Store.AddValueToPostTrigger(context.StartTrigger.TriggerValue);

				if (context.StartTrigger.Error) {
					context.Store.AddErrorKinds(AcquisitionErrorKinds.DoubleTrigger);
				}

				if (context.IsAcquisitionComplete) {
					OnCaptureCompleted(context);
				}
			}

			// The IsBusy check stops a Progress callback after this same sample completed the run.
			if (context.IsBusy && (--context.ProgressStep <= 0)) {
				context.ProgressStep = context.ProgressInterval;
				context.Callback(AcquisitionNotification.Progress);
			}

			return base.Process(context, value);
		}

		#region Data
		static AcquisitionState m_state = new EventBasedAcquisitionState();
		#endregion
	}
}
