namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
  using System;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.Windows.Data;
  using Microsoft.Practices.ServiceLocation;
  using UnitService.Interface;

  /// <summary>
  /// Converts a raw metre value to local precision and units for bias
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class StringFormatPrecisionConverter : IValueConverter
  {
    /// <summary>
    /// Converts a raw metre value to local precision and units
    /// </summary>
    /// <param name="value">The value in serivce units</param>
    /// <param name="targetType">Not Used</param>
    /// <param name="parameter">Not Used</param>
    /// <param name="culture">The global user culture.</param>
    /// <returns>The value in local units and precision</returns>
    [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId = "System.Double.ToString(System.String,System.IFormatProvider)", Justification = "I do pass the culture - this is a false positive.")]
    [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId = "System.UInt32.ToString(System.String)", Justification = "The format here is global and untranslatable.")]
    public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      // The bound value must be a boxed double in metres; null or another numeric type throws
      // here.
      var raw = (double)value;
      var unitService = ServiceLocator.Current.GetInstance<IUnitService>();
      // The input is always taken as metres, whatever the user's units, then converted to the
      // user's target length unit.
      var serviceLengthUnit = unitService.FindUnit("metres", "UT_LENGTH");
      var uiLengthUnit = unitService.FindLocaleUnit("UT_LENGTH", "Target");
      var accurateValue = new Measurement(raw, serviceLengthUnit);
      var precisedValue = accurateValue.ToUnit(uiLengthUnit);
      // Precision comes from the UI unit, e.g. DefaultPrecision 3 gives format "N3", so 0.0125 m
      // shown in mm reads "12.500" with group separators.
      return precisedValue.Quantity.ToString(string.Format(culture, "N{0}", uiLengthUnit.DefaultPrecision), culture);
    }

    /// <summary>
    /// Outforbidden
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
