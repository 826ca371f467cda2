using System.Threading;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class ThresholdCrossingFilter
    /// </summary>
    public sealed class ThresholdCrossingFilter : ChannelFilter
    {
        private double m_threshold;
        private double m_externalThreshold;
        private volatile int m_thresholdCrossings = 0;


        public ThresholdCrossingFilter()
        {
        }

        public ThresholdCrossingFilter(double threshold)
        {
            // Sets both copies, so the first Process needs no reset to use the threshold.
            this.m_externalThreshold = threshold;
            this.m_threshold = threshold;
        }

        /// <summary>
        /// Resets the filter.
        /// </summary>
        public override void ResetFilter()
        {
            this.InternalIsResetPending = true;
        }

        /// <summary>
        /// Thresholds the given value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The value.</returns>
        public override double Process(double value)
        {
            this.HandlePendingReset();

            if (!double.IsNaN(value))
            {
                if (value > this.m_threshold)
                {
                    // Counts every sample above the threshold, not only transitions. Five
                    // consecutive samples above it add 5.
                    this.m_thresholdCrossings++;
                }
            }

            return value;
        }

        /// <summary>
        /// Handles the reset.
        /// </summary>
        private void HandlePendingReset()
        {
            if (this.InternalIsResetPending)
            {
                // The working threshold is changed only on the processing thread, between samples,
                // so a new threshold and the zeroed count take effect together.
                this.m_threshold = this.Threshold;
                this.InternalResetFilter();
                this.InternalIsResetPending = false;
            }
        }

        /// <summary>
        /// Resets this instance.
        /// </summary>
        private void InternalResetFilter()
        {
            m_thresholdCrossings = 0;
        }

        /// <summary>
        /// Gets or sets the threshold.
        /// </summary>
        /// <value>The threshold.</value>
        public double Threshold
        {
            get
            {
                return Interlocked.CompareExchange(ref this.m_externalThreshold, 0.0, 0.0);
            }

            set
            {
                Interlocked.Exchange(ref this.m_externalThreshold, value);
                // Setting the threshold always clears the count at the next processed value.
                this.ResetFilter();
            }
        }

        /// <summary>
        /// Gets the threshold crossings.
        /// </summary>
        /// <value>The threshold crossings.</value>
        public int ThresholdCrossings
        {
            get
            {
                return this.m_thresholdCrossings;
            }
        }
    }
}
