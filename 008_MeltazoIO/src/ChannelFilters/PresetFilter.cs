namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class PresetFilter
    /// </summary>
    public sealed class PresetFilter : ChannelFilter
    {
        private double m_preset;
        private int m_direction; // 1 or -1, used to invert the sense


        /// <summary>
        /// Initializes a new instance of the <see cref="PresetFilter" /> class.
        /// </summary>
        public PresetFilter()
            : this(0.0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PresetFilter" /> class.
        /// </summary>
        /// <param name="preset">The preset.</param>
        public PresetFilter(double preset): this(preset, false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PresetFilter" /> class.
        /// </summary>
        /// <param name="preset">The preset.</param>
        /// <param name="invert">if set to <c>true</c> [invert].</param>
        public PresetFilter(double preset, bool invert)
        {
            this.m_direction = invert ? -1 : 1;
            this.m_preset = preset;
        }

        /// <summary>
        /// The output value is the reversed sense (where applicable) sum of the preset
        /// and the current value.
        /// </summary>
        /// <param name="value">The current value</param>
        /// <returns>The adjusted value</returns>
        public override double Process(double value)
        {
            // The sign applies to the sum. For example, preset 5 inverted with input 2 gives -7.
            return this.m_direction * (value + this.m_preset);
        }

        /// <summary>
        /// This inverts the sense value of the filter
        /// </summary>
        public void ToggleDirectionSense()
        {
            // The stored preset is kept while the sign flips, so Value, which is direction ×
            // preset, changes sign too.
            this.m_direction *= -1;
        }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>The value.</value>
        public double Value
        {
            get
            {
                return this.m_direction * this.m_preset;
            }

            set
            {
                // The preset is stored pre-multiplied by the current direction, so Value reads
                // back what was set under the same direction.
                this.m_preset = this.m_direction * value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [invert].
        /// </summary>
        /// <value><c>true</c> if [invert]; otherwise, <c>false</c>.</value>
        public bool Invert
        {
            get
            {
                return this.m_direction == -1;
            }

            set
            {
                this.m_direction = value ? -1 : 1;
            }
        }
    }
}
