using System.Threading;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Accumulates a channel's values.
    /// </summary>
    public sealed class AccumulatorFilter : ChannelFilter
    {
        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.ChannelFilters.AccumulatorFilter class.
        /// </summary>
        public AccumulatorFilter()
            : this(false)
        { }

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.ChannelFilters.AccumulatorFilter class.
        /// </summary>
        /// <param name="outputValue">
        /// A value indicating whether the Filter should convert a value to the current accumulator value.
        /// </param>
        public AccumulatorFilter(bool outputValue)
        {
            m_outputValue = outputValue;
        }

        /// <summary>
        /// Adds a new value to the total and returns latest total or the original sample value.
        /// </summary>
        /// <param name="value">
        /// The new sample that needs to be processed.
        /// </param>
        /// <returns>
        /// The new accumulated value or the original sample value depending on the Filter setting.
        /// </returns>
        public override double Process(double value)
        {
            // The reset is applied on the processing thread at the next sample, not on the thread
            // that called ResetFilter.
            if (InternalIsResetPending)
            {
                Value = 0;
                InternalIsResetPending = false;
            }

            double sum = Value;

            // NaN samples leave the total unchanged; with output on, the current total is still
            // returned.
            if (double.IsNaN(value) == false)
            {
                sum += value;
                Value = sum;
            }

            if (OutputValue)
                value = sum;

            return value;
        }

        /// <summary>
        /// Marks the Filter as requiring a reset.
        /// </summary>
        public override void ResetFilter()
        {
            InternalIsResetPending = true;
        }

        /// <summary>
        /// Gets and sets the current accumulator value.
        /// </summary>
        public double Value
        {
            // CompareExchange with equal values is used only as an atomic read of the double.
            get { return Interlocked.CompareExchange(ref m_sum, 0d, 0d); }
            private set { Interlocked.Exchange(ref m_sum, value); }
        }

        /// <summary>
        /// Gets a value indicating whether the Filter should convert a value to the current accumulator value.
        /// </summary>
        public bool OutputValue
        {
            get { return m_outputValue; }
        }

        readonly bool m_outputValue;
        double m_sum;
    }
}
