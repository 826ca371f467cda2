namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using System.Collections.ObjectModel;
    using System.Diagnostics;
    using System.Windows;
    using System.Windows.Input;
    using Infrastructure;
    using Properties;

    /// <summary>
    /// The view model for updating the software
    /// </summary>
    public class SoftwareUpdatesViewModel : ViewModelBase
    {
        /// <summary>
        /// Stays null until PopulateSoftwareUpdateInfo is called. Until then, the command's
        /// CanExecute and every getter that reads it throw.
        /// </summary>
        private CheckForUpdatesService.SoftwareUpdateInfo m_update;

        /// <summary>
        /// Gets the update software command.
        /// </summary>
        public ICommand UpdateSoftware
        {
            get;
            private set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SoftwareUpdatesViewModel"/> class.
        /// </summary>
        public SoftwareUpdatesViewModel()
        {
            UpdateSoftware = new StrongRefDelegateCommand(HandleUpdateSoftware, this.CanUpdateSoftware);
            this.DoNotRemindMeAgain = false;
        }

        private void HandleUpdateSoftware()
        {
            using (Process proc = new Process())
            {
                proc.StartInfo = new ProcessStartInfo(m_update.Url);
                // Starting a process from a URL hands it to the shell, which opens it in the
                // default browser.
                proc.Start(); // opens the url in the browser.
            }
        }

        private bool CanUpdateSoftware()
        {
            return m_update.UpdateIsAvailable;
        }

        /// <summary>
        /// Populates the software update information.
        /// </summary>
        /// <param name="update">The update.</param>
        public void PopulateSoftwareUpdateInfo(CheckForUpdatesService.SoftwareUpdateInfo update)
        {
            // The checkbox is reset every time new update information is shown.
            DoNotRemindMeAgain = false;
            m_update = update;
            Highlights = new ObservableCollection<string>();
            foreach (string highlight in m_update.Highlights)
            {
                // Each highlight is prefixed with " * " so it displays as a bullet. For example,
                // "Faster export" becomes " * Faster export".
                Highlights.Add(highlight.Insert(0, " * "));
            }

            UpdateUI();
        }

        private void UpdateUI()
        {
            // ProductName is not raised here, so a binding to it does not refresh when a second
            // update is shown.
            this.RaisePropertyChanged("Highlights");
            this.RaisePropertyChanged("DoNotRemindMeAgain");
            this.RaisePropertyChanged("Description");
            this.RaisePropertyChanged("ProductVersion");
        }

        /// <summary>
        /// Gets or sets the highlights.
        /// </summary>
        /// <value>
        /// The highlights.
        /// </value>
        public ObservableCollection<string> Highlights { get; private set; }

        /// <summary>
        /// Gets the product version.
        /// </summary>
        /// <value>
        /// The product version.
        /// </value>
        public string ProductVersion
        {
            get
            {
                return m_update.ProductVersion;
            }
        }

        /// <summary>
        /// Gets the name of the product.
        /// </summary>
        /// <value>
        /// The name of the product.
        /// </value>
        public string ProductName
        {
            get
            {
                return m_update.ProductName;
            }
        }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <value>
        /// The description.
        /// </value>
        public string Description
        {
            get
            {
                return m_update.Description;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether do not remind me again.
        /// </summary>
        /// <value>
        /// <c>true</c> if [do not remind me again]; otherwise, <c>false</c>.
        /// </value>
        public bool DoNotRemindMeAgain { get; set; }
    }
}
