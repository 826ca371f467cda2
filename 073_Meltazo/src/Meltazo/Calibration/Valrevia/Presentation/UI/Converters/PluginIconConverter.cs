/*
 * Picks the visual for a plugin name: a new 80 by 80 icon element for the four registered names, a
 * TextBlock with the name for any other non-empty string, and an empty IconPresenter for null,
 * empty or non-string values.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Converters
{
    public class PluginIconConverter : IValueConverter
    {
        private Dictionary<string, IconPresenter> pluginIcon;

        public PluginIconConverter()
        {
            pluginIcon = new Dictionary<string, IconPresenter>();
            // Names match exactly, including the space in "Rotational Parallelism".
            pluginIcon.Add("Restore", new Restore());
            pluginIcon.Add("Parallelism", new LinearParallelism());
            pluginIcon.Add("Rotational Parallelism", new RotationalParallelism());
            pluginIcon.Add("Squareness", new Squareness());            
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Built on every call but returned only when the value is null, empty or not a string.
            IconPresenter icon = new IconPresenter();
            
            var item = value as string;
            if (!string.IsNullOrEmpty(item))
            {    
                if (pluginIcon.ContainsKey(item))
                {
                    // A new instance of the registered icon type is returned and resized, so
                    // repeated conversions do not share one element.
                    icon = (IconPresenter)Activator.CreateInstance(pluginIcon[item].GetType());
                    icon.Width = 80;
                    icon.Height = 80;
                    return icon;
                }
                // For example, "Flatness" is not a key, so it shows as a TextBlock reading
                // Flatness.
                return new TextBlock {Text = item};
            }
            
            return icon;           
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
