using System.Threading;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class OffsetApplicator
    /// </summary>
    public sealed class OffsetApplicator : ChannelFilter
    {
        private double m_offset = 0.0;


        /// <summary>
        /// Initializes a new instance of the <see cref="OffsetApplicator" /> class.
        /// </summary>
        public OffsetApplicator():this(0.0)
        {   
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OffsetApplicator" /> class.
        /// </summary>
        /// <param name="offset">The offset.</param>
        public OffsetApplicator(double offset)
        {
            this.m_offset = offset;
        }

        /// <summary>
        /// Adds the Offset value to the input value and returns the result
        /// </summary>
        /// <param name="value">The input value</param>
        /// <returns>The sum of the Offset value and the input value</returns>
        public override double Process(double value)
        {
            // The offset is read atomically on each call, so it can be changed from another thread
            // while processing runs.
            return value + this.Value;
        }

        /// <summary>
        /// Gets or sets the offset.
        /// </summary>
        /// <value>The value.</value>
        public double Value
        {
            get
            {
                return Interlocked.CompareExchange(ref this.m_offset, 0, 0);
            }

            set
            {
                Interlocked.Exchange(ref this.m_offset, value);
            }
        }
    }
}
