namespace Meltazo.Calibration.UnitService.Interface
{
    using System;
    using System.Globalization;
    using System.Text;

    /// <summary>
    /// Represents a mechanism for formatting measurements.
    /// </summary>
    /// <remarks>
    /// <see cref="MeasurementFormatProvider"/> is used to format measurements. <see cref="Measurement"/>.
    /// </remarks>
    public sealed class MeasurementFormatProvider : IFormatProvider, ICustomFormatter
    {
        #region Constants
        /// <summary>
        /// String used to represent the sign formatting option.
        /// </summary>
        internal const string SignFormat = "{0:S}";

        /// <summary>
        /// String used to represent the sign formatting option.
        /// </summary>
        internal const string SignFormat1 = "S";

        /// <summary>
        /// String used to represent the unit formatting option.
        /// </summary>
        internal const string UnitFormat = "{0:U}";

        /// <summary>
        /// String used to represent the unit formatting option.
        /// </summary>
        internal const string UnitFormat1 = "U";

        /// <summary>
        /// String used to represent the full string formatting option.
        /// </summary>
        internal const string FullFormat = "{0:SU}";

        /// <summary>
        /// String used to represent the full string formatting option.
        /// </summary>
        internal const string FullFormat1 = "SU";
        #endregion Constants

        #region Fields
        /// <summary>
        /// Culture used to format measurements instances that do not specify their own culture.
        /// </summary>
        private CultureInfo culture;
        #endregion Fields

        #region Constructors
        /// <summary>
        /// Initialises a new instance of the <see cref="MeasurementFormatProvider"/> class.
        /// </summary>
        public MeasurementFormatProvider()
        {
            // The current culture is captured once, at construction. Later changes to the thread
            // culture do not affect this instance.
            this.culture = CultureInfo.CurrentCulture;
        }

        /// <summary>
        /// Initialises a new instance of the <see cref="MeasurementFormatProvider"/> class to the specified culture.
        /// </summary>
        /// <param name="culture">A <see cref="CultureInfo"/>.</param>
        /// <exception cref="System.ArgumentNullException"><paramref name="culture"/> is <see langword="null"/>.</exception>
        public MeasurementFormatProvider(CultureInfo culture)
        {
            if (culture == null)
            {
                throw new ArgumentNullException("culture");
            }

            this.culture = culture;
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets the culture information of the format provider.
        /// </summary>
        /// <value>The culture information of the format provider.</value>
        public CultureInfo Culture
        {
            get { return this.culture; }

            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                this.culture = value;

                // A neutral culture is replaced by a specific one, so number formatting has a
                // concrete region to use. The constructor does not do this, so a neutral culture
                // passed there is kept as given.
                if (this.culture.IsNeutralCulture)
                {
                    this.culture = CultureInfo.CreateSpecificCulture(this.culture.Name);
                }
            }
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// Returns an object that provides formatting services for the specified type.
        /// </summary>
        /// <param name="formatType">Specifies the object type to format.</param>
        /// <returns>
        /// This instance if <paramref name="formatType"/> is the <see cref="Type"/> object for
        /// <see cref="Measurement"/>. Otherwise, the method returns <see langword="null"/>.
        /// </returns>
        /// <remarks>
        /// The <see cref="IFormattable.ToString"/> method is called by .NET Framework formatting
        /// methods, such as <see cref="String.Format(IFormatProvider,String,Object[])"/>, when
        /// formatting is performed.
        /// If you want your class to determine the formatting culture, you should pass a reference to your
        /// object that implements <see cref="ICustomFormatter"/> to the
        /// <see cref="IFormattable.ToString">ToString(String, IFormatProvider)</see> method of the
        /// supported type (the type that implements <seealso cref="IFormattable"/>).
        /// </remarks>
        public object GetFormat(Type formatType)
        {
            // Formatting is offered only for Measurement. Other types get null, and the caller
            // falls back to its own formatting.
            if (typeof(Measurement).Equals(formatType))
            {
                return this;
            }

            return null;
        }
        #endregion Methods

        #region ICustomFormatter

        /// <summary>
        /// Converts the value of a specified object to an equivalent string representation
        /// using specified format and culture-specific format information.
        /// </summary>
        /// <param name="format">
        /// A format string containing formatting specifications.
        /// </param>
        /// <param name="arg">
        /// An object to format.
        /// </param>
        /// <param name="formatProvider">
        /// An <see cref="IFormatProvider"/> that supplies culture-specific formatting information.
        /// </param>
        /// <returns>
        /// String representation of value of value, formatted as specified by
        /// <paramref name="format"/> and the culture of this instance.
        /// </returns>
        public string Format(string format, object arg, IFormatProvider formatProvider)
        {
            // The cast throws InvalidCastException for anything but a Measurement. The culture
            // comes from this instance, and the formatProvider argument is not consulted.
            return MeasurementFormatProvider.Format((Measurement)arg, format, this.culture);
        }
        #endregion ICustomFormatter

        #region InternalMethods
        /// <summary>
        /// Formats the specified measurement using the current culture and the specified format
        /// specifier to the format the measurement instance.
        /// </summary>
        /// <param name="measurement">
        /// The measurement to format.
        /// </param>
        /// <param name="format">
        /// A standard or custom numeric format string.
        /// </param>
        /// <returns>
        /// A string representation of this instance, formatted with the default format
        /// specified by <paramref name="format"/> and the current culture.
        /// </returns>
        internal static string Format(Measurement measurement, string format)
        {
            // A call with exactly three arguments binds to the overload below, not to the
            // four-parameter one with the optional resolution. C# prefers the candidate that needs
            // no omitted optional argument, so the not-available check is skipped on this path.
            return Format(measurement, format, CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Formats the specified <see cref="Measurement"/> using the specified format specifier and
        /// culture information to the format this instance.
        /// </summary>
        /// <param name="measurement">The measurement to format.</param>
        /// <param name="format">
        /// A standard or custom numeric format string.
        /// </param>
        /// <param name="cultureInfo">
        /// An object that supplies format information about this instance.
        /// </param>
        /// <returns>
        /// A string representation of this instance, formatted with the default format
        /// specified by <paramref name="format"/> and the current culture specified
        /// <paramref name="cultureInfo"/>.
        /// </returns>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="cultureInfo"/> is <see langword="null"/>.
        /// </exception>
        internal static string Format(
            Measurement measurement,
            string format,
            CultureInfo cultureInfo)
        {
            if (cultureInfo == null)
            {
                throw new ArgumentNullException("cultureInfo");
            }

            StringBuilder builder = new StringBuilder();

            // "F" plus the resolution fixes the number of decimals. For example, resolution 3
            // formats 12.3456 as "12.346" in the given culture. Reading Quantity on an
            // uninitialised measurement throws InvalidOperationException.
            builder.Append(string.Format(cultureInfo, "{0:F" + measurement.Resolution + "}", measurement.Quantity));

            if (!string.IsNullOrEmpty(format))
            {
                // Upper-casing lets "s", "u", "su" and "{0:su}" match the constants.
                format = format.ToUpperInvariant();
            }

            switch (format)
            {
                case MeasurementFormatProvider.SignFormat:
                case MeasurementFormatProvider.SignFormat1:
                    // Zero also gets a plus sign, giving "+0.000". Negative values already carry
                    // their own minus sign.
                    if (measurement.Quantity >= 0)
                    {
                        builder.Insert(0, "+");
                    }

                    break;
                case MeasurementFormatProvider.UnitFormat:
                case MeasurementFormatProvider.UnitFormat1:
                    // The unit text is appended directly after the number, with no separator.
                    builder.Append(measurement.Unit.ToString("{0}", cultureInfo));
                    break;
                case MeasurementFormatProvider.FullFormat:
                case MeasurementFormatProvider.FullFormat1:
                    if (measurement.Quantity >= 0)
                    {
                        builder.Insert(0, "+");
                    }

                    // Unlike "U", the full format puts a space between the number and the unit.
                    builder.Append(measurement.Unit.ToString(" {0}", cultureInfo));
                    break;
                default:
                    if (string.IsNullOrEmpty(format))
                    {
                        break;
                    }

                    // Any other format is treated as a double format string. Resolution and unit
                    // are ignored, and cultureInfo supplies the number formatting.
                    return measurement.Quantity.ToString(format, cultureInfo);
            }

            return builder.ToString();
        }

        /// <summary>
        /// Formats the specified <see cref="Measurement"/> using the specified format specifier and
        /// culture information to the format this instance.
        /// </summary>
        /// <param name="measurement">The measurement to format.</param>
        /// <param name="format">
        /// A standard or custom numeric format string.
        /// </param>
        /// <param name="cultureInfo">
        /// An object that supplies format information about this instance.
        /// </param>
        /// <param name="resolution">
        /// The number of places after the decimal point when formatting.
        /// </param>
        /// <returns>
        /// A string representation of this instance, formatted with the default format
        /// specified by <paramref name="format"/> and the current culture specified
        /// <paramref name="cultureInfo"/>.
        /// </returns>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="cultureInfo"/> is <see langword="null"/>.
        /// </exception>
        internal static string Format(
            Measurement measurement,
            string format,
            CultureInfo cultureInfo,
            int? resolution = null)
        {
            if (cultureInfo == null)
            {
                throw new ArgumentNullException("cultureInfo");
            }

            // Values that cannot be shown as a number produce an empty string instead of
            // "Infinity", "NaN" or a huge figure.
            if (NumberNA(measurement))
            {
                return string.Empty;
            }

            StringBuilder builder = new StringBuilder();

            int measurementResolution = measurement.Resolution;

            // The override changes only the number of decimals. Sign and unit handling are the
            // same as without it.
            if (resolution.HasValue)
            {
                measurementResolution = resolution.Value;
            }

            builder.Append(string.Format(cultureInfo, "{0:F" + measurementResolution + "}", measurement.Quantity));

            if (!string.IsNullOrEmpty(format))
            {
                format = format.ToUpperInvariant();
            }

            switch (format)
            {
                case MeasurementFormatProvider.SignFormat:
                case MeasurementFormatProvider.SignFormat1:
                    if (measurement.Quantity >= 0)
                    {
                        builder.Insert(0, "+");
                    }

                    break;
                case MeasurementFormatProvider.UnitFormat:
                case MeasurementFormatProvider.UnitFormat1:
                    builder.Append(measurement.Unit.ToString("{0}", cultureInfo));
                    break;
                case MeasurementFormatProvider.FullFormat:
                case MeasurementFormatProvider.FullFormat1:
                    if (measurement.Quantity >= 0)
                    {
                        builder.Insert(0, "+");
                    }

                    // In this overload the full format appends the unit with no space between
                    // number and unit.
                    builder.Append(measurement.Unit.ToString("{0}", cultureInfo));
                    break;
                default:
                    if (string.IsNullOrEmpty(format))
                    {
                        break;
                    }

                    // Could be a format for a double,
                    return measurement.Quantity.ToString(format, cultureInfo);
            }

            return builder.ToString();
        }

        /// <summary>
        /// Determines whether the specified quantity is not available.
        /// </summary>
        /// <param name="m">The measurement to check.</param>
        /// <returns>
        /// <see langword="true"/> if the specified quantity is not available; otherwise
        /// <see langword="false"/>.
        /// </returns>
        private static bool NumberNA(Measurement m)
        {
            // Quantity is read several times, once per conversion. The extreme double values are
            // also treated as "not available".
            if (double.IsInfinity(m.Quantity) || double.IsNaN(m.Quantity) || m.Quantity == double.MaxValue ||
                m.Quantity == double.MinValue)
            {
                return true;
            }

            return false;
        }
        #endregion InternalMethods
    }
}
