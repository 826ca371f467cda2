/*
 * Turns values for the data capture grid's cells and column headings into display text or icons.
 * The header converters wrap the bound value in a fixed label, and the index and run converters
 * shift zero-based positions to one-based numbers. Only the boolean inverter can convert back;
 * every other ConvertBack throws NotSupportedException, so those converters only work in one-way
 * bindings. Numbers and headings are formatted with the binding's culture.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Controls;
using System.Windows.Data;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
    // Converters of the data capture grid's columns (DataGridColumnsBehavior).

    public class BooleanInverterConverter : IValueConverter
    {
        /// <summary>
        /// Anything that is not a boxed true, including null or a non-bool, comes out as true.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return !(value is bool && (bool)value);
        }

        /// <summary>
        /// Converting back uses the same inversion, so a two-way binding flips the value again on
        /// its way to the source.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return !(value is bool && (bool)value);
        }
    }

    /// <summary>Heading of the target column: "Target (unit)".</summary>
    public class TargetHeaderConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value is inserted as it stands, e.g. a unit text of mm gives "Target (mm)"; null
            // gives "Target ()".
            return string.Format(culture, "Target ({0})", value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>Approach direction shown as the run forwards or run backwards icon.</summary>
    public class RunDirectionToImageConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only Reverse selects the backwards icon; any other direction, null or a value of
            // another type shows the forwards icon.
            if (value is ApproachDirectionKind && (ApproachDirectionKind)value == ApproachDirectionKind.Reverse)
            {
                return new RunBackwards();
            }
            return new RunForwards();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>One-based position of the row item in its DataGrid.</summary>
    public class TargetIndexConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // values[0] is the row item and values[1] the DataGrid; if the grid is missing or the
            // array is shorter, the cell stays blank.
            var grid = values.Length > 1 ? values[1] as DataGrid : null;
            // IndexOf is zero-based, so the third row (index 2) shows "3"; an item not found in
            // Items gives -1 and shows "0".
            return grid == null ? string.Empty : (grid.Items.IndexOf(values[0]) + 1).ToString(culture);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>Heading of the target index column with the number of targets.</summary>
    public class TargetIndexHeaderConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The bound value is expected to be the number of targets, e.g. 5 gives "Target (5)".
            return string.Format(culture, "Target ({0})", value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>Zero-based run index shown one-based.</summary>
    public class RunConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Run 0 is shown as "1"; a value that is not an int shows nothing.
            return value is int ? ((int)value + 1).ToString(culture) : string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>Heading of the run column with the number of runs.</summary>
    public class RunHeaderConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return string.Format(culture, "Run ({0})", value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>The error of the channel whose index is the parameter, or nothing when it has none yet.</summary>
    public class ChannelErrorMultiConverter : IValueConverter
    {
        /// <summary>
        /// Index, range and null checks come first, so a missing list, a bad index, a missed
        /// reading or a Measurement.Null value all show a blank cell.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var errors = value as IList<ChannelError>;
            // A parameter that is not a boxed int falls back to channel 0.
            var index = parameter is int ? (int)parameter : 0;
            if (errors == null || index < 0 || index >= errors.Count || errors[index].IsMissed || errors[index].Value.Equals(Measurement.Null))
            {
                return string.Empty;
            }
            // The measurement is formatted with a null format string and the binding's culture.
            return errors[index].Value.ToString(null, culture);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
