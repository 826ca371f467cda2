/*
 * Builds display text for a measured distance from two bound values, a Measurement and a
 * calibrated flag. An uncalibrated or NaN reading shows a dashed placeholder with the unit symbol;
 * otherwise the Measurement formats itself. ConvertBack is not supported.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Views.Converters.XM60
{
    public class XM60DistanceConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // A null array returns Binding.DoNothing, which leaves the target's current text in
            // place.
            if (values == null)
            {
                return Binding.DoNothing;
            }

            // Expects values[0] to be a Measurement and values[1] a bool; while either is not yet
            // resolved, UnsetValue is returned.
            if (!(values[0] is Measurement) || !(values[1] is bool))
            {
                return DependencyProperty.UnsetValue;
            }

            Measurement measuredDistance = (Measurement)values[0];
            bool isCalibrated = (bool)values[1];
            string displayString = string.Empty;

            // Measurement.Null also yields UnsetValue, the same result as unresolved inputs.
            if (measuredDistance == Measurement.Null)
            {
                return DependencyProperty.UnsetValue;
            }

            if (double.IsNaN(measuredDistance.Quantity) || !isCalibrated)
            {
                // Produces a dash, the current culture's decimal separator, six dashes and the
                // unit symbol; with '.' and a symbol "mm" it reads "-.------mm".
                displayString = string.Format(CultureInfo.InvariantCulture, "-{1}------" + "{0}", measuredDistance.Unit.Symbol, CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            }
            else
            {
                displayString = measuredDistance.ToString("U", CultureInfo.CurrentCulture);
            }

            return displayString;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
