namespace Meltazo.IO.Usb
{
	using System;

	/// <summary>
	/// Flags specifying the information to be cleared when calling <b>Meltazo.IO.Usb.U.QueryPipeStatistics()</b>.
	/// </summary>
	[Flags]
	public enum UsbIOQueryPipeStatisticsOptions
	{
		/// <summary>Reset (clear) bytes transferred.</summary>
		ResetBytesTransferred = 0x01,
		/// <summary>Reset (clear) requests completed successfully.</summary>
		ResetRequestsSucceeded = 0x02,
		/// <summary>Reset (clear) requests failed.</summary>
		ResetRequestsFailed = 0x04,
		/// <summary>Reset (clear) all counters.</summary>
		ResetAllCounters = ResetBytesTransferred | ResetRequestsSucceeded | ResetRequestsFailed,
	}
}
