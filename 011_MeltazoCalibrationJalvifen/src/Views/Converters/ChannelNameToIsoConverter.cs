/*
 * Converts channel names between the application's own naming and ISO naming for display, but only
 * while the DisplayIsoChannelNames setting is on. Null, empty or non-string values, and every
 * value while the setting is off, pass through unchanged. Convert and ConvertBack mirror each
 * other through ErrorNameConverter.
 */
using System;
using System.Globalization;
using System.Windows.Data;

using Meltazo.Calibration.Jalvifen.Constants;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
	public class ChannelNameToIsoConverter : IValueConverter
	{
		#region IValueConverter implementation
		public object Convert (object value, Type targetType, object parameter, CultureInfo culture)
		{
			string inputString = value as string;
			if ( string.IsNullOrEmpty (inputString))
			{
				return value;
			}

			// The setting is read on each call rather than cached, so a change takes effect the
			// next time a binding runs the conversion.
			if (!Properties.Settings.Default.DisplayIsoChannelNames)
			{
				return value;
			}

			return ErrorNameConverter.ConvertToIso (inputString);
		}

		public object ConvertBack (object value, Type targetType, object parameter, CultureInfo culture)
		{
            string inputString = value as string;
            if (string.IsNullOrEmpty(inputString))
            {
                return value;
            }

            if (!Properties.Settings.Default.DisplayIsoChannelNames)
            {
                return value;
            }

            return ErrorNameConverter.ConvertToMeltazo(inputString);
        }
        #endregion
	}
}
