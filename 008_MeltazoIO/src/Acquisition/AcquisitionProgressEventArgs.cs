/*
 * Event data carrying an acquisition's percentage of completion, checked at construction.
 */
using System;
using Meltazo.IO.Properties;

namespace Meltazo.IO.Acquisition
{
	public class AcquisitionProgressEventArgs : EventArgs
	{
		#region Construction
		public AcquisitionProgressEventArgs(int progress)
		{
			// The range is inclusive: 0 and 100 are accepted, while -1 or 101 throws.
			if ((progress < 0) || (progress > 100))
			{
				throw new ArgumentOutOfRangeException("progress", Resources.ArgumentOutOfRange_NeedPercentage);
			}
			m_progress = progress;
		}
		#endregion

		#region Properties
		public int PercentageComplete
		{
			get
			{
				return m_progress;
			}
		}

		#endregion

		#region Variables
		readonly int m_progress;
		#endregion
	}
}
