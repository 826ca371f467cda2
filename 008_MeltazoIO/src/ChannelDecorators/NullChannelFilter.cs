using Meltazo.IO.ChannelFilters;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// A null channel filter.
	/// </summary>
	public class NullChannelFilter : ChannelFilter {
		#region Operations
		/// <summary>
		/// Gets a value indicating whether this instance is reset pending.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is reset pending; otherwise, <c>false</c>.
		/// </value>
		public override bool IsResetPending {
			// Never reports a pending reset, so it ends a chain's IsResetPending query.
			get { return false; }
		}

		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			// Identity: the value comes back as it went in.
			return value;
		}

		// nothing to do.

		/// <summary>
		/// Resets this instance.
		/// </summary>
		public override void ResetFilter() {
			return;
		}
		#endregion
	}
}
