/*
 * Wraps a calculated value and its unit as a Measurement, with an optional key, name, position and
 * run and target ranges. Only the constructor that takes a culture enables FormattedValue; the
 * others leave it returning an empty string. The resolution is handed to the Measurement and is
 * also kept so that FormattedValue can reuse it.
 */
using System.Linq;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;
using System.Globalization;

namespace Meltazo.Calibration.Valrevia.Model.Analysis
{
    /// <summary>
    /// This is generic data type for a calculated measurement from an analysis
    /// </summary>
    public class AnalysisFeature : IAnalysisFeature
    {
        /// <summary>
        /// Null unless the six-argument constructor ran, and FormattedValue checks for null to
        /// decide whether to format.
        /// </summary>
        private CultureInfo m_cultureInfo;
        private int m_res;

        /// <summary>
        /// These constructors leave Key unset and pass no resolution to the Measurement, and the
        /// short name-only constructor sets just Name.
        /// </summary>
        public AnalysisFeature(IUnit unit, double value)
        {
            Value = new Measurement(value, unit);
        }

        public AnalysisFeature(string key, string name, IUnit unit, double value, int resolution)
        {
            Key = key;
            Name = name;
            m_res = resolution;
            Value = new Measurement(value, unit, resolution);
        }

        /// <summary>
        /// The same as the resolution constructor, but the stored culture makes FormattedValue
        /// return real text, for example the value formatted to the given decimal places under that
        /// culture.
        /// </summary>
        public AnalysisFeature(string key, string name, IUnit unit, double value, int resolution, CultureInfo culture)
        {
            Key = key;
            Name = name;
            m_cultureInfo = culture;
            m_res = resolution;
            Value = new Measurement(value, unit, resolution);
        }

        public AnalysisFeature(string name, IUnit unit, double value)
        {
            Name = name;
            Value = new Measurement(value, unit);
        }

        /// <summary>
        /// Gets the formatted Value
        /// </summary>
        /// <value>The formatted value.</value>
        public string FormattedValue
        {
            get
            {
                if (m_cultureInfo != null)
                {
                    return Value.ToString(m_res, m_cultureInfo);
                }
                // Without a culture there is no way to format, so callers get an empty string
                // rather than an invariant rendering.
                return string.Empty;
            }
        }

        public string Key { get; set; }
        public int MaxRunNumber { get; set; }
        public int MaxTargetNumber { get; set; }
        public int MinRunNumber { get; set; }
        public int MinTargetNumber { get; set; }
        public string Name { get; set; }
        public double Position { get; set; }
        public Measurement Value { get; set; }
    }
}
