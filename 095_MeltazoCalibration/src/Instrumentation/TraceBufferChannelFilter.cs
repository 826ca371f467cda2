using System.Collections.Generic;
using System.Threading;
using Meltazo.IO.ChannelFilters;
using Meltazo.Calibration.Acquisition;

namespace Meltazo.Calibration.Instrumentation
{
	/// <summary>
	/// Implements a channel filter that can capture the data stream.
	/// </summary>
	public class TraceBufferChannelFilter : ChannelFilter
	{
		public TraceBufferChannelFilter()
		{
			m_store = new AcquisitionStore();
		}

		public override double Process(double value)
		{
			// The capture status is sampled as in "real-time" so that
			// state transition appears in sync with the data stream.
			bool active = m_active;

			if(active)
			{
				m_store.AddValueToPreTrigger(value);
			}
			else if(m_previousActive)
			{
				m_store.AddValueToPostTrigger(value);
			}

			m_previousActive = active;
			return value;
		}

		public override void ResetFilter()
		{ }

		/// <summary>
		/// Starts the capturing of the data stream.
		/// </summary>
		public void Start()
		{
			if(IsBusy)
			{
				throw new System.InvalidOperationException();
			}
			m_store.Initialize();
			m_active = true;
		}

		/// <summary>
		/// Stops and aborts the capture of the data stream.
		/// </summary>
		public void Stop()
		{
			m_active = false;
			// Waits for Process to take that closing sample; if no sample arrives this loop never
			// ends.
			while(IsBusy)
			{
				Thread.Sleep(100);
			}
		}

		/// <summary>
		/// Indicates whether the filter is busy or not.
		/// </summary>
		public bool IsBusy
		{
			get
			{
				return m_active || m_previousActive;
			}
		}

		/// <summary>
		/// The captured acquisition result.
		/// </summary>
		public IEnumerable<double> Values
		{
			get
			{
				return m_store.Values;
			}
		}

		/// <summary>
		/// The number of values in the acquition result.
		/// </summary>
		public int Count
		{
			get
			{
				return m_store.RecordCount;
			}
		}

		/// <summary>
		/// The length of the acquisition result.
		/// </summary>
		public int Length
		{
			get
			{
				return m_store.RecordLength;
			}
			set
			{
				if(value <= 0)
				{
					throw new System.ArgumentOutOfRangeException("value");
				}
				// One slot is kept for the single post-trigger value, so Length 1 means no
				// pre-trigger history.
				m_store.PreTriggerLength = value - 1;
				m_store.PostTriggerLength = 1;
			}
		}

		/// <summary>
		/// Indicates whether an error was detected in the acquisition result.
		/// </summary>
		public bool Error
		{
			get
			{
				return m_store.Error;
			}
		}

		AcquisitionStore m_store;

		bool m_previousActive;

		volatile bool m_active;
	}
}
