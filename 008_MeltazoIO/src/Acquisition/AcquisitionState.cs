/*
 * Base for the singleton states of an acquisition run. By default Start is rejected and Process
 * passes the sample through unchanged. Cancel disarms both triggers, marks the context canceled,
 * returns it to idle and sends Canceled.
 */
using System;


namespace Meltazo.IO.Acquisition {
	internal abstract class AcquisitionState {
		protected AcquisitionState() {
		}

		#region Operations
		public virtual void Start(AcquisitionContext context, AcquisitionCallback callback) {
			throw new InvalidOperationException();
		}

		public virtual void Cancel(AcquisitionContext context) {
			if (context.StartTrigger != null) {
				context.StartTrigger.Disarm();
			}

			if (context.EndTrigger != null) {
				context.EndTrigger.Disarm();
			}

			context.Canceled = true;
			context.State = IdleAcquisitionState.Instance;
			context.Callback(AcquisitionNotification.Canceled);
		}

		public virtual double Process(AcquisitionContext context, double value) {
			return value;
		}
		#endregion

		/// <summary>
		/// Ends a capture. Idle is set before the callback, so a handler sees IsBusy false. It
		/// reports Error instead of Completed when the store flagged an error.
		/// </summary>
		protected void OnCaptureCompleted(AcquisitionContext context) {
			if (context.StartTrigger != null) {
				context.StartTrigger.Disarm();
			}

			if (context.EndTrigger != null) {
				context.EndTrigger.Disarm();
			}

			context.State = IdleAcquisitionState.Instance;

			if (context.Store.Error) {
				context.Callback(AcquisitionNotification.Error);
			} else {
				context.Callback(AcquisitionNotification.Completed);
			}
		}
	}
}
