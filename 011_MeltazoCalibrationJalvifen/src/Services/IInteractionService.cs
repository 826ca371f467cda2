namespace Meltazo.Calibration.Jalvifen.Services
{
    using System.Diagnostics.CodeAnalysis;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Documents;
    using Meltazo.Calibration.CheckForUpdatesService;

    /// <summary>
    /// Orchestrates dialog interactions
    /// </summary>
    public interface IInteractionService
    {
        /// <summary>
        /// Displays message in a modal message box.
        /// </summary>
        /// <param name="message">The message to display.</param>
        /// <param name="title">The title of the message box.</param>
        /// <param name="buttons">The buttons to display.</param>
        /// <param name="image">The image to display.</param>
        /// <returns>The result of the message box.</returns>
        MessageBoxResult ShowMessageBox(string message, string title, MessageBoxButton buttons, MessageBoxImage image);

        /// <summary>
        /// Displays message in a non-modal message box.
        /// </summary>
        /// <param name="message">The message to display.</param>
        /// <param name="title">The title of the message box.</param>
        /// <param name="buttons">The buttons to display.</param>
        /// <param name="image">The image to display.</param>
        /// <param name="token">The cancellation token</param>
        /// <returns>The result of the message box.</returns>
        Task<MessageBoxResult> ShowNonModalMessageBox(string message, string title, MessageBoxButton buttons, MessageBoxImage image, CancellationToken token);

        /// <summary>
        /// Initiates the alignment view.
        /// </summary>
        void ShowAlignmentView();

        /// <summary>
        /// Initiates the software update dialog.
        /// </summary>
        /// <param name="softwareUpdateInfo"> The new software update details.</param>
        /// <returns>True if user accepted the update, otherwise false.</returns>
        bool ShowSoftwareUpdateView(SoftwareUpdateInfo softwareUpdateInfo);

        /// <summary>
        /// Initiates the Licence Agreement view.
        /// </summary>
        void ShowLicenceAgreement();

        /// <summary>
        /// Sends the requested document to the printer.
        /// </summary>
        /// <param name="document">The document to print.</param>
        /// <param name="description">The print job description.</param>
        void PrintDocument(IDocumentPaginatorSource document, string description);

        /// <summary>
        /// Initiates the about view.
        /// </summary>
        void ShowAboutView();

        /// <summary>
        /// Initiates the Edit Targets view.
        /// </summary>
        void ShowEditTargetsView();

        /// <summary>
        /// Displays the datum prompting service.
        /// </summary>
        /// <returns>True if Datum is accepted otherwise false</returns>
        bool PromptDatum();

        /// <summary>
        /// Initialises the Axis Selection UI and inteface service
        /// </summary>
        /// <returns>Determines if the service was inialised successfully</returns>
        AxisSelectionResult ShowAxisSelectionView();

        /// <summary>
        /// Displays File Save dialog.
        /// </summary>
        /// <param name="title">The title of the saved file.</param>
        /// <param name="suggestedFilename">The suggested name for the file.</param>
        /// <param name="fileFilter">The file filter to be used.</param>
        /// <returns>The full filename for save, or empty string on user cancel.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "Filename")]
        string ShowSaveFileDialog(string title, string suggestedFilename, string fileFilter);
    }
}
