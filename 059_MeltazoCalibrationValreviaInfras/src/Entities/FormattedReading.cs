namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// Formatted value as a double and a format string.
    /// </summary>
    public class FormattedReading
    {
        private string m_formattedValue;

        /// <summary>
        /// Gets or sets the name of the environment or process value.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the numeric process value.
        /// </summary>
        public double Value { get; set; }

        /// <summary>
        /// Gets or sets the format string to display the Value with.
        /// </summary>
        public string FormatString { get; set; }

        /// <summary>
        /// Gets or sets the formatted value. If not set, then it is derived from Value using FormatString
        /// </summary>
        public string FormattedValue
        {
            get
            {
                if (m_formattedValue == null)
                {
                    return Value.ToString(FormatString);
                }

                return m_formattedValue;
            }

            set
            {
                m_formattedValue = value;
            }
        }
    }
}
