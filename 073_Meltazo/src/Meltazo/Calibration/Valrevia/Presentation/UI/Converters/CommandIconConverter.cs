/*
 * Produces the visual for an application command: a new icon element when the command's Icon key
 * is in the table, otherwise a TextBlock showing the command's Name. The table's instances only
 * record which type to create for each key. A value that is not a command gives null, and
 * conversion is one-way.
 */
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Converters
{
    /// <summary>
    /// Maps a command's Icon key to an IconPresenter; a new element of the registered type is returned
    /// on each call for that key.
    /// </summary>
    public class CommandIconConverter : IValueConverter
    {
        /// <summary>
        /// Keys match exactly and case-sensitively; unlike the channel converter, the table has a
        /// Print key and no Environment key.
        /// </summary>
        private readonly Dictionary<string, IconPresenter> registeredIcons;

        public CommandIconConverter()
        {
            registeredIcons = new Dictionary<string, IconPresenter>();
            registeredIcons.Add("Print", new Print());
            registeredIcons.Add("Measurements", new Measurements());
            registeredIcons.Add("Information", new Info());
            registeredIcons.Add("AirPressure", new Pressure());
            registeredIcons.Add("AirTemperature", new Temperature());
            registeredIcons.Add("AirHumidity", new Humidity());
            registeredIcons.Add("MaterialTemperature1", new MaterialTemp());
            registeredIcons.Add("MaterialTemperature2", new MaterialTemp());
            registeredIcons.Add("MaterialTemperature3", new MaterialTemp());
            registeredIcons.Add("ATA", new Distance());
            registeredIcons.Add("ATB", new StraightnessX());
            registeredIcons.Add("ATC", new StraightnessY());
            registeredIcons.Add("ARA", new Roll());
            registeredIcons.Add("ARB", new Yaw());
            registeredIcons.Add("ARC", new Pitch());
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var item = value as IApplicationCommand;
            if (item != null)
            {
                // Icon must not be null, because ContainsKey throws on a null key.
                if (registeredIcons.ContainsKey(item.Icon))
                {
                    // Unlike the plugin converter, no size is set on the new element.
                    return Activator.CreateInstance(registeredIcons[item.Icon].GetType());
                }
                
                return new TextBlock{Text = item.Name};
            }
   
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
