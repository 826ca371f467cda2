using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService.UnitService
{
    /// <summary>
    /// Class to convert our Measurement object into a string for display in grids etc
    /// </summary>
    public class MeasurementTypeConverter : TypeConverter
    {
        /// <summary>
        /// The Unit Service object
        /// </summary>
        private IUnitService m_unitService;

        /// <summary>
        /// Unit Service
        /// </summary>
        public IUnitService UnitService
        {
            get
            {
                return m_unitService;
            }

            set
            {
                m_unitService = value;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MeasurementTypeConverter" /> class.
        /// </summary>
        public MeasurementTypeConverter()
        {
            // Any subscriber (normally an XmlUnitService) can fill in UnitService before the
            // converter is used; with no subscriber it stays null.
            if (Buildup != null)
            {
                Buildup(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when [build up].
        /// </summary>
        public static event EventHandler Buildup;

        /// <summary>
        /// Returns whether this converter can convert an object of one type to another.
        /// </summary>
        /// <param name="context">This <see cref="T:System.ComponentModel.ITypeDescriptorContext" />.</param>
        /// <param name="sourceType">The <see cref="T:System.Type" /> you wish to convert from.</param>
        /// <returns>True if this <see cref="T:System.ComponentModel.TypeConverter" /> can perform the conversion; otherwise, false.</returns>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return (sourceType == typeof(string)) || base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        /// Returns whether this converter can convert the object to the specified type.
        /// </summary>
        /// <param name="context">This <see cref="T:System.ComponentModel.ITypeDescriptorContext" />.</param>
        /// <param name="destinationType">The <see cref="T:System.Type" /> you wish to convert to.</param>
        /// <returns>
        ///   True if this <see cref="T:System.ComponentModel.TypeConverter" /> can perform the conversion; otherwise, false.
        /// </returns>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return (destinationType == typeof(Measurement)) || base.CanConvertTo(context, destinationType);
        }

        /// <summary>
        /// Converts the given object to the type of this converter, using the specified context and culture information.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value.</param>
        /// <returns>The Unit Service converted into the value</returns>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string delimited = value as string;

            if (delimited == null)
            {
                return base.ConvertFrom(context, culture, value);
            }

            // With no unit service the text cannot be resolved to a unit, so null is returned
            // rather than an exception.
            if (UnitService == null)
            {
                return null;
            }

            delimited = delimited.Trim();

            if (delimited.Length == 0)
            {
                return null;
            }

            // With no culture, the invariant culture is used, whose list separator is a comma.
            if (culture == null)
            {
                culture = CultureInfo.InvariantCulture;
            }

            // Only the first character of the list separator splits the text. The expected form is
            // "value, unit, dimension", for example "12.5,millimetres,Length" in the invariant
            // culture.
            char separator = culture.TextInfo.ListSeparator[0];
            // Empty pieces are dropped, so text with fewer than three parts makes the indexers
            // below throw ArgumentOutOfRangeException.
            List<string> valueArray = new List<string>(delimited.Split(new char[] { separator }, StringSplitOptions.RemoveEmptyEntries));

            // The number is parsed with the same culture as the separator, so text written by
            // ConvertTo in one culture reads back in that culture.
            double number = (double)TypeDescriptor.GetConverter(typeof(double)).ConvertFromString(context, culture, (string)valueArray[0]);
            string unitName = valueArray[1];
            string dimensionName = valueArray[2];

            IUnit unit = UnitService.FindUnit(unitName, dimensionName);

            return new Measurement(number, unit);
        }

        /// <summary>
        /// Converts the given value object to the specified type, using the specified context and culture information.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value.</param>
        /// <param name="destinationType">Type of the destination.</param>
        /// <returns>The Unit Service converted into the destination type</returns>
        /// <exception cref="System.ArgumentNullException">if destinationType is null</exception>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == null)
            {
                throw new ArgumentNullException("destinationType");
            }

            if ((value is Measurement) && (destinationType == typeof(string)))
            {
                Measurement measurement = (Measurement)value;

                if (culture == null)
                {
                    culture = CultureInfo.InvariantCulture;
                }

                string separator = culture.TextInfo.ListSeparator;

                TypeConverter converter = TypeDescriptor.GetConverter(typeof(double));

                string[] valueArray = new string[3];

                // The quantity is rounded to the measurement's resolution before writing; with
                // resolution 2, 3.14159 becomes 3.14, so converting back loses the digits that
                // were cut off.
                double quantity = Math.Round(measurement.Quantity, measurement.Resolution);

                valueArray[0] = converter.ConvertToString(context, culture, quantity);
                valueArray[1] = measurement.Unit.Name;
                valueArray[2] = measurement.Unit.ParentDimension.Name;

                // The output is the value, unit name and dimension name joined by the full list
                // separator, in the order ConvertFrom reads them.
                return string.Join(separator, valueArray);
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
