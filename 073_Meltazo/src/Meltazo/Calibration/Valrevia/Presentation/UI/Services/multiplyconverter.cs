namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using System;
    using System.Windows.Data;

    /// <summary>
    /// Class to handle multiplication of values
    /// </summary>
    public class MultiplyConverter : IMultiValueConverter
    {
        /// <summary>
        /// Performs conversion from one object to multiple objects.
        /// </summary>
        /// <param name="values">Source values.</param>
        /// <param name="targetType">target type</param>
        /// <param name="parameter">Converter parameter</param>
        /// <param name="culture">culture</param>
        /// <returns>Converted object</returns>
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Starting at 1 means that with no double inputs the result is 1, and with one it is
            // that value.
            double result = 1;
            for (int i = 0; i < values.Length; ++i)
            {
                // Values that are not doubles, such as unset values or ints, are skipped rather
                // than counted as zero; for example 2.0, an int 3 and 4.0 give 8.
                if (values[i] is double)
                {
                    result *= (double)values[i];
                }
            }

            return result;
        }

        /// <summary>
        /// Performs conversion from multiple objects to another. 
        /// </summary>
        /// <param name="value">value to convert</param>
        /// <param name="targetTypes">target types</param>
        /// <param name="parameter">converter parameter</param>
        /// <param name="culture">culture</param>
        /// <returns>Converted object</returns>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
             // The binding must be one-way; a two-way binding would throw here.
             throw new Exception("Not implemented");
        }
    }
}
