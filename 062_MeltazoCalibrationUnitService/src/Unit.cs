using System;
using System.Globalization;
using System.Resources;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Display strings are looked up in UnitResources at call time, so they follow the given or
    /// current culture. The persisted text is used only when no resource is found.
    /// </summary>
    public sealed class Unit : IUnit, IFormattable
    {
        /// <summary>
        /// Scale that the unit belongs to.
        /// </summary>
        private readonly Scale m_scale;

        /// <summary>
        /// Name of the unit.
        /// </summary>
        private readonly string m_name;

        /// <summary>
        /// Short name of the unit.
        /// </summary>
        private readonly string m_shortName;

        /// <summary>
        /// Symbol of the unit.
        /// </summary>
        private readonly string m_symbol;

        /// <summary>
        /// Default precision of the unit.
        /// </summary>
        private int m_precision;

        /// <summary>
        /// Converter that converts this unit to primary units
        /// </summary>
        private readonly IUnitConverter m_converter;

        /// <summary>
        /// Initializes a new instance of the <see cref="Unit"/> class.
        /// </summary>
        /// <param name="name">The name of the unit.</param>
        /// <param name="shortName">The short name of the unit.</param>
        /// <param name="symbol">The symbol of the unit.</param>
        /// <param name="precision">The degault precision of the unit.</param>
        /// <param name="converter">The unit converter.</param>
        /// <param name="scale">The scale of the unit.</param>
        public Unit(string name, string shortName, string symbol, int precision, IUnitConverter converter, Scale scale)
        {
            Guard.ArgumentNotNullOrEmptyString(name, "name");
            Guard.ArgumentNotNull(symbol, "symbol");
            Guard.ArgumentNotNull(shortName, "shortName");
            Guard.ArgumentNotNull(scale, "scale");
            Guard.ArgumentNotNull(converter, "converter");

            m_name = name;
            m_symbol = symbol;
            m_precision = precision;
            m_converter = converter;
            m_scale = scale;

            // attempt to fetch static label otherwise use the xml persisted value.
            var shortNameResourceStringName = shortName + "ShortName";

            // The short-name key is the persisted short name plus "ShortName". It is looked up
            // once, at construction, in UnitResources.Culture, so later culture changes do not
            // affect it.
            var resourceIdentifier = UnitResources.ResourceManager.GetString(shortNameResourceStringName, UnitResources.Culture);
            m_shortName = resourceIdentifier ?? shortName;
        }

        /// <summary>
        /// Gets a value indicating the dimension the unit falls within.
        /// </summary>
        /// <value>The dimension the unit falls within.</value>
        /// <exception cref="System.InvalidOperationException">The unit is not set up correctly.</exception>
        public IDimension ParentDimension
        {
            get
            {
                // Throws NullReferenceException if the scale has no dimension. The Scale
                // constructor prevents this.
                return this.ParentScale.ScaleDimension;
            }
        }

        public IScale ParentScale
        {
            get
            {
                return m_scale;
            }
        }

        /// <summary>
        /// Gets the unit converter.
        /// </summary>
        /// <value>The unit converter.</value>
        public IUnitConverter Converter
        {
            get
            {
                return m_converter;
            }
        }

        /// <summary>
        /// Gets the name of the unit.
        /// </summary>
        /// <value>the name of the unit.</value>
        public string Name
        {
            get
            {
                return m_name;
            }
        }

        /// <summary>
        /// Gets the short name of the unit.
        /// </summary>
        /// <value>The short name of the unit.</value>
        public string ShortName
        {
            get
            {
                return m_shortName;
            }
        }

        /// <summary>
        /// Gets the symbol of the unit.
        /// </summary>
        /// <value>The symbol of the unit.</value>
        public string Symbol
        {
            get
            {
                // Goes through resource lookup, so the result depends on the current culture and
                // is not the raw persisted symbol.
                return this.ToString();
            }
        }

        public int DefaultPrecision
        {
            get
            {
                return m_precision;
            }

            set
            {
                // Precision is a count of decimal places, so zero is allowed and negative values
                // are not.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException("value");
                }

                m_precision = value;
            }
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents this instance.
        /// </summary>
        /// <returns>A <see cref="System.String"/> that represents this instance.</returns>
        public override string ToString()
        {
            return this.ToString("{0}", CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents this instance.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <param name="formatProvider">The format provider.</param>
        /// <returns>A <see cref="System.String"/> that represents this instance.</returns>
        public string ToString(string format, IFormatProvider formatProvider)
        {
            if (format == null)
            {
                format = "{0}";
            }

            CultureInfo culture = CultureInfo.CurrentCulture;
            // A MeasurementFormatProvider contributes only its Culture. Any other provider falls
            // back to the current culture.
            if (formatProvider is CultureInfo)
            {
                culture = (CultureInfo)formatProvider;
            }
            else if (formatProvider is MeasurementFormatProvider)
            {
                culture = ((MeasurementFormatProvider)formatProvider).Culture;
            }

            // attempt to fetch static label otherwise use the xml persisted value.
            string resourceIdentifier = UnitResources.ResourceManager.GetString(m_name, culture);
            // An empty resource string is treated as missing, so the persisted symbol is used.
            if (string.IsNullOrEmpty(resourceIdentifier))
            {
                resourceIdentifier = m_symbol;
            }

            // The label is argument {0} of a composite format, for example "({0})". A format
            // without {0} drops the label.
            return string.Format(format, resourceIdentifier);
        }
    }
}
