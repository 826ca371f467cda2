/*
 * Error conditions for an acquisition, as bit flags that can be combined.
 */
namespace Meltazo.IO.Acquisition
{
	/// <summary>
	/// Every member is a distinct bit, so several errors can be OR-ed into one value and None
	/// (zero) means no error.
	/// </summary>
	[System.Flags]
	public enum AcquisitionErrorKinds
	{
		None = 0x00000000,

		Unspecified = 0x00000001,

		CommunicationsError = 0x00000002,

		DataLoss = 0x00000004,

		BeamLoss = 0x00000008,

		Overspeed = 0x00000010,

		Unstable = 0x00000020,

		Overflow = 0x00000040,

		DoubleTrigger = 0x00000080,

		BufferTooLarge = 0x00000100
	};
}
