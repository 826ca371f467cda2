/*
 * Turns a ChannelError into the text for a data grid status cell. A missed error shows the
 * missing-target symbol from resources, and any other error shows its Status. Input that is not a
 * ChannelError yields DependencyProperty.UnsetValue, and ConvertBack is not supported.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
	[ValueConversion(typeof(ChannelError), typeof(string))]
	public class DisplayableErrorStatusConverter : IValueConverter
	{
		#region IValueConverter implementation
		public object Convert (object value, Type targetType, object parameter, CultureInfo culture)
		{
			ChannelError error = value as ChannelError;
			if ( error == null )
			{
				// UnsetValue lets the binding fall back to its FallbackValue or default rather
				// than show an empty string.
				return DependencyProperty.UnsetValue;
			}

			if ( error.IsMissed )
			{
				return string.Format (CultureInfo.InvariantCulture, "{0}", Resources.DataGrid_MissingTargetSymbol);
			}

			return error.Status;
		}

		public object ConvertBack (object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException ();
		}
        #endregion
	}
}
