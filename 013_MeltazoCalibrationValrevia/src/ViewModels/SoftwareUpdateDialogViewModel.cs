namespace Meltazo.Calibration.Valrevia.ViewModels
{
    using System;
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using System.Windows.Data;
    using System.Windows.Input;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.Commands;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities;
    using System.Diagnostics;
    using System.Linq;
    using System.Reflection;
    using System.IO;

    /// <summary>
    /// ViewModel for the Software Update dialog.
    /// </summary>
    public class SoftwareUpdateDialogViewModel : BindableBase, ICloseableView
    {
        #region Private Members

        /// <summary>
        /// The string service object for accessing string values - this class should be Injected and not created 
        /// (prism will do this).
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// Provide read/write access to the appliction registry.
        /// </summary>
        private readonly IRegistryStorage m_registryStorage;

        /// <summary>
        /// List of the changes between current and newer software release.
        /// </summary>
        private List<string> m_listDetails;

        /// <summary>
        /// List of the ReminderText Values.
        /// </summary>
        private List<string> m_listReminderTextData;

        /// <summary>
        /// Close the dialog when asked to do so
        /// </summary>
        private bool m_requestViewClose;

        /// <summary>
        /// The software update header.
        /// </summary>
        private string m_softwareUpdateHeader;

        #endregion // Private Members

        #region Constructor and dispose

        /// <summary>
        /// Initializes a new instance of the <see cref="SoftwareUpdateDialogViewModel"/> class.
        /// </summary>
        /// <param name="registryStorage">Interface for the registy values.</param>
        /// <param name="stringService">string service binding</param>
        public SoftwareUpdateDialogViewModel(IRegistryStorage registryStorage, IStringService stringService)
        {
            m_stringService = stringService;
            // FillComboBox runs before the registry storage is assigned; it only uses the checker
            // values, not the registry.
            this.FillComboBox();
            m_registryStorage = registryStorage;
            // Uses the string service, so it must run after m_stringService is set.
            this.SoftwareUpdateDetailSplit();

            this.SnoozeCommand = new DelegateCommand(this.SnoozeButtonMethod);
            this.UpgradeSoftwareCommand = new DelegateCommand(this.UpgradeSoftwareOpenLink);
        }
        #endregion // Constructor and dispose

        #region Public properties
        /// <summary>
        /// Gets or sets the listCollectionView for the Rich text box.
        /// </summary>
        public ListCollectionView ListViewReminderTextData { get; set; }

        /// <summary>
        /// Gets or sets the next date we want to check for software update.
        /// </summary>
        public DateTime RegistryDate
        {
            get
            {
                return m_registryStorage.SoftwareVersionCheckDate;
            }

            set
            {
                m_registryStorage.SoftwareVersionCheckDate = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to close the view.
        /// </summary>
        public bool RequestViewClose
        {
            get
            {
                return m_requestViewClose;
            }

            set
            {
                m_requestViewClose = value;
                OnPropertyChanged(()=> RequestViewClose);
            }
        }
       
        /// <summary>
        /// Gets the snooze command to delegate.
        /// </summary>
        public ICommand SnoozeCommand { get; private set; }

        /// <summary>
        /// Gets the software update description returned from IRS or last check dialog.
        /// </summary>
        public string SoftwareUpdateDescription
        {
            get
            {
                return m_softwareUpdateHeader;
            }
        }

        /// <summary>
        /// Gets or sets the software update details.
        /// </summary>
        public ListCollectionView SoftwareUpdateDetails { get; set; }

        /// <summary>
        /// Gets the software update dialog current version text with version and string.
        /// </summary>
        public string SoftwareUpdateDialogCurrentVersionText
        {
            get
            {
                return this.GetCurrentVersionInfo();
            }
        }

        /// <summary>
        /// Gets the software update dialog remind later text with string(int).
        /// </summary>
        public string SoftwareUpdateDialogRemindLaterText
        {
            get
            {
                // Each text below is empty unless the settings report an update is available.
                if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable)
                {
                    return m_stringService.GetString("SoftwareUpdateDialogText4");
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the software update dialog title with version and string
        /// </summary>
        public string SoftwareUpdateDialogTitle
        {
            get
            {
                if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable)
                {
                    return m_stringService.GetString("SoftwareUpdateDialogTitle") + " " + ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.ProductVersion;
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Gets the software release URL.
        /// </summary>
        public string SoftwareUrl
        {
            get
            {
                if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable)
                {
                    return ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Url;
                }

                return String.Empty;
            }
        }  

        /// <summary>
        /// Gets the dialog title.
        /// </summary>
        public string Title
        {
            get
            {            
                return m_stringService.GetString("LblAbout");
            }        
        }

        /// <summary>
        /// Gets the upgrade software command url delegats.
        /// </summary>
        public ICommand UpgradeSoftwareCommand { get; private set; }
         #endregion // Public properties

        #region  Private Methods

        /// <summary>
        /// Save the date into registry for next update check.
        /// </summary>
        /// <param name="nextUpdateCheckDate">The next date we want to look for a new update.</param>
        /// <param name="nocheckForVersion">The string containing software verssion but if that is post pone it all then it contains "post pone it all"</param>
        public void RegistryDateUpdate(DateTime nextUpdateCheckDate, string nocheckForVersion)
        {
            this.RegistryDate = nextUpdateCheckDate;
            m_registryStorage.SoftwareVersionCheckDate = nextUpdateCheckDate;
            m_registryStorage.NoCheckForVersion = nocheckForVersion;
        }

        /// <summary>
        /// A delegate method to get checked value from Combo Box and update the date in registry.
        /// This will decide after how many days it will search for newer version from that day.
        /// </summary>
        public void SnoozeButtonMethod()
        {
            // Relies on FillComboBox having moved to the first item; with no items CurrentItem is
            // null and this throws.
            var comboCurrentSelectedItem = ListViewReminderTextData.CurrentItem.ToString();

            int getNumberOfdays = 0;
            string versionUpdate = "CheckForAllVersions";

            // An unknown selection leaves zero days and "CheckForAllVersions", so the next check
            // is due today.
            if (SoftwareUpdateCheckerValues.GetUpdateCheckerValues().ContainsKey(comboCurrentSelectedItem))
            {
                // The value -99 marks skipping this version: the date stays today but the current
                // product version is stored so only that version is ignored.
                if (SoftwareUpdateCheckerValues.GetUpdateCheckerValues()[comboCurrentSelectedItem] != -99)
                {
                    getNumberOfdays = SoftwareUpdateCheckerValues.GetUpdateCheckerValues()[comboCurrentSelectedItem];
                }
                else
                {                     
                     getNumberOfdays = 0;
                     versionUpdate = ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.ProductVersion;                 
                }
            }

            // Counted from midnight today, e.g. a value of 7 chosen on the 3rd gives the 10th.
            DateTime nextUpdateCheckDate = DateTime.Today.AddDays(getNumberOfdays);
            this.RegistryDateUpdate(nextUpdateCheckDate, versionUpdate);
            // The dialog closes only after the registry has been written.
            RequestViewClose = true;
        }

        /// <summary>
        /// Method splits the listview into seperate lines...
        /// </summary>
        public void SoftwareUpdateDetailSplit()
        {
            m_listDetails = new List<string>();

            // An empty or null description falls back to a localised default header.
            if (!string.IsNullOrEmpty(ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Description))
            {
                m_softwareUpdateHeader = ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Description;
            }
            else
            {
                m_softwareUpdateHeader = m_stringService.GetString("SoftwareUpdateDialogText2");
            }

            m_listDetails = new List<string>();

            if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Highlights != null)
            {
                foreach (string item in ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Highlights)                
                {
                    // Blank and whitespace-only highlights are dropped, others are trimmed before
                    // display.
                    if (!string.IsNullOrWhiteSpace(item))
                    {                     
                       m_listDetails.Add(item.Trim());
                    }
                }                                  
            }
              
            // A new view replaces the old one, so the change must be raised for the binding to
            // pick it up.
            this.SoftwareUpdateDetails = new ListCollectionView(this.m_listDetails);
            OnPropertyChanged(() => this.SoftwareUpdateDetails);
        }

        /// <summary>
        /// A delegate method to open the link to upgrade software...
        /// </summary>
        public void UpgradeSoftwareOpenLink()
        {           
            // Opening the download resets the check date to today and clears any skipped version,
            // so the reminder can show again.
            DateTime nextUpdateCheckDate = DateTime.Today;
            string versionUpdate = "CheckForAllVersions";
            this.RegistryDateUpdate(nextUpdateCheckDate, versionUpdate);

            // The URL is empty when no update is available; Process.Start then fails.
            Process.Start(new ProcessStartInfo(this.SoftwareUrl));           
        }

        /// <summary>
        /// A delegate method to close the dialog.
        /// </summary>
        private void CloseDialog()
        {
            this.RequestViewClose = true;           
        }


        /// <summary>
        /// A method to fill the ComboBox.
        /// </summary>
        private void FillComboBox()
        {
            m_listReminderTextData = new List<string>();
            // The key text is shown to the user and also used as the lookup key in
            // SnoozeButtonMethod, so the two must stay identical.
            foreach (KeyValuePair<string, int> item in SoftwareUpdateCheckerValues.GetUpdateCheckerValues())
            {
                m_listReminderTextData.Add(item.Key);
            }
            
            this.ListViewReminderTextData = new ListCollectionView(this.m_listReminderTextData);
            OnPropertyChanged(() => this.ListViewReminderTextData);
            // Selecting the first entry gives the snooze command a current item even if the user
            // never opens the list.
            ListViewReminderTextData.MoveCurrentToFirst();
        }

        /// <summary>
        /// A method to get current version...
        /// </summary>        
        /// <returns>
        /// The Current Installed version .
        /// </returns>
        private string GetCurrentVersionInfo()
        {
            if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable)
            {
                // The version comes from the executable beside this assembly, loaded by full path;
                // if that file is missing the load throws.
                var currentAssemblyVersion = Assembly.LoadFile(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\Meltazo.Calibration.Explore.exe").GetName().Version;
                string appVersion = currentAssemblyVersion.ToString();
                return m_stringService.GetString("SoftwareUpdateDialogText2") + appVersion;
            }

            return string.Empty;
        }
    }
     #endregion // Private Methods
}
