/*
 * Builds the registration form's three text blocks from string resources. Each block is a leading
 * run, an underlined hand-cursor link styled with the blue brush resource, and a trailing run. A
 * click on the licence link is handed to a command on the data context, while the other two links
 * start a process with a fixed web address. All three blocks are built once, in the constructor,
 * after the XAML has loaded.
 */
namespace CustomMBA.Views
{
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for RegistrationView.xaml
    /// </summary>
    public partial class RegistrationView : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationView"/> class.
        /// </summary>
        public RegistrationView()
        {
            // InitializeComponent must run first, because the setup methods use the named text
            // blocks and look up the brush resource it makes reachable.
            this.InitializeComponent();
            this.SetupAnalyticsText();
            this.SetupDirectMarketingText();
            this.SetupLicenceAgreementText();
        }

        private void SetupLicenceAgreementText()
        {
            // Clearing first drops any inlines declared in the XAML, so the text is not shown
            // twice.
            this.txtLicence.Inlines.Clear();
            this.txtLicence.Inlines.Add(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_LicenceP1));
            // FindResource throws if the brush key cannot be resolved from this control.
            var underline = new System.Windows.Documents.Underline(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_LicenceLink)) { Foreground = (System.Windows.Media.Brush)this.FindResource("UI.BrushesBlue"), Cursor = System.Windows.Input.Cursors.Hand };
            underline.MouseLeftButtonDown += this.LicenceAgreementClicked;
            this.txtLicence.Inlines.Add(underline);
            this.txtLicence.Inlines.Add(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_LicenceP2));
        }

      private void LicenceAgreementClicked(object sender, System.Windows.Input.MouseButtonEventArgs e)
      {
         // The data context must be the registration view model; with any other type vm is null
         // and the next line throws.
         var vm = this.DataContext as ViewModels.RegistrationVM;
         // Checking CanExecute lets the view model decline to open the agreement.
         if (vm.OpenLicenceAgreement.CanExecute(null))
         {
            vm.OpenLicenceAgreement.Execute(null);
         }

         // Marking the event handled stops the click from bubbling to parent elements.
         e.Handled = true;
      }

      private void SetupDirectMarketingText()
        {
            this.txtDirectMarketing.Inlines.Clear();
            this.txtDirectMarketing.Inlines.Add(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_DirectMarketingP1));
            var underline = new System.Windows.Documents.Underline(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_DirectMarketingLink)) { Foreground = (System.Windows.Media.Brush)this.FindResource("UI.BrushesBlue"), Cursor = System.Windows.Input.Cursors.Hand };
            underline.MouseLeftButtonDown += this.DirectMarketingClicked;
            this.txtDirectMarketing.Inlines.Add(underline);
            this.txtDirectMarketing.Inlines.Add(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_DirectMarketingP2));
        }

        private void DirectMarketingClicked(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Unlike the licence click, this handler leaves the event unhandled, so it keeps
            // bubbling.
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("http://www.vendor.example/DataProtection"));
        }

        private void SetupAnalyticsText()
        {
            this.txtAnalytics.Inlines.Clear();
            this.txtAnalytics.Inlines.Add(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_AnalyticsP1));
            var underline = new System.Windows.Documents.Underline(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_AnalyticsLink)) { Foreground = (System.Windows.Media.Brush)this.FindResource("UI.BrushesBlue"), Cursor = System.Windows.Input.Cursors.Hand };
            underline.MouseLeftButtonDown += this.AnalyticsLinkClicked;
            this.txtAnalytics.Inlines.Add(underline);
            this.txtAnalytics.Inlines.Add(new System.Windows.Documents.Run(Properties.Resources.UserRegistration_AnalyticsP2));
        }

        private void AnalyticsLinkClicked(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Works like the marketing link but with a different fixed address, again leaving the
            // event unhandled.
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("http://www.telerik.com/analytics"));
        }
    }
}
