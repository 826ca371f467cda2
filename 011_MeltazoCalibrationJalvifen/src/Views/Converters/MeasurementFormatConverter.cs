/*
 * Formats one Measurement for display with its own ToString. A NaN quantity is instead shown as a
 * dash placeholder whose length follows the measurement's Resolution. Values that are not a
 * Measurement, or that equal Measurement.Null, return Binding.DoNothing so the target keeps its
 * current text. ConvertBack is not supported.
 */
using System;
using System.Globalization;
using System.Text;
using System.Windows.Data;

using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
    public class MeasurementFormatConverter : IValueConverter
    {
        #region IValueConverter implementation
        public object Convert (object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (!(value is Measurement))
            {
                return Binding.DoNothing;
            }

            Measurement reading = (Measurement)value;
            if (reading.Equals(Measurement.Null))
            {
                return Binding.DoNothing;
            }

            if (double.IsNaN (reading.Quantity))
            {
                return FormatAsNullString (reading);
            }
            else
            {
                return reading.ToString ();
            }
        }

        /// <summary>
        /// Builds two dashes, the current culture's decimal separator and one dash per decimal
        /// place, with no unit symbol. For example, Resolution 2 with a '.' separator gives
        /// "--.--", and Resolution 0 gives "--.".
        /// </summary>
        private static string FormatAsNullString (Measurement reading)
        {
            StringBuilder nullString = new StringBuilder ("--");
            nullString.Append (CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            for (int index = 0; index < reading.Resolution; index++)
            {
                nullString.Append("-");
            }

            return nullString.ToString ();
        }

        public object ConvertBack (object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException ();
        }
        #endregion
    }
}
