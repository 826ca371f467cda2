namespace Meltazo.Calibration.Acquisition
{
	/// <summary>
	/// A very basic trigger that fires instantly.
	/// </summary>
	public class ImmediateTrigger : Trigger
	{
		public ImmediateTrigger()
		{ }

		public override bool IsTriggerDetected(double value)
		{
			// Fires on every sample, so the first value seen becomes TriggerValue.
			Triggered = true;
			return base.IsTriggerDetected(value);
		}
	}
}
