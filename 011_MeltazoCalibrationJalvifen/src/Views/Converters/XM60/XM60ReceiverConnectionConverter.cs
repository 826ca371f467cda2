/*
 * Maps an XM60 connection status to the receiver's prefix text: an empty string for Good, the
 * XM60Status_ReceiverPreText resource for any other state.
 */
using System;
using System.Windows.Data;
using System.Globalization;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Jalvifen.Views.Converters.XM60
{
    [SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")]
    internal class XM60ReceiverConnectionConverter : IValueConverter
    {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A null value passes through as null.
            if (value == null)
            {
                return null;
            }

            // Any non-null value must be a boxed ConnectionStatus; unboxing anything else throws.
            var status = (ConnectionStatus)value;

            if (status == (ConnectionStatus.Good))
            {
                return "";
            }

            return Resources.XM60Status_ReceiverPreText;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
