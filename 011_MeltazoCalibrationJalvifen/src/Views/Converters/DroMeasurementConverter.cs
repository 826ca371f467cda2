/*
 * Formats a readout reading from two bindings: a Measurement and an int count of decimal places. A
 * wrong-typed binding or a reading equal to Measurement.Null gives DependencyProperty.UnsetValue.
 * A NaN quantity becomes a dash placeholder sized to the resolution. Any other reading is rebuilt
 * with the bound resolution and formatted with the "U" format in the current culture.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using System.Windows;
using System.Windows.Data;

using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
	public class DroMeasurementConverter : IMultiValueConverter
	{
		#region IMultiValueConverter implementation
		[SuppressMessage ("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public object Convert (object[] values, Type targetType, object parameter, CultureInfo culture)
		{
			Guard.ArgumentNotNull (values, nameof (values));

			// Both type checks must pass before the casts below, which would otherwise throw.
			if (!(values[0] is Measurement) || !(values[1] is int))
			{
				return DependencyProperty.UnsetValue;
			}

			Measurement reading = (Measurement)values[0];
		    int resolution = default(int);
            // The type of the second binding was checked above.
            resolution = (int)values[1];

            string formattedReading = string.Empty;

            // An empty reading gives the unset value.
            if (reading == Measurement.Null)
			{
				return DependencyProperty.UnsetValue;
			}

			if (double.IsNaN (reading.Quantity))
			{
				var resolutionPaddingBuilder = new StringBuilder ();
				for (int index = 0; index < resolution; index++)
				{
				    resolutionPaddingBuilder.Append ("-");
				}

				// The layout is fixed and formatted invariantly, but the separator comes from the
				// current culture. With resolution 3, a '.' separator and unit symbol mm, the
				// result is "-.---mm", and resolution 0 gives "-.mm".
				formattedReading = string.Format (CultureInfo.InvariantCulture, "-{0}{1}{2}", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator,resolutionPaddingBuilder, reading.Unit.Symbol);
			}
			else
			{
				// Building a new Measurement applies the bound resolution in place of the
				// reading's own when the text is produced.
				formattedReading = new Measurement(reading.Quantity, reading.Unit, resolution).ToString("U", CultureInfo.CurrentCulture);
			}

            return formattedReading;
        }

		public object[] ConvertBack (object value, Type[] targetTypes, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException ();
		}
        #endregion
	}
}
