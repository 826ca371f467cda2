/*
 * Turns a selectable channel item into a fresh icon element chosen by the item's DataKey, wired so
 * the icon follows the item's selection. The constructor's table names the icon type for each key.
 * Conversion looks up the key, creates a new element of that type, hands it to an
 * IconPresenterBridge and returns the bridge's icon. Values that are not ISelectableItem, and keys
 * not in the table, give null.
 */
using System;
using System.Collections.Generic;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Presentation.UI.Controls;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Converters
{
    public class ChannelIconConverter : IValueConverter
    {
        /// <summary>
        /// Keys match exactly and case-sensitively; the three MaterialTemperature keys share one
        /// icon type.
        /// </summary>
        private Dictionary<string, IconPresenter> environmentalIcon;

        /// <summary>
        /// Each converter instance keeps one presenter per key as a template; every conversion
        /// creates a new element of that template's type.
        /// </summary>
        public ChannelIconConverter()
        {
            environmentalIcon = new Dictionary<string, IconPresenter>();
            environmentalIcon.Add("Environment", new WeatherStationWhite());
            environmentalIcon.Add("Measurements", new Measurements());
            environmentalIcon.Add("Information", new Info());
            environmentalIcon.Add("AirPressure", new Pressure());
            environmentalIcon.Add("AirTemperature", new Temperature());
            environmentalIcon.Add("AirHumidity", new Humidity());
            environmentalIcon.Add("MaterialTemperature1", new MaterialTemp());
            environmentalIcon.Add("MaterialTemperature2", new MaterialTemp());
            environmentalIcon.Add("MaterialTemperature3", new MaterialTemp());
            environmentalIcon.Add("ATA", new Distance());
            environmentalIcon.Add("ATB", new StraightnessX());
            environmentalIcon.Add("ATC", new StraightnessY());
            environmentalIcon.Add("ARA", new Roll());
            environmentalIcon.Add("ARB", new Yaw());
            environmentalIcon.Add("ARC", new Pitch());
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var item = value as ISelectableItem;
            if (item != null)
            {
                // DataKey must not be null, because a dictionary lookup throws on a null key.
                if (environmentalIcon.ContainsKey(item.DataKey))
                {
                    IconPresenter icon = (IconPresenter)Activator.CreateInstance(environmentalIcon[item.DataKey].GetType());
                    // The bridge is not stored here; its subscription to the item's
                    // PropertyChanged keeps it, and the icon, following the item's IsSelected.
                    IconPresenterBridge iconPresenterBridge = new IconPresenterBridge(item, icon);
                    return iconPresenterBridge.Icon;
                }                
            }
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
