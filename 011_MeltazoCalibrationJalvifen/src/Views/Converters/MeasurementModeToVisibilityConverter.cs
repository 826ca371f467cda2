namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
  using System;
  using System.Diagnostics.CodeAnalysis;
  using System.Windows;
  using System.Windows.Data;
  using Jalvifen.Models;
  using UnitService.Interface;

  /// <summary>
  /// Handles measurement mode visibility in Your Part definetly
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class MeasurementModeToVisibilityConverter : IValueConverter
  {
    /// <summary>
    /// Handles the binding convertion - for visible elements
    /// </summary>
    /// <param name="value">mode</param>
    /// <param name="targetType">not used</param>
    /// <param name="parameter">the parameter object to set visibility the para type used are ChannelSelection, MaterialCoe, FixedMaterialTemperature, PositionBased, GraphChannelSelection, AlignmentView, AlignmentStatusDisplay, AutoDetectAxis</param>
    /// <param name="culture">for localization purpose.</param>
    /// <returns>retunr visibility</returns>
    public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      // A null mode shows every control, before any parameter check, so an unset mode never hides
      // anything.
      if (value == null)
      {
        return Visibility.Visible;
      }

      // The unboxing cast throws if the bound value is anything but a MeasurementMode.
      var mode = (MeasurementMode)value;
      var para = parameter as string;
      // A missing or non-string parameter makes para null and this call throws; the parameter must
      // be one of the names tested below.
      if (para.Equals("ChannelSelection"))
      {
        return (mode == MeasurementMode.Linear || mode == MeasurementMode.MultiAxis) ? Visibility.Collapsed : Visibility.Visible;
      }

      if (para.Equals("MaterialCoe") || para.Equals("FixedMaterialTemperature"))
      {
        // These two keys, and PositionBased below, are the exact inverse of ChannelSelection:
        // shown only for None or MultiAxis.
        return (mode == MeasurementMode.Linear || mode == MeasurementMode.MultiAxis) ? Visibility.Visible : Visibility.Collapsed;
      }

      if (para.Equals("PositionBased"))
      {
        return (mode == MeasurementMode.Linear || mode == MeasurementMode.MultiAxis) ? Visibility.Visible : Visibility.Collapsed;
      }

      if (para.Equals("GraphChannelSelection"))
      {
        // The graph channel selection and AutoDetectAxis keys are shown only in MultiAxis;
        // AlignmentView and AlignmentStatusDisplay are the inverse.
        return mode == MeasurementMode.MultiAxis ? Visibility.Visible : Visibility.Collapsed;
      }

      if (para.Equals("AlignmentView"))
      {
        return mode == MeasurementMode.MultiAxis ? Visibility.Collapsed : Visibility.Visible;
      }

      if (para.Equals("AlignmentStatusDisplay"))
      {
        return mode == MeasurementMode.MultiAxis ? Visibility.Collapsed : Visibility.Visible;
      }

      if (para.Equals("AutoDetectAxis"))
      {
        return mode == MeasurementMode.MultiAxis ? Visibility.Visible : Visibility.Collapsed;
      }

      // An unknown key yields Hidden, which keeps layout space, unlike the Collapsed results
      // above.
      return Visibility.Hidden;
    }

    /// <summary>
    /// convertbak not used.
    /// </summary>
    /// <param name="value">mode</param>
    /// <param name="targetType">not used</param>
    /// <param name="parameter">parameter not used</param>
    /// <param name="culture">for localization.</param>
    /// <returns>converted back</returns>
    /// <exception cref="NotImplementedException">not implemented.</exception>
    public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
    {
      throw new NotImplementedException();
    }
  }
}
