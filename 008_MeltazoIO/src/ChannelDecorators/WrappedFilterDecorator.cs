using Meltazo.IO.ChannelFilters;
using System;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// Runs a required pre-filter ahead of the wrapped filter, which makes it a two-stage chain.
	/// </summary>
	public class WrappedFilterDecorator : ChannelDecorator {
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <see cref="WrappedFilterDecorator"/> class.
		/// </summary>
		/// <param name="preFilter">The pre filter.</param>
		/// <param name="filter">The filter.</param>
		public WrappedFilterDecorator(ChannelFilter preFilter,
									  ChannelFilter filter) : base(filter) {
			if (preFilter == null) {
				throw new ArgumentNullException("preFilter");
			}

			m_preFilter = preFilter;
		}
		#endregion

		#region Overridables
		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// Order matters: the pre-filter's output is what the wrapped filter receives.
			value = m_preFilter.Process(value);
			return base.Process(value);
		}

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public override void ResetFilter() {
			// The pre-filter is reset first, mirroring the processing order.
			m_preFilter.ResetFilter();
			base.ResetFilter();
		}

		/// <summary>
		/// Gets a value indicating whether this instance is reset pending.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is reset pending; otherwise, <c>false</c>.
		/// </value>
		public override bool IsResetPending {
			// Reports a pending reset while either stage still has one outstanding.
			get { return m_preFilter.IsResetPending || base.IsResetPending; }
		}
		#endregion

		#region Data
		readonly ChannelFilter m_preFilter;
		#endregion
	}
}
