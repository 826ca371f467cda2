/*
 * Chooses tooltip text for a measurement mode from two bindings, the MeasurementMode and a bool
 * open flag, with all text taken from resources. Only the two straightness modes use the flag:
 * when it is true they show their open-test text instead of the normal tooltip. A null array, a
 * first value that is not a MeasurementMode, or an unmatched mode gives an empty string.
 */
using System;
using System.Globalization;
using System.Windows.Data;

using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
    public class MeasurementModeToTooltipConverter : IMultiValueConverter
    {
        #region IMultiValueConverter implementation
        public object Convert (object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null)
            {
                return string.Empty;
            }

            if (!(values[0] is MeasurementMode))
            {
                return string.Empty;
            }

            MeasurementMode mode = (MeasurementMode)values[0];
            // The second binding is cast directly, so it must supply a bool for every mode,
            // including Linear and Angular, which never read it.
            bool isOpen = (bool)values[1];

            switch (mode)
            {
                case MeasurementMode.Linear:
                    return Resources.Tooltip_Linear;
                case MeasurementMode.Angular:
                    return Resources.Tooltip_Angular;
                case MeasurementMode.StraightnessLong:
                    // For example, StraightnessLong with isOpen true returns
                    // OpenTest_StraightnessLong, and with false returns Tooltip_StraightnessLong.
                    if (isOpen)
                    {
                        return Resources.OpenTest_StraightnessLong;
                    }

                    return Resources.Tooltip_StraightnessLong;
                case MeasurementMode.StraightnessShort:
                    if (isOpen)
                    {
                        return Resources.OpenTest_StraightnessShort;
                    }

                    return Resources.Tooltip_StraightnessShort;
                case MeasurementMode.MultiAxis:
                    return Resources.Tooltip_XM60Test;
                default:
                    return string.Empty;
            }
        }

        public object[] ConvertBack (object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException ();
        }
        #endregion
    }
}
