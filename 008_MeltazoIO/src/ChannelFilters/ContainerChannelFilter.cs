using System.Collections.Generic;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class ContainerChannelFilter
    /// </summary>
    public sealed class ContainerChannelFilter : ChannelFilter
    {
        private readonly List<ChannelFilter> m_filters;
        private readonly bool m_outputValue = false;

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainerChannelFilter" /> class.
        /// </summary>
        public ContainerChannelFilter() : this(false)
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainerChannelFilter" /> class.
        /// </summary>
        /// <param name="outputValue">if set to <c>true</c> [output value].</param>
        public ContainerChannelFilter (bool outputValue)
        {
            this.m_filters = new List<ChannelFilter>();
            this.m_outputValue = outputValue;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainerChannelFilter" /> class.
        /// </summary>
        /// <param name="filters">The filters.</param>
        public ContainerChannelFilter(IEnumerable<ChannelFilter> filters): this(filters, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContainerChannelFilter" /> class.
        /// </summary>
        /// <param name="filters">The filters.</param>
        /// <param name="outputValue">if set to <c>true</c> [output value].</param>
        public ContainerChannelFilter(IEnumerable<ChannelFilter> filters, bool outputValue)
        {
            this.m_filters = new List<ChannelFilter>(filters);
            this.m_outputValue = outputValue;
        }

        /// <summary>
        /// Filters run in list order, each feeding the next. Unless outputValue was set, the chain
        /// only updates child state and the input is returned unchanged.
        /// </summary>
        public override double Process(double value)
        {
            var cachedValue = value;

            // Iterates the live list exposed by Filters, so adding or removing filters while
            // Process runs will make the enumeration throw.
            foreach (var filter in this.Filters)
            {
                cachedValue = filter.Process(cachedValue);
            }

            if (this.m_outputValue)
            {
                value = cachedValue;
            }

            return value;
        }

        public override void ResetFilter()
        {
            foreach (var filter in this.m_filters)
            {
                filter.ResetFilter();
            }
        }

        /// <summary>
        /// Reports pending if this filter or any child is pending. This filter's own flag is never
        /// set, because ResetFilter only resets the children.
        /// </summary>
        public override bool IsResetPending
        {
            get
            {
                var result = base.IsResetPending;

                foreach (var filter in this.m_filters)
                {
                    result = result || filter.IsResetPending;
                }

                return result;
            }
        }

        /// <summary>
        /// Gets the filters.
        /// </summary>
        /// <value>The filters.</value>
        public IList<ChannelFilter> Filters
        {
            get
            {
                return this.m_filters;
            }
        }

        /// <summary>
        /// Gets a value indicating whether [output value].
        /// </summary>
        /// <value><c>true</c> if [output value]; otherwise, <c>false</c>.</value>
        public bool OutputValue
        {
            get
            {
                return this.m_outputValue;
            }
        }
    }
}
