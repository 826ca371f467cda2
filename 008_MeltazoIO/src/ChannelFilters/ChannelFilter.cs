namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class ChannelFilter
    /// </summary>
    public abstract class ChannelFilter
    {
        /// <summary>
        /// Set by ResetFilter overrides and cleared by Process once the reset has taken effect,
        /// letting callers tell whether a reset is still outstanding.
        /// </summary>
        private volatile bool m_isResetPending;

        /// <summary>
        /// Processes the specified value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>System.Double.</returns>
        public abstract double Process(double value);

        /// <summary>
        /// Gets the null filter.
        /// </summary>
        /// <value>The null filter.</value>
        public static ChannelFilter NullFilter
        {
            get
            {
                return s_nullInstance;
            }
        }

        /// <summary>
        /// Shared by every caller, so its reset-pending flag is common to all uses of NullFilter.
        /// </summary>
        private static InternalNullFilter s_nullInstance = new InternalNullFilter();
        private class InternalNullFilter:ChannelFilter
        {
            public override double Process(double value)
            {
                // A pass-through has no state, so any pending reset is complete as soon as one
                // value passes.
                this.InternalIsResetPending = false;
                return value;
            }

            public override void ResetFilter()
            {
                this.InternalIsResetPending = true;
            }
        }
        
        /// <summary>
        /// Resets this instance.
        /// </summary>
        public virtual void ResetFilter()
        {
            
        }

        /// <summary>
        /// Gets a value indicating whether this instance is reset pending.
        /// </summary>
        /// <value><c>true</c> if this instance is reset pending; otherwise, <c>false</c>.</value>
        public virtual bool IsResetPending
        {
            get
            {
                return this.InternalIsResetPending;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is reset pending.
        /// </summary>
        /// <value><c>true</c> if this instance is reset pending; otherwise, <c>false</c>.</value>
        protected bool InternalIsResetPending
        {
            get
            {
                return this.m_isResetPending;
            }

            set
            {
                this.m_isResetPending = value;
            }
        }
    }
}
