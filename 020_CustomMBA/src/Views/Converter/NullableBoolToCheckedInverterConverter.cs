/*
 * Shows checked only when the nullable bool is false, so a control bound through it marks an
 * explicit no; checking it writes false back, and unchecking writes null rather than true, leaving
 * the source unanswered.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace CustomMBA.Views.Converter
{
    public class NullableBoolToCheckedInverterConverter : IValueConverter
    {
        #region Methods

        public object Convert(
          object value,
          Type targetType,
          object parameter,
          CultureInfo culture)
        {
            bool? val = value as bool?;
            if (val.HasValue && val == false)
                return true;

            return false;
        }

        public object ConvertBack(
          object value,
          Type targetType,
          object parameter,
          CultureInfo culture)
        {
            bool? val = value as bool?;
            if (val.HasValue && val == true)
                return false;

            return null;

        }
        #endregion
    }
}
