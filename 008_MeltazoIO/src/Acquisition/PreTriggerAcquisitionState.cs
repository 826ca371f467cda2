/*
 * Fills the pre-trigger ring until the start trigger fires without error. The triggering sample is
 * stored as the first post-trigger sample, and the state switches before Triggered is sent.
 */
namespace Meltazo.IO.Acquisition {
	internal sealed class PreTriggerAcquisitionState : AcquisitionState {
		public static AcquisitionState Instance {
			get { return m_state; }
		}

		PreTriggerAcquisitionState() {
		}

		public override double Process(AcquisitionContext context, double value) {
			if (StartTriggerDetected(context, value)) {
				context.Store.AddValueToPostTrigger(value);
				context.State = PostTriggerAcquisitionState.Instance;
				context.Callback(AcquisitionNotification.Triggered);
			} else {
				// The flag is read before adding, so PreTriggerCaptured is sent only on the sample
				// that first fills the ring.
				bool isPreTriggerCaptured = context.Store.IsPreTriggerCaptured;
				context.Store.AddValueToPreTrigger(value);

				if (!isPreTriggerCaptured && context.Store.IsPreTriggerCaptured) {
					context.Callback(AcquisitionNotification.PreTriggerCaptured);
				}
			}

			return value;
		}

		bool StartTriggerDetected(AcquisitionContext context, double value) {
			return (context.StartTrigger != null) && context.StartTrigger.IsTriggerDetected(value) && !context.StartTrigger.Error;
		}

		#region Data
		static AcquisitionState m_state = new PreTriggerAcquisitionState();
		#endregion
	}
}
