using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class ComboFilter
    /// </summary>
    public sealed class ComboFilter : global::Meltazo.IO.ChannelFilters.ChannelFilter
    {
        /// <summary>
        /// The nothing selected
        /// </summary>
        public const int NothingSelected = -1;
        private readonly List<ChannelFilter> m_filters = null;
        private int m_selectedIndex = -1;


        /// <summary>
        /// Initializes a new instance of the <see cref="ComboFilter" /> class.
        /// </summary>
        /// <param name="filters">The filters.</param>
        public ComboFilter(IEnumerable<ChannelFilter> filters) :this(filters, NothingSelected)
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ComboFilter" /> class.
        /// </summary>
        /// <param name="filters">The filters.</param>
        /// <param name="index">The index.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">If the index is less than -1 or greater than the collection size</exception>
        public ComboFilter(IEnumerable<ChannelFilter> filters, int index)
        {
            this.m_filters = new List<ChannelFilter>(filters);
            if (index != NothingSelected)
            {
                if ((index < 0) || (index >= this.m_filters.Count))
                {
                    throw new ArgumentOutOfRangeException("index");
                }
            }

            this.m_selectedIndex = index;
        }

        /// <summary>
        /// Every filter sees the original input, not the output of the filter before it. With
        /// NothingSelected (-1) no index matches, and the input is returned unchanged.
        /// </summary>
        public override double Process(double value)
        {
            // Read once so that a concurrent SelectedIndex change cannot split a single call
            // between two filters.
            var i = this.SelectedIndex;   // copy value to local copy
            var localValue = value;  // copy original value, so the active filter process gets 
                                        // the same input that all filters get in the list
            var j = 0;

            // Always process the values (to keep any stateful filters up to date), but only
            // use the output of the selected filter
            foreach (var filter in m_filters)
            {
                var filteredValue = filter.Process(localValue);
                if (j == i)
                {
                    value = filteredValue;
                }

                ++j;
            }


            // Only this filter's own flag is cleared. Children still report their own pending
            // resets through IsResetPending.
            this.InternalIsResetPending = false;
            return value;
        }

        public override void ResetFilter()
        {
            this.InternalIsResetPending = true;
            foreach (var filter in this.m_filters)
            {
                filter.ResetFilter();
            }
        }

        public override bool IsResetPending
        {
            get
            {
                // The index is copied so that the check against NothingSelected and the list
                // access use the same value. Only the selected child's pending reset is reported.
                var i = this.m_selectedIndex; // copy value to local copy

                var result = base.IsResetPending;
                if (i != NothingSelected)
                {
                    result = result || this.m_filters[i].IsResetPending;
                }

                return result;
            }
        }

        /// <summary>
        /// Gets or sets the index of the selected filter.
        /// </summary>
        /// <value>The index of the selected filter.</value>
        /// <exception cref="System.ArgumentOutOfRangeException"></exception>
        public int SelectedIndex
        {
            get
            {
                return this.m_selectedIndex;
            }

            set
            {
                // Accepts -1 through Count-1. Any value of Count or above throws, and so does -1
                // when the list is empty only if Count is 0 and the value is 0 or more.
                if (( ((value != NothingSelected) && (value < 0))) || (value >= this.m_filters.Count))
                {
                    throw new ArgumentOutOfRangeException();
                }

                this.m_selectedIndex = value;
            }
        }

    }
}
