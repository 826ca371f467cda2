namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using System;
    using System.Windows.Data;

    /// <summary>
    ///  Converter for switching Boolean to inverted Boolean
    /// </summary>
    public class BooleanToIsEnabledConverter : IValueConverter
    {
        #region IValueConverter Members

        /// <summary>
        /// Does the conversion of Boolean to reversed Boolean
        /// </summary>
        /// <param name="value">The value to convert</param>
        /// <param name="targetType">Type we need</param>
        /// <param name="parameter">Param we pass in e.g. an index</param>
        /// <param name="culture">Culture info</param>
        /// <returns>An object of the specified target type</returns>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Only real Booleans are inverted, so true disables the target and false enables it.
            if (value is bool)
            {
                return !(bool)value;
            }

            // Null or non-Boolean values pass through unchanged rather than being coerced.
            return value;
        }

        /// <summary>
        /// Converts back
        /// </summary>
        /// <param name="value">The value to convert</param>
        /// <param name="targetType">Type we need</param>
        /// <param name="parameter">Param we pass in e.g. an index</param>
        /// <param name="culture">Culture info</param>
        /// <returns>An object of the specified target type</returns>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The binding must be one-way; a two-way binding would throw here when the target
            // changes.
            throw new NotImplementedException();
        }

        #endregion
    }
}
