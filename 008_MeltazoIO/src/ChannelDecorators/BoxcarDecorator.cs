using Meltazo.IO.ChannelFilters;
using System;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// Smooths each value with a boxcar filter of the given size before passing it to the wrapped
	/// filter.
	/// </summary>
	public class BoxcarDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="BoxcarDecorator"/> class.
		/// </summary>
		/// <param name="size">The size.</param>
		/// <param name="filter">The filter.</param>
		public BoxcarDecorator(int size, ChannelFilter filter) : base(filter) {
			if (filter == null) {
				throw new ArgumentNullException("filter");
			}

			m_boxcar = new BoxcarFilter(size);
		}
		#endregion

		#region Operations
		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// The boxcar runs first, so the wrapped filter sees smoothed values.
			value = m_boxcar.Process(value);
			return base.Process(value);
		}

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public override void ResetFilter() {
			m_boxcar.ResetFilter();
			// Both the boxcar and the wrapped filter are reset so neither keeps stale history.
			base.ResetFilter();
		}
		#endregion

		#region Access
		/// <summary>
		/// Gets the size.
		/// </summary>
		/// <value>The size.</value>
		public int Size {
			get { return m_boxcar.Size; }
		}

		/// <summary>
		/// Gets a value indicating whether this instance is reset pending.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is reset pending; otherwise, <c>false</c>.
		/// </value>
		public override bool IsResetPending {
			// Reports a pending reset while either the boxcar or the wrapped filter still has one
			// outstanding.
			get { return m_boxcar.IsResetPending || ChannelFilter.IsResetPending; }
		}
		#endregion

		#region Data
		BoxcarFilter m_boxcar;
		#endregion
	}
}
