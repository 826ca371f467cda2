using System.Threading;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class SelfHeatingCompensator
    /// </summary>
    public sealed class SelfHeatingCompensator : ChannelFilter
    {
        private readonly double m_expansionCoefficient;
        private double m_temperature;
        private double m_compensation;


        /// <summary>
        /// Initializes a new instance of the <see cref="SelfHeatingCompensator" /> class.
        /// </summary>
        /// <param name="expansionCoefficient">The expansion coefficient.</param>
        public SelfHeatingCompensator(double expansionCoefficient) :this(expansionCoefficient, 20)
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SelfHeatingCompensator" /> class.
        /// </summary>
        /// <param name="expansionCoefficient">The expansion coefficient.</param>
        /// <param name="temperature">The temperature.</param>
        public SelfHeatingCompensator(double expansionCoefficient, double temperature)
        {
            this.m_expansionCoefficient = expansionCoefficient;
            this.m_temperature = temperature;
            this.UpdateCompensation();
        }

        /// <summary>
        /// Adds the current compensation to the value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The compensated value.</returns>
        public override double Process(double value)
        {
            if (!double.IsNaN(value))
            {
                value += this.Compensation;
            }

            return value;
        }

        /// <summary>
        /// Updates the compensation.
        /// </summary>
        private void UpdateCompensation()
        {
            // Unlike MaterialExpansionCompensator, this compensation is added to readings. It is
            // zero at 20 °C, and 0.5 at 24 °C adds 2.0.
            this.Compensation = this.ExpansionCoefficient * (this.Temperature - 20);
        }

        /// <summary>
        /// Gets the expansion coefficient.
        /// </summary>
        /// <value>The expansion coefficient.</value>
        public double ExpansionCoefficient
        {
            get
            {
                return m_expansionCoefficient;
            }
        }

        public double Compensation//m_compensation
        {
            get
            {
                return Interlocked.CompareExchange(ref this.m_compensation, 0, 0);
            }

            private set
            {
                Interlocked.Exchange(ref this.m_compensation, value);
            }
        }

        /// <summary>
        /// Gets or sets the temperature.
        /// </summary>
        /// <value>The temperature.</value>
        public double Temperature //m_temperature
        {
            get
            {
                return Interlocked.CompareExchange(ref this.m_temperature, 0, 0);                
            }

            set
            {
                // The constructor also computes the compensation for its initial temperature.
                Interlocked.Exchange(ref this.m_temperature, value);
                this.UpdateCompensation();
            }
        }
    }
}
