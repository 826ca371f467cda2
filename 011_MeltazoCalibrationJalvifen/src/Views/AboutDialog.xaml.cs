/*
 * Shows the product title and the executing assembly's version, and dims the application's main
 * window from the moment the dialog is constructed until it starts closing. The OK button closes
 * the dialog, the licence button passes the request to the injected interaction service, and
 * clicking the support text opens the support link from resources.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Effects;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Interaction logic for AboutDialog.xaml.
    /// </summary>
    public partial class AboutDialog
    {
        private readonly IInteractionService m_interactionService;
        /// <summary>
        /// Captured once when the dialog is created, so the window that gets dimmed is the same one
        /// that is restored on closing.
        /// </summary>
        private readonly Window m_mainWindow = Application.Current.MainWindow;
        
        /// <summary>
        /// Creates a new instance of the AboutDialog class.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")]
        public AboutDialog(IInteractionService interactionService)
        {
            InitializeComponent();
    
            // this is required for WPFSTyles uses DynamicResource in xaml
            DataContext = this;

            m_interactionService = interactionService;

            LabelProductName.Content = Properties.Resources.ApplicationTitle;
            Version version = Assembly.GetExecutingAssembly().GetName().Version;
            LabelVersionNum.Content = version.ToString();
            // Dimming starts in the constructor, so the main window is dimmed even before the
            // dialog is shown.
            ApplyEffect(m_mainWindow);
            Closing += AboutDialog_Closing;
        }

        private void AboutDialog_Closing(object sender, CancelEventArgs e)
        {
            ClearEffect(m_mainWindow);
        }

        #region Event Handlers
        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void ViewLicenceButton_Click(object sender, RoutedEventArgs e)
        {
            m_interactionService.ShowLicenceAgreement();
        }

        private void ContentControl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Lets the user drag the dialog by this content area; DragMove needs the left button
            // to be down, which this handler guarantees.
            DragMove();
        }

        private void TextBlock_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Process.Start(new ProcessStartInfo(Properties.Resources.Website_SupportLink));
            // Marking the event handled stops the click from bubbling on to handlers on parent
            // elements.
            e.Handled = true;
        }
        #endregion
        #region Private Functions
        private static void ApplyEffect(Window win)
        {
            // An opacity mask uses only the brush's alpha, so a white brush at 0.5 renders the
            // whole window at half opacity.
            var brush = new SolidColorBrush(Colors.White) { Opacity = 0.5 };

            win.OpacityMask = brush;
        }

        private static void ClearEffect(Window win)
        {            
            // Removing the mask returns the window to full opacity.
            win.OpacityMask = null;
        }

        #endregion

    }
}
