namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels {
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Threading;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Input;

   /// <summary>
   /// ViewModel for the licence agreement.
   /// </summary>
   internal class LicenceAgreementVM : BindableBase {
      #region Constants

      /// <summary>
      /// Extension of the licence file.
      /// </summary>
      private const string LicenceExtension = ".xaml";

      /// <summary>
      /// The base file name of the licence.
      /// </summary>
      private const string LicenceFileName = "licence";

      #endregion

      #region Fields

      /// <summary>
      /// Indicates whether the terms were accepted.
      /// </summary>
      private bool m_acceptedTerms;

      /// <summary>
      /// The licence document.
      /// </summary>
      private FlowDocument m_flowDoc;

      /// <summary>
      /// Stores the install command.
      /// </summary>
      private DelegateCommand m_installCmd;

      #endregion

      #region Construction

      /// <summary>
      /// Initializes a new instance of the LicenceAgreementVM class.
      /// </summary>
      public LicenceAgreementVM() {
         m_installCmd = new DelegateCommand(HandleInstallCmd, CanInstall);
         PrintCommand = new DelegateCommand(HandlePrintCommand);
         m_flowDoc = new FlowDocument();

         // Only the manifest resource name ending in ".xaml" is stored, which is a different
         // source from the ".rtf" file on disk that printing reads. Either lookup can return a
         // result the other lacks.
         LicencePath = GetEmbeddedResourcePath(LicenceFileName, LicenceExtension);
      }

      #endregion

      #region Events
      /// <summary>
      /// Indicates that the user is requesting install.
      /// </summary>
      public event EventHandler InstallExecute;

      #endregion

      #region Properties

      /// <summary>
      /// Gets or sets a value indicating whether the user accepted the terms of the licence.
      /// </summary>
      public bool AcceptedLicenceTerms {
         get {
            return m_acceptedTerms;
         }

         set {
            m_acceptedTerms = value;
            // Raising CanExecuteChanged makes the bound install button re-query CanInstall, so it
            // enables or disables as soon as the box is ticked or cleared. No PropertyChanged is
            // raised here.
            m_installCmd.RaiseCanExecuteChanged();
         }
      }

      /// <summary>
      /// Gets or sets the licence text flow document.
      /// </summary>
      public FlowDocument FlowDoc {
         get {
            return m_flowDoc;
         }

         set {
            m_flowDoc = value;
            OnPropertyChanged("FlowDoc");
         }
      }

      /// <summary>
      /// Gets the command used to start the install.
      /// </summary>
      public ICommand InstallCommand {
         get { return m_installCmd; }
      }

      /// <summary>
      /// Gets or sets the licence path.
      /// </summary>
      public string LicencePath {
         get;
         set;
      }

      /// <summary>
      /// Gets a command that allows you to print the licence.
      /// </summary>
      public ICommand PrintCommand {
         get;
         private set;
      }

      #endregion

      #region Methods

      /// <summary>
      /// Returns the file name of the licence file in the current culture if available, otherwise English.
      /// </summary>
      /// <returns>The full URI of the licence fils.</returns>
      private static string GetLocalisedResource() {
         string baseFile = LicenceFileName;
         string fileExtension = ".rtf";
         string licenceFile = string.Empty;

         string licencesPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + @"\Licences";
         string culture = Thread.CurrentThread.CurrentUICulture.Name.ToString();
         // The first try is an exact culture match, e.g. "en-GB" gives
         // "Licences\licence-en-GB.rtf" beside the executing assembly.
         licenceFile = (licencesPath + "\\" + baseFile + "-" + culture + fileExtension);
         FileInfo finfo = new FileInfo(licenceFile);

         // When there is no exact file, the language part alone is tried, e.g. "licence-en"
         // matches "licence-en-US.rtf". The first matching file in enumeration order is used.
         if (!finfo.Exists) {
            string[] cultureParts = culture.Split(new char[] { '-' });

            // Split always returns at least one element, so this test always passes. With the
            // invariant culture the name is empty and the pattern becomes "licence-".
            if (cultureParts.Length != 0) {
               string cmpPattern = baseFile + "-" + cultureParts[0];
               string filename = string.Empty;

               DirectoryInfo info = new DirectoryInfo(licencesPath);

               if (info != null) {
                  foreach (FileInfo fileInfo in info.GetFiles("*" + fileExtension)) {
                     if (fileInfo.Name.Contains(cmpPattern)) {
                        filename = fileInfo.Name;
                        licenceFile = licencesPath + "\\" + filename;
                        break;
                     }
                  }
               }

               // If no file matched, licenceFile still holds the exact-culture path, so the check
               // falls through to the plain "licence.rtf".
               finfo = new FileInfo(licenceFile);

               // Default English
               if (!finfo.Exists) {
                  // The default is returned without checking that it exists. Opening it in
                  // HandlePrintCommand throws if it is absent.
                  licenceFile = licencesPath + "\\" + baseFile + fileExtension;
               }
            }
         }

         return licenceFile;
      }

      /// <summary>
      /// Used to handle CanExecute calls of the LicenceCommand.
      /// </summary>
      /// <returns>Indicates whether user can execute licence command at that point in time.</returns>
      private bool CanInstall() {
         return AcceptedLicenceTerms;
      }

      /// <summary>
      /// Returns the path to the Licence file based on the current user's culture setting.
      /// </summary>
      /// <returns>The path to the Licence file.</returns>
      private string GetEmbeddedResourcePath(string baseFileName, string extension) {
         List<string> resourcePaths = Assembly.GetExecutingAssembly().GetManifestResourceNames().ToList();
         // Only resources ending with the licence extension are kept. The later ordinal suffix
         // checks are case-sensitive.
         resourcePaths.RemoveAll(x => !x.EndsWith(extension, StringComparison.Ordinal));
         string locale = CultureInfo.CurrentUICulture.Name.ToString();
         string resourceName = null;

         // Get a list of files based on exact culture match
         resourceName = resourcePaths.Where(x => x.EndsWith((baseFileName + "-" + locale + extension),
             StringComparison.Ordinal)).FirstOrDefault();

         if (null == resourceName) {
            string[] localeParts = locale.Split(new char[] { '-' });
            if (localeParts.Length != 0) {
               string cmpPattern = (baseFileName + "-" + localeParts[0]);

               // Get a list of files based on locale language match (independent of culture).
               resourceName = resourcePaths.Where(x => x.Contains(cmpPattern)).FirstOrDefault();
            }
         }

         // No match found. Return default locale (English)
         if (null == resourceName) {
            // May still be null when no default resource is embedded, leaving LicencePath null.
            resourceName = resourcePaths.Where(x => x.EndsWith((baseFileName + extension),
                StringComparison.Ordinal)).FirstOrDefault();
         }

         return resourceName;
      }

      /// <summary>
      /// Used to handle install commands.
      /// </summary>
      private void HandleInstallCmd() {
         if (InstallExecute != null) {
            InstallExecute(this, new EventArgs());
         }
      }

      /// <summary>
      /// Prints the licence to the default printer.
      /// </summary>
      private void HandlePrintCommand() {
         FlowDocument doc = new FlowDocument();
         TextRange range = new TextRange(doc.ContentStart, doc.ContentEnd);

         // The RTF copy from the Licences folder is printed, not the FlowDoc shown on screen.
         using (FileStream fileStream = new FileStream(GetLocalisedResource(), FileMode.Open, FileAccess.Read, FileShare.Read)) {
            range.Load(fileStream, System.Windows.DataFormats.Rtf);
         }

         PrintDialog print = new PrintDialog();

         if (true == print.ShowDialog()) {
            // An infinite column width keeps the text in a single column across the page.
            doc.ColumnWidth = double.PositiveInfinity;

            // Set new page margins
            doc.PagePadding = new Thickness(80);
            // Pagination goes through the IDocumentPaginatorSource interface because FlowDocument
            // implements DocumentPaginator explicitly.
            IDocumentPaginatorSource paginatorSource = doc;
            DocumentPaginator paginator = paginatorSource.DocumentPaginator;

            print.PrintDocument(paginator, "Print");
         }
      }
      #endregion
   }
}
