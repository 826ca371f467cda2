using Meltazo.IO.ChannelFilters;


namespace Meltazo.IO.ChannelDecorators {
	/// <summary>
	/// A channel decorator decorates a channel filter.
	/// </summary>
	public abstract class ChannelDecorator : ChannelFilter {
		/// <summary>
		/// One shared null filter stands in for every decorator built without an inner filter.
		/// </summary>
		static ChannelDecorator()  {
			Null = new NullChannelFilter();
		}

		/// <summary>
		/// The protected constructor initializes a new instance of the <see cref="ChannelDecorator"/> class.
		/// </summary>
		/// <param name="filter">The channel filter.</param>
		protected ChannelDecorator(ChannelFilter filter) {
			// A null inner filter becomes the pass-through filter, so Process and ResetFilter
			// never have to check for null.
			m_channelFilter = filter ?? Null;
		}

		/// <summary>
		/// Processes the specified value.
		/// </summary>
		/// <param name="value">The value.</param>
		/// <returns></returns>
		public override double Process(double value) {
			return ChannelFilter.Process(value);
		}

		/// <summary>
		/// Resets the internal filter.
		/// </summary>
		public override void  ResetFilter() {
			ChannelFilter.ResetFilter();
		}

		/// <summary>
		/// Gets a value indicating whether this instance is reset pending.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is reset pending; otherwise, <c>false</c>.
		/// </value>
		public override bool IsResetPending {
			// A pending reset on this decorator or anywhere further down the chain counts as
			// pending.
			get { return base.IsResetPending || ChannelFilter.IsResetPending; }
		}

		/// <summary>
		/// Gets the null channel filter.
		/// </summary>
		/// <value>The null channel filter.</value>
		protected static ChannelFilter Null {
			get; private set;
		}

		/// <summary>
		/// Gets the channel filter associated with this decorator.
		/// </summary>
		/// <value>The channel filter.</value>
		protected ChannelFilter ChannelFilter {
			get { return m_channelFilter; }
		}

		readonly ChannelFilter m_channelFilter;
	}
}
