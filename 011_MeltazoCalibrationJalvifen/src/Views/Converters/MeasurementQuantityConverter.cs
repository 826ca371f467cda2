namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
  using System;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.Windows.Data;
  using UnitService.Interface;

  /// <summary>
  /// Handles measurement calculation to be displayed in the viewmodel
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class MeasurementQuantityConverter : IValueConverter
  {
    /// <summary>
    /// Handles the binding convertion.
    /// </summary>
    /// <param name="value">the measutrement object to give local.</param>
    /// <param name="targetType">not used indepth</param>
    /// <param name="parameter">not used indepth</param>
    /// <param name="culture">culture for localization.</param>
    /// <returns>returns the localized measurement to show on the viewmodel</returns>
    public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      // Non-measurement values and the Null sentinel leave the target unchanged rather than
      // clearing it.
      if (!(value is Measurement))
      {
        return Binding.DoNothing;
      }

      var reading = (Measurement)value;
      if (reading.Equals(Measurement.Null))
      {
        return Binding.DoNothing;
      }

      // NaN marks a missing reading, shown as dashes sized to its resolution instead of "NaN".
      return double.IsNaN(reading.Quantity) ? FormatAsNullString(reading) : reading.ToLocale().ToString();
    }

    private static string FormatAsNullString(Measurement reading)
    {
      // Builds "--" plus the culture's decimal separator plus one dash per resolution digit, e.g.
      // resolution 3 in en-GB gives "--.---"; resolution 0 still leaves a trailing separator.
      var stringBuilder = new System.Text.StringBuilder("--");
      stringBuilder.Append(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
      for (int i = 0; i < reading.Resolution; i++)
      {
        stringBuilder.Append("-");
      }

      return stringBuilder.ToString();
    }

    /// <summary>
    /// Here the back convert nothing to do
    /// </summary>
    /// <param name="value">not used</param>
    /// <param name="targetType">not used</param>
    /// <param name="parameter">not used</param>
    /// <param name="culture">not used</param>
    /// <returns>nothing</returns>
    public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      throw new NotImplementedException();
    }
  }
}
