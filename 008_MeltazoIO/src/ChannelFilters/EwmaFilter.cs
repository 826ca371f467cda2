using System;
using System.Diagnostics;
using System.Threading;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class EwmaFilter
    /// </summary>
    public sealed class EwmaFilter : ChannelFilter
    {
        private double m_responseTime;
        private double m_alpha;
        private double m_inputFrequency;
        private double m_value;

        /// <summary>
        /// Determines the amount of smoothing to be applied by this instance.
        /// </summary>
        /// <param name="responseTime">The smoothing response time.</param>
        /// <param name="inputFrequency">The input frequency.</param>
        public EwmaFilter(double responseTime, double inputFrequency)
        {
            this.m_value = double.NaN;
            this.m_inputFrequency = inputFrequency;
            this.ResponseTime = responseTime;
        }

        public override double Process (double value)
        {
            if (this.InternalIsResetPending)
            {
                this.InternalResetFilter();
                this.InternalIsResetPending = false;
            }

            // A NaN input is passed through without changing the stored average. The first real
            // value after a reset seeds the average directly.
            if (!double.IsNaN(value))
            {
                if (double.IsNaN(this.m_value))
                {
                    this.m_value = value;
                }
                else
                {
                    // Copy the volatile variables into locals
                    var alpha = this.Alpha;

                    // Standard EWMA calculation
                    this.m_value += alpha*(value - this.m_value);
                    
                    // The first sample after seeding returns the input itself, not the average.
                    value = this.m_value;
                }
            }

            return value;
        }

        public override void ResetFilter()
        {
            this.InternalIsResetPending = true;
        }

        private void InternalResetFilter()
        {
            this.Value = double.NaN;
        }

        /// <summary>
        /// Calculates the smoothing factor for the given response time.
        /// </summary>
        /// <param name="responseTime">The response time.</param>
        /// <returns>System.Double.</returns>
        private double CalculateAlpha(double responseTime)
        {
            var alpha = 1.0;
            // A response time of zero gives alpha 1, so the output follows the input with no
            // smoothing.
            if (responseTime != 0.0)
            {
                // Uses the standard span-to-alpha relation alpha = 2/(N+1), where N is the number
                // of samples in the response time. For example, 1000 Hz with 0.01 s gives N=11 and
                // alpha 0.1667.
                var n = (m_inputFrequency*responseTime) + 1.0;
                alpha = 2.0/n;
            }

            return alpha;
        }

        /// <summary>
        /// The smoothing response time in seconds.
        /// </summary>
        /// <returns>The response time in seconds</returns>
        public double ResponseTime
        {
            get
            {
                return this.m_responseTime;
            }

            set
            {
                // The stored time is one third of the value given, and the getter returns that
                // third, not the value that was set.
                this.m_responseTime = value * 0.3333333333333333;
                this.Alpha = this.CalculateAlpha(this.m_responseTime);
            }
        }

        private double Alpha
        {
            get
            {
                // A compare-exchange with equal operands is an atomic 64-bit read, which a plain
                // double read does not guarantee on 32-bit runtimes.
                return Interlocked.CompareExchange(ref this.m_alpha, 0, 0);
            }

            set
            {
                Interlocked.Exchange(ref this.m_alpha, value);
            }
        }
        
        /// <summary>
        /// Gets or sets the smoothed value.
        /// </summary>
        /// <value>The value.</value>
        public double Value
        {
            get
            {
                return Interlocked.CompareExchange(ref this.m_value, 0, 0);
            }

            private set
            {
                Interlocked.Exchange(ref this.m_value, value);
            }
        }
    }
}
