/*
 * Passes each value through unchanged unless the context has stopped being active; in that case it
 * cancels the capture once, leaves the context idle and signals completion.
 */
using System;

namespace Meltazo.Calibration.Acquisition
{
	public abstract class AcquisitionState
	{
		protected AcquisitionState()
		{ }

		public virtual double Process(AcquisitionContext context, double value)
		{
			if(context == null)
			{
				throw new ArgumentNullException("context");
			}

			if(!context.IsActive)
			{
				context.Canceled = true;
				context.Trigger.Disarm();
				context.Callback(AcquisitionNotification.Canceled);
				// The completion event is set only after the flag, trigger, callback and state
				// have all been updated.
				context.State = IdleAcquisitionState.Instance;
				context.CompletedCapture.Set();
			}

			return value;
		}
	}
}
