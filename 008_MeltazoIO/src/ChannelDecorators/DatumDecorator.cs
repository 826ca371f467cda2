using Meltazo.IO.ChannelFilters;
using System;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// Zeroes readings against a datum, which is the first non-NaN value seen after a reset.
	/// </summary>
	public class DatumDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="DatumDecorator"/> class.
		/// </summary>
		/// <param name="postFilter">The post filter.</param>
		public DatumDecorator(ChannelFilter postFilter) : base(postFilter) {
		}
		#endregion

		#region Overridables
		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// NaN values skip both datum capture and subtraction, so a NaN can never become the
			// datum.
			if (!Double.IsNaN(value)) {
				if (InternalIsResetPending) {
					// Example: a reset followed by readings 5.0 and 7.5 yields 0.0 and 2.5.
					m_datumValue = value;
					InternalIsResetPending = false;
				}

				value -= m_datumValue;
			}

			return base.Process(value);
		}

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public override void ResetFilter() {
			// Datum capture is deferred to the next non-NaN value rather than taken here.
			InternalIsResetPending = true;
			base.ResetFilter();
		}
		#endregion

		#region Access
		/// <summary>
		/// Gets the value.
		/// </summary>
		/// <value>The value.</value>
		public double Value {
			get { return m_datumValue; }
		}
		#endregion

		#region Data
		double m_datumValue;
		#endregion
	}
}
