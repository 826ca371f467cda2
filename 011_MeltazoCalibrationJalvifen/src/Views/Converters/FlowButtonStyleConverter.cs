/*
 * Picks one of three button styles for a navigation flow button from five bindings: the command
 * name, the NavigationCommand list, and the middle, forward and back styles. The command with the
 * lowest Index, or the only command, gets the middle style. The command with the highest Index
 * gets the back style, and any other command gets the forward style.
 */
using Meltazo.Calibration.Jalvifen.Models.Navigation;

using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Collections.Generic;
using System.Linq;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
    public class FlowButtonStyleConverter : IMultiValueConverter
    {
        #region IMultiValueConverter implementation
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null)
            {
                return Binding.DoNothing;
            }

            string flowCommandName = values[0] as string;
            IEnumerable<NavigationCommand> flowCommandList = values[1] as IEnumerable<NavigationCommand>;
            Style middleStyle = values[2] as Style;
            Style forwardStyle = values[3] as Style;
            Style backStyle = values[4] as Style;

            // If any binding is missing or has the wrong type, Binding.DoNothing leaves the
            // button's current style in place.
            if (flowCommandName == null || flowCommandList == null || middleStyle == null || forwardStyle == null || backStyle == null)
            {
                return Binding.DoNothing;
            }

            // With indexes 0, 1 and 2, the command at 0 gets middleStyle, 2 gets backStyle and 1
            // gets forwardStyle. When several commands share the name, the first match in the list
            // decides.
            if (flowCommandList.Count() == 1 ||
                flowCommandList.Where(x => x.Name == flowCommandName).First().Index == flowCommandList.Min(x => x.Index))
            {
                return middleStyle;
            }

            if (flowCommandList.Where(x => x.Name == flowCommandName).First().Index == flowCommandList.Max(x => x.Index))
            {
                return backStyle;
            }

            return forwardStyle;
        }
        
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
        #endregion
    }
}
