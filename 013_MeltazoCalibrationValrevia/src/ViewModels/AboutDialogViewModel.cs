/*
 * Builds the data shown in an About dialog. The constructor reads the product, company and version
 * from the executing assembly's attributes, reads update availability from the
 * ApplicationSettingsMgr singleton, and creates the commands. Setting UpdateAvailable runs
 * UpdateDisplay, which fills the update link text and its visibility string. Closing works by
 * setting RequestViewClose and raising its change notification, and showing the licence works by
 * raising ShowLicenceEvent for whoever subscribes, so the view model never touches a window.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Deployment.Application;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
//using Meltazo.Calibration.Valrevia.Presentation.Globalization;

namespace Meltazo.Calibration.Valrevia.ViewModels
{
    public class AboutDialogViewModel : INotifyPropertyChanged, ICloseableView
    {
        private readonly IStringService m_stringService;
        private string m_linkText;
        private bool m_requestViewClose = false;
        private string m_showDownloadLink;
        private bool m_updateAvailable;

        //This event to trigger the open of the Licenceagreement dialog
        public event System.EventHandler ShowLicenceEvent;



        /// <summary>
        /// The constructor.
        /// </summary>
        /// <param name="modules"></param>
        /// <param name="installedPlugins"></param>
        /// <param name="stringService"></param>
        public AboutDialogViewModel(Dictionary<Guid, IAnalysisModule> modules, IEnumerable<IPlugin> installedPlugins,
            IStringService stringService)
        {
            var assembly = Assembly.GetExecutingAssembly();
            // First() throws InvalidOperationException if the assembly has no
            // AssemblyProductAttribute, and the company lookup below behaves the same way.
            AssemblyProductAttribute assemblyProductAttribute =
                (AssemblyProductAttribute) assembly.GetCustomAttributes(typeof (AssemblyProductAttribute), false).First();

            AssemblyCompanyAttribute assemblyCompanyAttribute =
                (AssemblyCompanyAttribute) assembly.GetCustomAttributes(typeof (AssemblyCompanyAttribute), false).First();

            ApplicationName = assemblyProductAttribute.Product;
            m_stringService = stringService;

            ApplicationVersion = assembly.GetName().Version.ToString();
            CompanyName = assemblyCompanyAttribute.Company;
            
            AppInfoText = assembly.GetName().Version + "\n" + assemblyProductAttribute.Product + "\n" +
                          assemblyCompanyAttribute.Company;

            m_linkText = string.Empty;
            // The setter calls UpdateDisplay, which uses m_stringService, so this assignment must
            // stay after the one above. UpdateDisplay also overwrites m_linkText.
            UpdateAvailable =
                ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable;
            PropertyChanged(this, new PropertyChangedEventArgs("UpdateAvailable"));

            PopulateLicenceText();

            TrademarkText = m_stringService.GetString("MeltazoProductInfo");
            RequestViewClose = false;
            CmdCloseAboutDlg = new DelegateCommand(CloseDialog);
            ShowLicenceCommand = new DelegateCommand(ShowLicenceCommandHanlder);
            // ToList and new List copy the items into new lists, so later changes to the modules
            // dictionary or the plugin sequence do not appear in these views.
            AnalysisModules = new ListCollectionView(modules.Values.ToList());
            InstalledPlugins = new ListCollectionView(new List<IPlugin>(installedPlugins));
            UpgradeSoftwareCommand = new DelegateCommand(UpgradeSoftwareOpenLink);
        }
        /// <summary>
        /// The handler is copied to a local first, so it cannot become null between the check and
        /// the call if a subscriber detaches in between.
        /// </summary>
        public void OnShowLicenceEvent(EventArgs e)
        {
            EventHandler handler = ShowLicenceEvent;
            if (handler != null) handler(this, e);
        }
        #region Properties

        public string ActivationKey { get; set; }
        public ICollectionView AnalysisModules { get; private set; }
        public string AppInfoText { get; set; }

        public string ApplicationName { get; set; }
        public string ApplicationVersion { get; set; }

        public ICommand CmdCloseAboutDlg { get; private set; }

        public string CompanyName { get; set; }
        public string EntitlementId { get; set; }
        public bool FullLicneceActivated { get; set; }

        public ICollectionView InstalledPlugins { get; set; }
        public string LicenceInfoText { get; set; }

        /// <summary>
        /// The setter raises a notification even when the value does not change. CloseDialog sets
        /// this to true, and that notification is how the close request reaches the object
        /// observing this view model.
        /// </summary>
        public bool RequestViewClose
        {
            get { return m_requestViewClose; }
            set
            {
                m_requestViewClose = value;
                PropertyChanged(this, new PropertyChangedEventArgs("RequestViewClose"));
            }
        }

        /// <summary>
        /// Holds a Visibility name, either "Visible" or "Collapsed". The setter raises nothing;
        /// UpdateDisplay writes the field directly and raises ShowDownloadLink itself.
        /// </summary>
        public string ShowDownloadLink
        {
            get { return m_showDownloadLink; }
            set { m_showDownloadLink = value; }
        }

        public ICommand ShowLicenceCommand { get; private set; }

        /// <summary>
        /// Shares m_linkText with UpdateDisplay, which sets it to the update message or to an empty
        /// string.
        /// </summary>
        public string SoftwareUpdateText
        {
            get { return m_linkText; }
            set { m_linkText = value; }
        }

        public string SoftwareUrl
        {
            get { return ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.Url; }
        }

        public string Title
        {
            get { return m_stringService.GetString("LblAbout"); }
        }

        public string TrademarkText { get; set; }

        /// <summary>
        /// The notification is raised before UpdateDisplay runs, so the new flag is announced
        /// before the link text and visibility are recomputed.
        /// </summary>
        public bool UpdateAvailable
        {
            get { return m_updateAvailable; }
            set
            {
                m_updateAvailable = value;
                PropertyChanged(this, new PropertyChangedEventArgs("UpdateAvailable"));
                UpdateDisplay();
            }
        }

        public ICommand UpgradeSoftwareCommand { get; private set; }

        #endregion Properties


        #region Methodes

        /// <summary>
        /// Starting with an empty delegate lets PropertyChanged be invoked without a null check,
        /// including from the constructor before any subscriber exists.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = delegate { };

        #endregion


        #region Private Methods

        /// <summary>
        /// Run by CmdCloseAboutDlg.
        /// </summary>
        private void CloseDialog()
        {
            RequestViewClose = true;
        }

        /// <summary>
        /// Implement the INotifyPropertyChanged interface.
        /// </summary>
        /// <param name="propertyName"></param>
        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        private void PopulateLicenceText()
        {
            LicenceInfoText = "";
        }
        /// <summary>
        /// Run by ShowLicenceCommand. It passes empty event arguments to ShowLicenceEvent.
        /// </summary>
        private void ShowLicenceCommandHanlder()
        {
            OnShowLicenceEvent(new System.EventArgs());
        }

        private void UpdateDisplay()
        {
            // Reads availability from the settings again instead of from m_updateAvailable. The
            // text is the "SoftwareUpdateLatest" string, a space, the product name, " v" and the
            // version; for example, version 2.1 ends with " v2.1".
            if (ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.UpdateIsAvailable)
            {
                m_showDownloadLink = "Visible";
                m_linkText = m_stringService.GetString("SoftwareUpdateLatest") + " " +
                             AssemblyInformationProvider.GetProductName() + " v" +
                             ApplicationSettingsMgr.Instance.Settings.SoftwareUpdateDetails.ProductVersion;
            }
            else
            {
                m_showDownloadLink = "Collapsed";
                m_linkText = string.Empty;
            }
            PropertyChanged(this, new PropertyChangedEventArgs("ShowDownloadLink"));
        }

        /// <summary>
        /// Starts the URL through ProcessStartInfo and skips the call when no URL is set. Any
        /// exception from starting the process is caught and discarded, so a failed launch has no
        /// visible effect.
        /// </summary>
        private void UpgradeSoftwareOpenLink()
        {
            try
            {
                if (SoftwareUrl != null)
                    Process.Start(new ProcessStartInfo(SoftwareUrl));
            }
            catch (Exception)
            {
            }
        }
        #endregion
    }
}
