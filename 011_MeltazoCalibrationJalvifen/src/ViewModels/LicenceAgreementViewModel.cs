namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using System.Reflection;
    using System.Windows;
    using System.Windows.Documents;
    using System.Windows.Input;
    using System.Windows.Markup;
    using Infrastructure;
    using Properties;
    using Services;

    /// <summary>
    /// The viewmodel for the licence agreement
    /// </summary>
    public class LicenceAgreementViewModel : ViewModelBase
    {
        private const string LICENCE_FILENAME = @"licence";
        private const string LICENCE_EXTENSION = @".xaml";

        /// <summary>
        /// Gets or sets the file name of the licence  agreement.
        /// </summary>
        /// <value>
        /// The file name of the licence  agreement.
        /// </value>
        public string LicencePath
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the Print command.
        /// </summary>
        public ICommand Print
        {
            get;
            private set;
        }

        private IInteractionService m_interactionService;
        private ILocalizedResourceService m_localizedResourceService;

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenceAgreementViewModel"/> class.
        /// </summary>
        /// <param name="interactionService">The interaction service.</param>
        /// <param name="localizedResourceService">The localized resource service.</param>
        public LicenceAgreementViewModel(IInteractionService interactionService, ILocalizedResourceService localizedResourceService)
        {
            Guard.ArgumentNotNull(interactionService, "interactionService");
            Guard.ArgumentNotNull(localizedResourceService, "localizedResourceService");

            m_interactionService = interactionService;
            m_localizedResourceService = localizedResourceService;

            // Guard has already rejected a null service, so this branch always runs when
            // construction succeeds.
            if (localizedResourceService != null)
            {
                LicencePath = m_localizedResourceService.GetEmbeddedResourcePath(LICENCE_FILENAME, LICENCE_EXTENSION);
            }

            Print = new StrongRefDelegateCommand(HandlePrint, CanPrint);
        }

        private void HandlePrint()
        {
            FlowDocument licenceFlowDocument = new FlowDocument();

            // GetManifestResourceStream returns null when no resource matches the path, and the
            // StreamReader constructor then throws. CanPrint checks only that the path is
            // non-empty, not that the resource exists.
            using (StreamReader reader = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream(LicencePath)))
            {
                // The resource must have a FlowDocument as its XAML root, or the cast throws.
                licenceFlowDocument = (FlowDocument)XamlReader.Parse(reader.ReadToEnd());
            }

            // An infinite column width keeps the document to a single column per page instead of
            // splitting it into several narrow columns.
            licenceFlowDocument.ColumnWidth = double.PositiveInfinity;
            licenceFlowDocument.PagePadding = new Thickness(80);

            m_interactionService.PrintDocument(licenceFlowDocument, Resources.Print_Description);
        }

        private bool CanPrint()
        {
            return !string.IsNullOrEmpty(LicencePath);
        }
    }
}
