namespace Meltazo.Calibration.Jalvifen.Views.Styles
{
    using System;
    using System.Linq;
    using System.Windows;

    using Microsoft.Practices.Prism.PubSubEvents;

    using Meltazo.Calibration.Jalvifen.Infrastructure;
    using Meltazo.Calibration.Jalvifen.Models;
    using Meltazo.Calibration.Jalvifen.Properties;
    using Properties = Jalvifen.Properties;

    /// <summary>
    /// Code for changing the current theme
    /// </summary>
    public class ThemeHandler : IThemeHandler
    {
        private IEventAggregator m_eventAggregator;
        private ResourceDictionary m_jalvifenOnyxStyles;
        private ResourceDictionary m_jalvifenOpalStyles;

        /// <summary>
        /// Initializes a new instance of the <see cref="ThemeHandler"/> class.
        /// </summary>
        /// <param name="eventAggregator"></param>
        public ThemeHandler(IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(eventAggregator, nameof(eventAggregator));

            m_eventAggregator = eventAggregator;

            // Check for null in case this is the collision designer dll, in which case this is not
            // the application we are looking for
            if (Application.Current != null)
            {
                // Both dictionaries are captured once here, so later swaps reuse these same
                // instances. If a URI is not found, the field stays null.
                m_jalvifenOnyxStyles = Application.Current.Resources.MergedDictionaries.FirstOrDefault(x =>
                    x.Source == new Uri("/Capture;component/Views/Styles/StylesOnyx.xaml", UriKind.RelativeOrAbsolute));

                m_jalvifenOpalStyles = Application.Current.Resources.MergedDictionaries.FirstOrDefault(x =>
                    x.Source == new Uri("/Capture;component/Views/Styles/StylesOpal.xaml", UriKind.RelativeOrAbsolute));
            }
        }

        /// <summary>
        /// Sets the current theme
        /// </summary>
        public void SetTheme(string theme)
        {
            SetTheme(theme, false);
        }

        /// <summary>
        /// Sets the current theme
        /// </summary>
        public void SetTheme(string theme, bool force)
        {
            // Skips the work when the saved theme already matches, ignoring case, unless force is
            // set. Passing force reapplies the theme, for example at startup when the saved
            // setting already holds it.
            if (!force && 0 == string.Compare(Jalvifen.Properties.Settings.Default.Theme, theme, StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            // Only the exact, case-sensitive "Opal" selects Opal. Any other value, including null
            // or "opal", falls through to Onyx.
            if ("Opal" == theme)
            {
                this.SetOpal();
            }
            else
            {
                this.SetOnyx();
            }

            // Notify the views of the change
            m_eventAggregator.GetEvent<ThemeChangedEvent>().Publish(EventArgs.Empty);
        }

        private void SetOnyx()
        {
            // The setting is stored before the Application check, so the choice is kept even with
            // no Application present.
            Jalvifen.Properties.Settings.Default.Theme = "Onyx";

            // Shortcut out, don't process any further if Application.Current is not set. 
            // This can happen for example when a program like collision designer is using
            // these dlls, and does not have an Application in which to store the theme
            if (null == Application.Current)
            {
                return;
            }

            // The other theme's dictionary is removed before this one is added, so its keys cannot
            // override the new theme.
            Application.Current.Resources.MergedDictionaries.Remove(m_jalvifenOpalStyles);

            // The Contains check prevents adding the same dictionary twice when a forced call
            // repeats the current theme.
            if (false == Application.Current.Resources.MergedDictionaries.Contains(m_jalvifenOnyxStyles))
            {
                Application.Current.Resources.MergedDictionaries.Add(m_jalvifenOnyxStyles);
            }

            // Also switches the shared style library so its controls follow the same theme.
            WPF_Styles.StyleSwitch.Style = WPF_Styles.MeltazoStyles.Onyx;
        }

        private void SetOpal()
        {
            Properties.Settings.Default.Theme = "Opal";

            // Shortcut out, don't process any further if Application.Current is not set. 
            // This can happen for example when a program like collision designer is using
            // these dlls, and does not have an Application in which to store the theme
            if (null == Application.Current)
            {
                return;
            }

            // Mirrors SetOnyx: the Onyx dictionary is removed first, then Opal is added once.
            Application.Current.Resources.MergedDictionaries.Remove(m_jalvifenOnyxStyles);

            if (false == Application.Current.Resources.MergedDictionaries.Contains(m_jalvifenOpalStyles))
            {
                Application.Current.Resources.MergedDictionaries.Add(m_jalvifenOpalStyles);
            }

            WPF_Styles.StyleSwitch.Style = WPF_Styles.MeltazoStyles.Opal;
        }
    }
}
