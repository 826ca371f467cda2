namespace Meltazo.IO.Acquisition
{
	/// <summary>
	/// Called on the sampling thread with the trigger that fired.
	/// </summary>
	public delegate void TriggerDetectedCallback(ITrigger trigger);
}
