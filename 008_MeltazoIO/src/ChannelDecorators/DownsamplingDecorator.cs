using Meltazo.IO.ChannelFilters;
using Meltazo.IO.Properties;
using System;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// Forwards only every Nth value to the wrapped filter, yet returns each input unchanged to its
	/// caller.
	/// </summary>
	public class DownsamplingDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="DownsamplingDecorator"/> class.
		/// </summary>
		/// <param name="downsamplingFactor">The downsampling factor.</param>
		/// <param name="filter">The filter.</param>
		public DownsamplingDecorator(int downsamplingFactor, ChannelFilter filter) : base(filter) {
			if (filter == null) {
				throw new ArgumentNullException("filter");
			}

			if (downsamplingFactor <= 0) {
				throw new ArgumentException(Resources.ArgumentOutOfRange_NeedNonNegNum, "sampleRate");
			}

			m_downsamplingFactor = downsamplingFactor;
		}
		#endregion

		#region Operations
		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// The count starts at zero, so the first value is forwarded and after that every Nth;
			// with a factor of 3 that is values 1, 4, 7.
			if (--m_count <= 0) {
				// The wrapped filter's result is discarded; only its side effects reach the
				// caller.
				base.Process(value);
				m_count = m_downsamplingFactor;
			}

			return value;
		}
		#endregion

		#region Access
		/// <summary>
		/// Gets the downsampling factor.
		/// </summary>
		/// <value>The downsampling factor.</value>
		public int DownsamplingFactor {
			get { return m_downsamplingFactor; }
		}
		#endregion

		#region Data
		int m_count;
		readonly int m_downsamplingFactor;
		#endregion
	}
}
