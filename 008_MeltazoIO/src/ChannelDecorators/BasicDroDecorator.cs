using Meltazo.IO.ChannelFilters;
using Meltazo.IO.Properties;
using System;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// Passes each value through the wrapped filter unchanged and invokes the callback with every
	/// Nth filtered value, where N is the downsampling factor.
	/// </summary>
	public class BasicDroDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="BasicDroDecorator"/> class.
		/// </summary>
		/// <param name="downsamplingFactor">The downsampling factor.</param>
		/// <param name="callback">The callback.</param>
		/// <param name="filter">The filter.</param>
		public BasicDroDecorator(int downsamplingFactor, DroCallback callback, ChannelFilter filter) : base(filter) {
			if (downsamplingFactor <= 0) {
				throw new ArgumentException(Resources.ArgumentOutOfRange_NeedNonNegNum, "sampleRate");
			}

			if (callback == null) {
				throw new ArgumentNullException("callback");
			}

			m_callback = callback;
			m_downsamplingFactor = downsamplingFactor;
			// The count starts at the factor, so the first callback fires on the Nth value, not
			// the first; with a factor of 4 it fires on values 4, 8, 12 and so on.
			m_count = m_downsamplingFactor;
		}
		#endregion

		#region Operations
		/// <summary>
		/// Resets the current count.
		/// </summary>
		public void ResetCount() {
			// Restarts the countdown so the next callback comes a full factor of values later.
			m_count = m_downsamplingFactor;
		}

		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			value = base.Process(value);
			// The callback gets the value after the wrapped filter has processed it, and it runs
			// synchronously on the thread that calls Process.
			if (--m_count <= 0) {
				TimeToCallback(value);
				m_count = m_downsamplingFactor;
			}

			return value;
		}
		#endregion

		#region Accesss
		/// <summary>
		/// Gets the downsampling factor.
		/// </summary>
		/// <value>The downsampling factor.</value>
		public int DownsamplingFactor {
			get { return m_downsamplingFactor; }
		}

		/// <summary>
		/// Gets the DRO callback.
		/// </summary>
		/// <value>The DRO callback.</value>
		protected DroCallback DroCallback {
			get { return m_callback; }
		}
		#endregion

		#region Implementation
		void TimeToCallback(double value) {
			DroCallback(value);
		}
		#endregion

		#region Data
		int m_count;
		readonly int m_downsamplingFactor;
		DroCallback m_callback;
		#endregion
	}
}
