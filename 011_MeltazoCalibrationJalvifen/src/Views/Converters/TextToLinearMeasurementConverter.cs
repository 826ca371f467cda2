namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
  using System;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.Windows.Data;
  using Microsoft.Practices.ServiceLocation;
  using UnitService.Interface;

  /// <summary>
  /// Converts the string the user inputs into machine understandable linear measurement. Useful for input values generally.
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class TextToLinearMeasurementConverter : IValueConverter
  {
    /// <summary>
    /// Converts a linear measurement to local culture and precision, as per the units given by param e.g. In ->/<- MM
    /// </summary>
    /// <param name="value">The linear measurement going to the ViewModel</param>
    /// <param name="targetType">not used</param>
    /// <param name="parameter">not used</param>
    /// <param name="culture">The global user culture.</param>
    /// <returns>The value in local units and precision</returns>
    [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", Justification = "False positive, pass culture.")]
    public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      // Throws on null or a non-measurement value; no DoNothing guard here, unlike the back
      // conversion.
      var measurement = (Measurement)value;
      return measurement.ToLocale().ToString(culture);
    }

    /// <summary>
    /// Converts the string the user inputs into machine understandable linear measurement
    /// </summary>
    /// <param name="value">The user entered text to convert</param>
    /// <param name="targetType">Not used</param>
    /// <param name="parameter">The units given by param</param>
    /// <param name="culture">The global user culture.</param>
    /// <returns>
    /// A linear measurement value in local units and precision, as per param e.g. In ->/<- MM
    /// </returns>
    public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      var text = value as string;
      if (string.IsNullOrEmpty(text))
      {
        // Empty text and a missing unit leave the source unchanged, so clearing the box does not
        // reset the stored measurement.
        return Binding.DoNothing;
      }

      var localeUnit = parameter as string;
      if (string.IsNullOrEmpty(localeUnit))
      {
        return Binding.DoNothing;
      }

      double quantity;
      // Parses with the binding culture, so the decimal separator must match it; text that fails
      // to parse is ignored.
      if (double.TryParse(text, NumberStyles.Float, culture, out quantity))
      {
        var unitService = ServiceLocator.Current.GetInstance<IUnitService>();
        var unit = unitService.FindLocaleUnit("UT_LENGTH", localeUnit);
        // Rounds to the unit's precision so the stored value equals what is displayed, e.g. 2.3456
        // with precision 2 becomes 2.35, and 2.345 becomes 2.35, not 2.34.
        quantity = Math.Round(quantity, unit.DefaultPrecision, MidpointRounding.AwayFromZero);
        // The result stays in the user's chosen unit; no conversion to metres happens here.
        return new Measurement(quantity, unit);
      }

      return Binding.DoNothing;
    }
  }
}
