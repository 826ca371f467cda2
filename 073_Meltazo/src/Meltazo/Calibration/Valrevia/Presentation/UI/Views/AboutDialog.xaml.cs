/*
 * Opens external links in the system's default handler: an update address read from the
 * application settings, a hyperlink's own target, and a support address stored in the library
 * resources. The handlers mark the routed event as handled once they act, which stops it from
 * bubbling to parent elements.
 */
using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.Prism.Regions;
using System.Windows.Navigation;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using System.Diagnostics;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties;



namespace Meltazo.Calibration.Valrevia.Presentation.UI.Views
{
    /// <summary>
    /// Interaction logic for AboutDialog.xaml
    /// </summary>
    public partial class AboutDialog : UserControl, IView
    {
        public AboutDialog()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Acts only when the settings report an available update. A null or empty update URL skips
        /// the launch, but the click is still marked handled. With no update available, the event
        /// stays unhandled and keeps routing.
        /// </summary>
        private void button2_Click(object sender, RoutedEventArgs e)
        {
            if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable)
            {
                    if (!string.IsNullOrEmpty(ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Url))
                {
                    System.Diagnostics.Process.Start(new ProcessStartInfo(ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Url));
                }
                e.Handled = true;
            }
        }

        /// <summary>
        /// Serves a hyperlink's RequestNavigate event: the absolute form of the requested URI is
        /// launched through the shell instead of being navigated to inside the application.
        /// </summary>
        void techSupportNavigate(object sender, RequestNavigateEventArgs e)
        {
            System.Diagnostics.Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri));
            e.Handled = true;
        }

        #region IView Members

        /// <summary>
        /// A property used in data binding to get the data source for the view state.
        /// </summary>
        object IView.DataContext
        {
            get
            {
                return this.DataContext;
            }
            set
            {
                this.DataContext = value;
            }
        }

        #endregion

        /// <summary>
        /// The address comes from Infrastructure_LibraryResources.Website_SupportLink, not from the
        /// clicked element.
        /// </summary>
        private void TextBlock_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            System.Diagnostics.Process.Start(new ProcessStartInfo(Infrastructure_LibraryResources.Website_SupportLink));
            e.Handled = true;
        }
    }
}
