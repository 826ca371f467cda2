/*
 * Common contract for triggers, which are armed, fed samples one at a time and report detection.
 */
namespace Meltazo.IO.Acquisition
{
	public interface ITrigger
	{
		bool Latches
		{
			get;
		}

		bool Triggered
		{
			get;
		}

		double TriggerValue
		{
			get;
		}

		bool Error
		{
			get;
		}

		bool Armed
		{
			get;
		}

		void Arm();

		void Disarm();

		bool IsTriggerDetected(double value);

		void RequestTrigger();
	}
}
