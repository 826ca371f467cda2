namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
  using System;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.Windows.Data;
  using Jalvifen.Models;
  using UI.Icons.LCPD;

  /// <summary>
  /// Converts a sensor and display status into icon view models.
  /// </summary>
  [ExcludeFromCodeCoverage]
  [SuppressMessage("NDepend", "ND1203:DecoupleVeryLargeCyclicTypeQuantityOfMembers", Justification = "Unavoidable as it converts the complete range of supported icons and statuses.")]
  public class SensorToIconConverter : IMultiValueConverter
  {
    /// <summary>
    /// Converts a sensor and display status into icon view models.
    /// </summary>
    /// <param name="values">A display name + display status of a sensor.</param>
    /// <param name="targetType">The type expected.</param>
    /// <param name="parameter">Unused.</param>
    /// <param name="culture">The global user culture.</param>
    /// <returns>An IconPresenter equivilant to the sensor and display status supplied.</returns>
    public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      // Expects exactly two bindings, sensor name then status; any other count shows no icon.
      if (values == null || values.Length != 2)
      {
        return null;
      }

      var sensor = values[0] as string;
      // An unset or non-status second value, or a missing sensor name, shows no icon.
      if (sensor == null || !(values[1] is CalibrationStatus))
      {
        return null;
      }

      var status = (CalibrationStatus)values[1];

      // Names are matched case-sensitively; any other sensor gets no icon. All numbered material
      // temperature sensors share one icon set.
      switch (sensor)
      {
        case "AirHumidity":
          return DetermineAirHumidityIcon(status);
        case "AirPressure":
          return DetermineAirPressureIcon(status);
        case "AirTemperature":
          return DetermineAirTemperatureIcon(status);
        case "MaterialTemperature1":
        case "MaterialTemperature2":
        case "MaterialTemperature3":
        case "MaterialTemperature":
          return DetermineMaterialTemperatureIcon(status);
      }

      return null;
    }

    /// <summary>
    /// Each Determine method maps CalibrationDue to orange and Expired to red; every other status
    /// gets the plain icon.
    /// </summary>
    private static object DetermineMaterialTemperatureIcon(CalibrationStatus status)
    {
      if (status == CalibrationStatus.CalibrationDue)
      {
        return new MaterialTempOrange();
      }
      else if (status == CalibrationStatus.Expired)
      {
        return new MaterialTempRed();
      }
      else
      {
        return new MaterialTemp();
      }
    }

    private static object DetermineAirTemperatureIcon(CalibrationStatus status)
    {
      if (status == CalibrationStatus.CalibrationDue)
      {
        return new TemperatureOrange();
      }
      else if (status == CalibrationStatus.Expired)
      {
        return new TemperatureRed();
      }
      else
      {
        return new Temperature();
      }
    }

    private static object DetermineAirPressureIcon(CalibrationStatus status)
    {
      if (status == CalibrationStatus.CalibrationDue)
      {
        return new PressureOrange();
      }
      else if (status == CalibrationStatus.Expired)
      {
        return new PressureRed();
      }
      else
      {
        return new Pressure();
      }
    }

    /// <summary>
    /// Only this one is typed IconPresenter; the others return object, which the binding treats the
    /// same.
    /// </summary>
    private static IconPresenter DetermineAirHumidityIcon(CalibrationStatus status)
    {
      if (status == CalibrationStatus.CalibrationDue)
      {
        return new HumidityOrange();
      }
      else if (status == CalibrationStatus.Expired)
      {
        return new HumidityRed();
      }
      else
      {
        return new Humidity();
      }
    }

    /// <summary>
    /// This conversion is not supported.
    /// </summary>
    /// <param name="value">No Used</param>
    /// <param name="targetTypes">No Used</param>
    /// <param name="parameter">No Used</param>
    /// <param name="culture">No Used</param>
    /// <returns>See summary.</returns>
    /// <exception cref="NotImplementedException">This conversion is not supported.</exception>
    public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
    {
      throw new NotImplementedException();
    }
  }
}
