/*
 * Fills the splash window's name and version labels from the calling assembly's title and
 * informational-version attributes, falling back to a two-part assembly version, and then hides
 * the beta watermark.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Interaction logic for SplashScreen.xaml
    /// </summary>
    public partial class SplashScreen : Window
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SplashScreen"/> class.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")]
        public SplashScreen()
        {
            this.InitializeComponent();

            var informationalVersion = string.Empty;

            // GetCallingAssembly returns the assembly of the method that called this constructor,
            // so the labels describe that caller's assembly.
            Assembly currentAssembly = Assembly.GetCallingAssembly();

            var attributes = currentAssembly.GetCustomAttributes(true);

            foreach (var attribute in attributes)
            {
                if (attribute is AssemblyTitleAttribute)
                {
                    LabelName.Content = (attribute as AssemblyTitleAttribute).Title;
                }

                if (attribute is AssemblyInformationalVersionAttribute)
                {
                    informationalVersion = (attribute as AssemblyInformationalVersionAttribute).InformationalVersion;
                }
            }

            if (String.IsNullOrEmpty(informationalVersion))
            {
                informationalVersion = currentAssembly.GetName().Version.ToString(2);
            }

            LabelVersionNum.Content = informationalVersion;

            BETAWatermark.Visibility = Visibility.Hidden;

        }
    }
}
