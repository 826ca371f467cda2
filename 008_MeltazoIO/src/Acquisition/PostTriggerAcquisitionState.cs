/*
 * Appends each sample after the trigger until an end trigger fires without error or the store is
 * full, then completes the run. The sample that fires the end trigger is not stored. While the run
 * stays busy, Progress is sent every ProgressInterval samples.
 */
using System;


namespace Meltazo.IO.Acquisition {
	internal sealed class PostTriggerAcquisitionState : AcquisitionState {
		public static AcquisitionState Instance {
			get { return m_state; }
		}

		PostTriggerAcquisitionState() {
		}

		public override double Process(AcquisitionContext context, double value) {
			if (EndTriggerDetected(context, value)) {
				OnCaptureCompleted(context);
			} else {
				context.Store.AddValueToPostTrigger(value);

				if (context.Store.IsAcquisitionComplete) {
					OnCaptureCompleted(context);
				}
			}

			if (context.IsBusy && (--context.ProgressStep <= 0)) {
				context.ProgressStep = context.ProgressInterval;
				context.Callback(AcquisitionNotification.Progress);
			}

			return value;
		}

		bool EndTriggerDetected(AcquisitionContext context, double value) {
			return (context.EndTrigger != null) && context.EndTrigger.IsTriggerDetected(value) && !context.EndTrigger.Error;
		}

		#region Data
		static AcquisitionState m_state = new PostTriggerAcquisitionState();
		#endregion
	}
}
