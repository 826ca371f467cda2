namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
  using System;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.Windows.Data;
  using Jalvifen.Models;
  using Sensors;
  using UnitService.Interface;

  /// <summary>
  /// Formats a sensor reading to it's string value with local units and format
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class SensorReadingConverter : IValueConverter
  {
    /// <summary>
    /// Formats a sensor reading to it's string value with local units and format.
    /// </summary>
    /// <param name="value">A sensor reading</param>
    /// <param name="targetType">Not Used</param>
    /// <param name="parameter">A string format for a measurement</param>
    /// <param name="culture">The global user culture.</param>
    /// <returns>A localized measurement in string form.</returns>
    [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId = "System.UInt32.ToString", Justification = "The string format here is not globalized.")]
    public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      // Only measurement readings are formatted; anything else leaves the target unchanged.
      var source = value as SensorReading<Measurement>;
      if (source == null)
      {
        return Binding.DoNothing;
      }

      // A missing format is treated as empty so both paths can use it without a null check.
      var formatParameter = parameter as string ?? string.Empty;
      // An invalid reading is shown as dashes but keeps the unit when the format asks for one, so
      // the column layout matches valid readings.
      if (!source.Valid)
      {
        return FormatAsNullString(source.ValueOf, formatParameter);
      }

      var valueOf = source.ValueOf;
      // Conversion to the user's units happens only for valid readings; the dash path uses the
      // unit the reading already carries.
      valueOf = valueOf.ToLocale();

      return valueOf.ToString(formatParameter, CultureInfo.CurrentCulture);
    }

    private static string FormatAsNullString(Measurement reading, string format)
    {
      var stringBuilder = new System.Text.StringBuilder("--");
      stringBuilder.Append(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
      for (int i = 0; i < reading.Resolution; i++)
      {
        stringBuilder.Append("-");
      }

      // Any "u" in the format string appends the unit after a space, e.g. "--.-- mm", matching
      // where a valid reading would show its unit.
      if (format.Contains("u") && reading.Unit != null)
      {
        stringBuilder.Append(reading.Unit.ToString(" {0}", CultureInfo.CurrentCulture));
      }

      return stringBuilder.ToString();
    }

    /// <summary>
    /// Not Used
    /// </summary>
    /// <param name="value">No Used</param>
    /// <param name="targetType">No Used</param>
    /// <param name="parameter">No Used</param>
    /// <param name="culture">No Used</param>
    /// <returns>No Used</returns>
    /// <exception cref="NotImplementedException">This conversion is not supported.</exception>
    public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      throw new NotImplementedException();
    }
  }
}
