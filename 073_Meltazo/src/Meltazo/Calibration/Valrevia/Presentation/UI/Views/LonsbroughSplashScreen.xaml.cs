using System.Windows;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// This is the window and code behind that displays the Lonsbrough splash screen at start up.
    /// </summary>
    public partial class LonsbroughSplashScreen : Window
    {
        /// <summary>
        /// The splash window is shown at start-up; all of its content comes from the XAML.
        /// </summary>
        public LonsbroughSplashScreen()
        {
            InitializeComponent();
        }
    }
}
