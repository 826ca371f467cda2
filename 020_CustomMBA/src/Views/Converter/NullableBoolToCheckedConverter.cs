/*
 * Maps a nullable bool to a checked state: only true shows checked, while false, null or a
 * non-bool value shows unchecked; unchecking writes null back rather than false, returning the
 * source to an unanswered state.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace CustomMBA.Views.Converter
{
  public class NullableBoolToCheckedConverter : IValueConverter
  {
    #region Methods

    public object Convert(
      object value,
      Type targetType,
      object parameter,
      CultureInfo culture)
    {
      bool? val = value as bool?;
      if (val.HasValue && val == true)
        return true;

      return false;
    }

    public object ConvertBack(
      object value,
      Type targetType,
      object parameter,
      CultureInfo culture)
    {
      bool? val = value as bool?;
      if (val.HasValue && val == true)
        return true;

      return null;
      
    }
    #endregion

  }
}
