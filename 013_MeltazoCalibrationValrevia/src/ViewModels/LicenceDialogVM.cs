namespace Meltazo.Calibration.Valrevia.ViewModels
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Input;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;

    /// <summary>
    /// MVVM class for the TruVector licence dialog
    /// </summary>
    public class LicenceDialogVM : BindableBase
    {
        private const string LicenceExtension = ".xaml";
        private const string LicenceFileName = "licence";

        /// <summary>
        /// The file path.
        /// </summary>
        private string m_filePath;

        /// <summary>
        /// The flow document.
        /// </summary>
        private FlowDocument m_flowDoc;

        /// <summary>
        /// Close the dialog when asked to do so
        /// </summary>
        private bool m_requestViewClose;

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenceDialogVM"/> class.
        /// </summary>
        public LicenceDialogVM()
        {
            // The document starts empty; the range below spans it so Load replaces the whole
            // content with the RTF.
            this.m_flowDoc = new FlowDocument();
            var textRange = new TextRange(this.m_flowDoc.ContentStart, this.m_flowDoc.ContentEnd);

            // Resolved for the current UI culture, falling back to the language and then to the
            // plain name; null if no .xaml resource matches.
            this.LicencePath = this.GetEmbeddedResourcePath(LicenceFileName, LicenceExtension);

                  // The RTF file is opened read-only with shared read, so another reader of the
                  // same file does not block it. A missing file throws here and the dialog model
                  // is not created.
                  using (var fileStream = new FileStream(AnalysisShellViewModel.GetLocalisedResource("licence", ".rtf"), FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                textRange.Load(fileStream, DataFormats.Rtf);
            }

            this.PrintCommand = new DelegateCommand(this.HandlePrintCommand);
        }

        /// <summary>
        /// Gets or sets the Path to the Licence file
        /// </summary>
        public string FilePath
        {
            get
            {
                return this.m_filePath;
            }

            set
            {
                this.m_filePath = value;
                this.OnPropertyChanged(() => this.FilePath);
            }
        }

        /// <summary>
        /// Gets or sets the property to get and set the Flow document associated with the rich text box.
        /// </summary>
        public FlowDocument FlowDocument
        {
            get
            {
                return this.m_flowDoc;
            }

            set
            {
                this.m_flowDoc = value;
                this.OnPropertyChanged(nameof(this.FlowDocument));
            }
        }

        /// <summary>
        /// Gets or sets the licence path.
        /// </summary>       
        public string LicencePath { get; set; }

        /// <summary>
        /// Gets the Print Command
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether to close the view.
        /// </summary>
        public bool RequestViewClose
        {
            get
            {
                return this.m_requestViewClose;
            }

            set
            {
                this.m_requestViewClose = value;
                this.OnPropertyChanged(nameof(this.RequestViewClose));
            }
        }

        /// <summary>
        /// Find and return the full path of the given resource (build action Embedded Resource) for the current locale, if available.
        /// </summary>
        /// <param name="baseFileName">E.g. licence</param>
        /// <param name="extension">E.g. .xaml</param>
        /// <returns>
        /// The full path of the resource
        /// </returns>
        private string GetEmbeddedResourcePath(string baseFileName, string extension)
        {
            // Only resource names with the requested extension are kept, compared ordinally so
            // case must match exactly.
            var allNames = Assembly.GetExecutingAssembly().GetManifestResourceNames().ToList();
            allNames.RemoveAll(x => !x.EndsWith(extension, StringComparison.Ordinal));

            // e.g. <namespace>.Resources.licence-en-gb.xaml
            string locale = System.Globalization.CultureInfo.CurrentUICulture.Name.ToString();
            string namespacePath = null;

            // start from specific and work to generic
            namespacePath = allNames.Where(x => x.EndsWith(baseFileName + "-" + locale + extension, StringComparison.Ordinal)).FirstOrDefault();

            // e.g. <namespace.Resources.licence-en.xaml
            if (namespacePath == null)
            {
                // For "en-GB" the first part is "en"; for the invariant culture the name is empty
                // and Split yields one empty string, so the length check always passes.
                var splitLocale = locale.Split('-');
                if (splitLocale.Length > 0)
                {
                    var match = baseFileName + "-" + splitLocale[0];
                    // Contains, not EndsWith, so "licence-en" also matches "licence-en-us.xaml";
                    // the first such name in manifest order wins.
                    namespacePath = allNames.Where(x => x.Contains(match)).FirstOrDefault();
                }
            }

            // e.g.<namespace.Resources.licence.xaml
            if (namespacePath == null)
            {
                // Last fallback: the resource with no culture suffix at all.
                namespacePath = allNames.Where(x => x.EndsWith(baseFileName + extension, StringComparison.Ordinal)).FirstOrDefault();
            }

            return namespacePath;
        }

        /// <summary>
        /// Handles print command.
        /// </summary>
        private void HandlePrintCommand()
        {
            // A fresh document is built for printing so the column and padding changes below never
            // alter the one shown on screen.
            var flowDoc = new FlowDocument();
            var textRange = new TextRange(flowDoc.ContentStart, flowDoc.ContentEnd);

            using (var fileStream = new FileStream(AnalysisShellViewModel.GetLocalisedResource("licence", ".rtf"), FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                textRange.Load(fileStream, DataFormats.Rtf);
            }

            var dlg = new PrintDialog();

            // ShowDialog returns a nullable bool; only an explicit OK prints, cancel or close does
            // nothing.
            if (dlg.ShowDialog() == true)
            {
                // An infinite column width keeps the text in one column per page instead of the
                // default narrow columns.
                flowDoc.ColumnWidth = double.PositiveInfinity;
                flowDoc.PagePadding = new Thickness(80);

                // Create IDocumentPaginatorSource from FlowDocument
                IDocumentPaginatorSource doc = flowDoc;
                dlg.PrintDocument(doc.DocumentPaginator, "Print");
            }
        }
    }
}
