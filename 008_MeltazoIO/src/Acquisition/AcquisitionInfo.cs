using System;


namespace Meltazo.IO.Acquisition {
	/// <summary>
	/// A serializable snapshot of an acquisition's status and results.
	/// </summary>
	[Serializable]
	public class AcquisitionInfo {
		public AcquisitionKind AcquisitionKind {
			get;
			set;
		}

		public AcquisitionStatus Status {
			get;
			set;
		}

		public int Percentage {
			get;
			set;
		}

		public bool Canceled {
			get;
			set;
		}

		public int PreTriggerCount {
			get;
			set;
		}

		public int PostTriggerCount {
			get;
			set;
		}

		/// <summary>
		///     Gets the start trigger timestamp.
		/// </summary>
		/// <value>The start trigger timestamp.</value>
		public double StartTriggerTimestamp {
			get;
			set;
		}

		/// <summary>
		///     Gets the end trigger timestamp;
		/// </summary>
		/// <value>The end trigger timestamp.</value>
		public double EndTriggerTimestamp {
			get;
			set;
		}

		/// <summary>
		///     Gets the actual sample rate.
		/// </summary>
		/// <value>The actual sample rate.</value>
		public double ActualSamplingRate {
			get;
			set;
		}
	}
}
