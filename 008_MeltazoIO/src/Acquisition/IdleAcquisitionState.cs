/*
 * The resting state between runs. Cancel is a no-op here, and Start prepares the store and chooses
 * the first capture state.
 */
using System;


namespace Meltazo.IO.Acquisition {
	internal sealed class IdleAcquisitionState : AcquisitionState {
		IdleAcquisitionState() {
		}

		public static AcquisitionState Instance {
			get { return m_state; }
		}

		/// <summary>
		/// A time-based run downsamples by SampleStepSize and begins in the pre-trigger state if it
		/// has a start trigger, otherwise in the post-trigger state. An event-based run needs a
		/// start trigger and keeps every event. The store is initialized only after the factor is
		/// set, because Initialize copies it.
		/// </summary>
		public override void Start(AcquisitionContext context, AcquisitionCallback callback) {
			context.Canceled = false;
			context.ProgressStep = context.ProgressInterval;
			context.SetCallback(callback);

			if (context.StartTrigger != null) {
				context.StartTrigger.Arm();
			}

			if (context.EndTrigger != null) {
				context.EndTrigger.Arm();
			}

			if (context.AcquisitionKind == AcquisitionKind.TimeBased) {
				context.Store.DownsamplingFactor = context.SampleStepSize;

				if (context.StartTrigger == null) {
					context.State = PostTriggerAcquisitionState.Instance;
				} else {
					context.State = PreTriggerAcquisitionState.Instance;
				}
			} else {
				if (context.StartTrigger == null) {
					throw new InvalidOperationException();
				}

				context.Store.DownsamplingFactor = 1;
				context.State = EventBasedAcquisitionState.Instance;
			}

			context.Store.Initialize();
			context.Callback(AcquisitionNotification.Started);
		}

		public override void Cancel(AcquisitionContext context) {
		}

		#region Data
		static AcquisitionState m_state = new IdleAcquisitionState();
		#endregion
	}
}
