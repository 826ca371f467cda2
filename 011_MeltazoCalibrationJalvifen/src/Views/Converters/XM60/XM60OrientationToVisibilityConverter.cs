/*
 * Shows an element only when the bound string is non-empty: null or empty gives Collapsed,
 * anything else Visible.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Globalization;

namespace Meltazo.Calibration.Jalvifen.Views.Converters.XM60
{
    public class XM60OrientationToVisibilityConverter : IValueConverter
    {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null) return Visibility.Collapsed;
            // The cast throws InvalidCastException if the bound value is not a string.
            if (string.IsNullOrEmpty((string)value)) return Visibility.Collapsed;
            return Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
