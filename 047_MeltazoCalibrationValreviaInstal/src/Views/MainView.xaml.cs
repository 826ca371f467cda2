using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views
{
    public partial class MainView
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MainView"/> class.
        /// </summary>
        public MainView()
        {
            // InitializeComponent must run first, since label1, textBlockVersion and BETAWatermark
            // are null until the XAML has been loaded.
            this.InitializeComponent();

            // The window title is copied from the localized header text, so it follows the UI
            // culture in force when the window is built.
            this.Title = this.label1.Text;

            // Recover the product version here and set to the Main View
            this.textBlockVersion.Text = string.Format("v {0}.{1}",
                Assembly.GetExecutingAssembly().GetName().Version.Major,
                Assembly.GetExecutingAssembly().GetName().Version.Minor);

            // Now hide the BETA watermark
            this.BETAWatermark.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Only one step view is shown at a time, because clearing the grid first removes the
        /// previous one before the new one is added.
        /// </summary>
        internal void ShowView(UserControl view)
        {
            this.gridMain.Children.Clear();
            this.gridMain.Children.Add(view);
        }
    }
}
