/*
 * Turns a ChannelError into the text for a data grid value cell. A missed error shows the resource
 * missing-target symbol, and any other error shows its Value after ToLocale. Input that is not a
 * ChannelError gives DependencyProperty.UnsetValue, and ConvertBack is not supported.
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
	public class DisplayableErrorValueConverter : IValueConverter
	{
		#region IValueConverter implementation
		public object Convert (object value, Type targetType, object parameter, CultureInfo culture)
		{
			ChannelError error = value as ChannelError;
			if ( error == null )
			{
				return DependencyProperty.UnsetValue;
			}

			if ( error.IsMissed )
			{
				return string.Format (CultureInfo.InvariantCulture, "{0}", Resources.DataGrid_MissingTargetSymbol);
			}
		    var errorMeasurement = error.Value;
		    // The result of ToLocale is assigned back, and that returned value is the one
		    // formatted.
		    errorMeasurement = errorMeasurement.ToLocale ();
		   
		    return errorMeasurement.ToString ();
		}

		public object ConvertBack (object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException ();
		}
        #endregion
	}
}
