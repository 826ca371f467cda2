using System;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Boxcar filter for averaging a fixed number of sequential samples.
    /// </summary>
    public class Boxcar2Filter : ChannelFilter
    {
        /// <summary>
        /// initializes a new instance of the Meltazo.IO.ChannelFilters.Boxcar2Filter
        /// </summary>
        /// <param name="size">
        /// The requested size of the box car.
        /// </param>
        public Boxcar2Filter(int size)
        {
            if (size <= 0)
                throw new ArgumentOutOfRangeException("size");

            m_requestedSize = size;
            m_size = size;
            m_history = new CircularBuffer<Double>(size);
        }

        /// <summary>
        /// Resets the Filter.
        /// </summary>
        public override void ResetFilter()
        {
            InternalIsResetPending = true;
        }

        public override double Process(double value)
        {
            // NaN and infinity pass through and never enter the history, so they cannot spoil the
            // running total.
            if (Double.IsNaN(value) || Double.IsInfinity(value))
                return value;

            // A new Size is applied here on the processing thread, not in the Size setter.
            EnsureCapacity(m_requestedSize);

            // if the filter needs a reset then fill the 
            // history with the first sample
            if (InternalIsResetPending)
            {
                // The history is filled with the first sample so averages are ready at once; that
                // sample is returned unchanged.
                InternalResetFilter(value);
                InternalIsResetPending = false;
                return value;
            }

            // add the new sample to the total
            m_total += value;

            // if we have enough samples then remove the head 
            // (which is the second sample to be added) so
            // that no more than m_size samples are averaged
            int filledBy = m_history.Count - m_size;

            // The value at index Count - m_size leaves the window; for size 3 and 3 in history,
            // index 0 is subtracted before the new value is added.
            if (filledBy >= 0)
                m_total -= m_history[filledBy];

            // add the latest sample to the history
            m_history.Add(value);

            // set whether the filter is ready to calculate
            // an average
            m_isReady = (filledBy + 1 >= 0);

            if (m_isReady == false)
                return Double.NaN;

            // Divides by m_size, which matches the number of values in the window only once the
            // filter is ready.
            return m_total / m_size;
        }

        void InternalResetFilter(double value)
        {
            m_total = 0.0;
            m_history.Clear();

            // For size 4 and sample 2.0 the total becomes 8.0, so the next average starts from
            // 2.0.
            for (int i = 0; i < m_size; i++)
            {
                m_total += value;
                m_history.Add(value);
            }
        }

        void EnsureCapacity(int value)
        {
            if (m_size == value)
                return;

            m_history.EnsureCapacity(value);
            m_size = value;
            // After growing, the filter is not ready until enough samples have arrived to fill the
            // larger window.
            m_isReady = (m_history.Count - m_size >= 0);

            double sum = 0;

            if (m_isReady)
            {
                int end = m_history.Count;
                int begin = end - m_size;

                for (int i = begin; i < end; i++)
                    sum += m_history[i];
            }
            else
            {
                // When not ready, all current history is summed so the total matches what later
                // subtraction expects.
                foreach (double value2 in m_history)
                    sum += value2;

                m_total = sum;
            }

            m_total = sum;
        }
#region properties

        /// <summary>
        /// Gets and sets the size/number of samples over which to average.
        /// </summary>
        /// <remarks>
        /// Setting this <see cref="Size"/> to a value greater than the current
        /// <see cref="Size"/> will cause the Filter to more than the required
        /// number of samples to calculate a new average before the
        /// <see cref="IsResetPending"/> flag is cleared.
        /// </remarks>
        public int Size
        {
            get { return m_requestedSize; }
            set
            {
                if (value <= 0)
                    throw new ArgumentOutOfRangeException("value");

                m_requestedSize = value;
            }
        }

        /// <summary>
        /// Gets a Boolean indicating whether the Filter needs resetting.
        /// </summary>
        /// <remarks>
        /// The Filter needs to be reset or if it does not have enough
        /// history to calculate a reasonable averaged value.
        /// </remarks>
        public override bool IsResetPending
        {
            get
            {
                // True until enough history exists for a full window, even when no reset was asked
                // for.
                return (base.IsResetPending || m_isReady == false);
            }
        }

        #endregion
        #region fields

        private bool m_isReady;        
        int m_size;
        int m_requestedSize;
        double m_total;

        CircularBuffer<Double> m_history;
        #endregion

    }
}
