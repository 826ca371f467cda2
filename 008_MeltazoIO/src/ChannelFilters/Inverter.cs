namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// The Inverter 'Negates' the input value
    /// </summary>
    public sealed class Inverter : ChannelFilter
    {
        private volatile bool m_invert;


        /// <summary>
        /// Initializes a new instance of the <see cref="Inverter" /> class.
        /// </summary>
        public Inverter() :this (false)
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Inverter" /> class.
        /// </summary>
        /// <param name="invert">if set to <c>true</c> [invert].</param>
        public Inverter(bool invert)
        {
            this.m_invert = invert;
        }

        /// <summary>
        /// If inversion is selected, the inverse of output value is returned, otherwise the input value is returned
        /// </summary>
        /// <param name="value">The input value</param>
        /// <returns>The inverse of the input value if inversion has been selected, otherwise the input value</returns>
        public override double Process(double value)
        {
            // NaN stays NaN under negation, so invalid readings pass through either way.
            if (this.Invert)
            {
                value *= -1.0;
            }

            return value;
        }

        /// <summary>
        /// Toggles this instance.
        /// </summary>
        public void Toggle()
        {
            this.Invert = !this.Invert;
        }

        /// <summary>
        /// Gets or sets a value indicating whether [invert].
        /// </summary>
        /// <value><c>true</c> if [invert]; otherwise, <c>false</c>.</value>
        public bool Invert
        {
            get
            {
                return this.m_invert;
            }

            set
            {
                this.m_invert = value;
            }
        }
    }
}
