using System.Threading;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class MaterialExpansionCompensator
    /// </summary>
    public sealed class MaterialExpansionCompensator : ChannelFilter
    {
        /// <summary>
        /// The standard material temperature
        /// </summary>
        public const double StandardMaterialTemperature = 20.0;
        private readonly double m_expansionCoefficient;
        private double m_temperature;
        private double m_compensation;


        /// <summary>
        /// Initializes a new instance of the <see cref="MaterialExpansionCompensator" /> class.
        /// </summary>
        /// <param name="expansionCoefficient">The expansion coefficient.</param>
        public MaterialExpansionCompensator(double expansionCoefficient):this(expansionCoefficient, StandardMaterialTemperature)
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MaterialExpansionCompensator" /> class.
        /// </summary>
        /// <param name="expansionCoefficient">The expansion coefficient.</param>
        /// <param name="temperature">The temperature.</param>
        public MaterialExpansionCompensator (double expansionCoefficient, double temperature)
        {
            this.m_expansionCoefficient = expansionCoefficient;
            this.m_temperature = temperature;
            this.UpdateCompensation();
        }

        /// <summary>
        /// Subtracts the current compensation from the value.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The compensated value.</returns>
        public override double Process(double value)
        {
            if (!double.IsNaN(value))
            {
                // NaN is skipped explicitly to keep it unchanged, even though subtracting would
                // also yield NaN.
                value -= this.Compensation;
            }

            return value;
        }

        /// <summary>
        /// Updates the compensation.
        /// </summary>
        private void UpdateCompensation()
        {
            // The compensation is zero at 20 °C. For example, a coefficient of 0.5 at 24 °C gives
            // 2.0, which is subtracted from each reading.
            this.Compensation = this.ExpansionCoefficient * (this.Temperature - StandardMaterialTemperature);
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
        public double Temperature//m_temperature
        {
            get
            {
                return Interlocked.CompareExchange(ref this.m_temperature, 0, 0);
            }

            set
            {
                // The compensation is recomputed whenever the temperature is set. The constructor
                // assigns the field directly and computes the initial compensation itself.
                Interlocked.Exchange(ref this.m_temperature, value);
                this.UpdateCompensation();
            }
        }
    }
}
