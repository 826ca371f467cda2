/*
 * Maps a MeasurementMode to a newly created icon object for that mode. Null, a value that is not a
 * MeasurementMode, or a mode with no case all return null, so the bound target shows no icon.
 * ConvertBack is not supported.
 */
using System;
using System.Windows.Controls;
using System.Globalization;
using System.Windows.Data;

using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.UI.Icons.LCPD;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
    /// <summary>
    /// Gets an icon for the measurement mode
    /// </summary>
    public class MeasurementModeToImageConverter : IValueConverter
    {
        #region IValueConverter implementation
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null) 
            {
                return null;
            }

            if (!(value is MeasurementMode))
            {
                return null;
            }

            // Each call creates a new icon object, so bindings never share one instance.
            switch ((MeasurementMode)value)
            {
                case MeasurementMode.Angular:
                    return new AngularLine();
                case MeasurementMode.Linear:
                    return new LinearLine();
                case MeasurementMode.StraightnessLong:
                    return new StraightnessLongRange();
                case MeasurementMode.StraightnessShort:
                    return new StraightnessShortRange();
                case MeasurementMode.MultiAxis:
                    return new Measurement6DOF();
                // Any MeasurementMode value without a case here, including one added later, gets
                // no icon.
                default:
                    return null;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
