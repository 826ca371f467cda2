/*
 * Shows the application's dialogs, message boxes, print and save-file dialogs, each owned by and
 * centred on the main window. Views come from the Unity container passed to the constructor. Most
 * methods configure a view and show it with ShowDialog, so they block until the user closes it and
 * then read the view's result. ShowAlignmentView and ShowNonModalMessageBox return at once
 * instead. Message boxes take a WPF MessageBoxImage, map it to the application's own image enum
 * and then to an icon control before the box is built.
 */
using System;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Jalvifen.Views;
using Meltazo.Calibration.Jalvifen.Views.Controls;
using Meltazo.Calibration.Jalvifen.Views.Dialogs;
using Meltazo.Calibration.CheckForUpdatesService;
using WPF_Styles.CustomControls;
using Meltazo.Calibration.Jalvifen.ViewModels;
using System.Threading;
using Meltazo.UI.Icons.LCPD;
using System.Threading.Tasks;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class InteractionService : IInteractionService
    {
        /// <summary>
        /// Container that supplies every view resolved below; it is set once in the constructor.
        /// </summary>
        IUnityContainer m_container;

        /// <summary>
        /// Holds the most recent non-modal request; each request's task is completed by its own
        /// box when that box closes.
        /// </summary>
        TaskCompletionSource<MessageBoxResult> m_tcs;

        public InteractionService(IUnityContainer container)
        {
            Guard.ArgumentNotNull(container, nameof(container));

            m_container = container;
        }

        /// <summary>
        /// Blocks until the box closes, then returns the button result the box recorded. While the
        /// box is open, the main window is dimmed with a half-transparent white opacity mask, and
        /// the finally block removes the mask even if ShowDialog throws.
        /// </summary>
        public MessageBoxResult ShowMessageBox(string message, string title, MessageBoxButton buttons, MessageBoxImage image)
        {
            var msgBox = new MessageBoxControl(GetMessageBoxIcon(ConvertFromMessageBoxImage(image)), title, message, buttons);

            // Application.Current.MainWindow must exist here, because the mask lines dereference
            // Owner.
            msgBox.Owner = Application.Current.MainWindow;
            msgBox.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            var result = MessageBoxResult.None;

            try
            {
                var brush = new SolidColorBrush(Colors.White) { Opacity = 0.5 };
                msgBox.Owner.OpacityMask = brush;
                msgBox.ShowDialog();
                result = msgBox.Result;
            }
            finally
            {
                msgBox.Owner.OpacityMask = null;
            }

            return result;
        }

        /// <summary>
        /// Shows the box without blocking and returns a task that completes with the box's Result
        /// when its Closed event fires. Cancelling the token calls CancelRequested on the box, but
        /// the task itself completes only through the Closed handler.
        /// </summary>
        public Task<MessageBoxResult> ShowNonModalMessageBox(string message, string title, MessageBoxButton buttons, MessageBoxImage image, CancellationToken token)
        {
            var messageBox = new MessageBoxControl(GetMessageBoxIcon(ConvertFromMessageBoxImage(image)), title, message, buttons);
            var tcs = new TaskCompletionSource<MessageBoxResult>();
            messageBox.Closed += (sender, e) => tcs.SetResult(messageBox.Result);
            token.Register(() => messageBox.CancelRequested());

            m_tcs = tcs;
            messageBox.Owner = Application.Current.MainWindow;
            messageBox.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            messageBox.Show();
                  
            return tcs.Task;
        }

        private void MessageBox_Closed(object sender, EventArgs e)
        {
            var window = sender as MessageBoxControl;
            if (window != null)
            {
                m_tcs.SetResult(window.Result);
            }
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "MessageBox")]
        private static MeltazoMessageBoxImage ConvertFromMessageBoxImage(MessageBoxImage image)
        {
            // WPF gives Asterisk and Information the same value (64), Error, Hand and Stop the
            // same value (16), and Exclamation and Warning the same value (48). The first matching
            // check therefore decides the result: passing Stop returns Error, and passing Warning
            // returns Exclamation.
            if (image == MessageBoxImage.Asterisk)
            {
                return MeltazoMessageBoxImage.Information;
            }

            if (image == MessageBoxImage.Error)
            {
                return MeltazoMessageBoxImage.Error;
            }

            if (image == MessageBoxImage.Exclamation)
            {
                return MeltazoMessageBoxImage.Exclamation;
            }

            if (image == MessageBoxImage.Hand)
            {
                return MeltazoMessageBoxImage.Hand;
            }

            if (image == MessageBoxImage.Information)
            {
                return MeltazoMessageBoxImage.Information;
            }

            if (image == MessageBoxImage.Question)
            {
                return MeltazoMessageBoxImage.Question;
            }

            if (image == MessageBoxImage.Stop)
            {
                return MeltazoMessageBoxImage.Stop;
            }

            if (image == MessageBoxImage.Warning)
            {
                return MeltazoMessageBoxImage.Warning;
            }

            if (image == MessageBoxImage.None)
            {
                return MeltazoMessageBoxImage.None;
            }

            // Reached only for values outside the named WPF images.
            throw new NotImplementedException("MessageBox image type");
        }

        /// <summary>
        /// Opens the alignment window without blocking, at a fixed 1000 by 700 size, and returns
        /// immediately.
        /// </summary>
        public void ShowAlignmentView()
        {
            var alignmentView = m_container.Resolve<AlignmentView>();

            alignmentView.Owner = Application.Current.MainWindow;

            alignmentView.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            alignmentView.Height = 700;
            alignmentView.Width = 1000;

            alignmentView.Show();
        }

        /// <summary>
        /// Fills the view with the update info before showing it modally. Returns the view's
        /// RemindMeNextTime flag as it stands after the dialog closes.
        /// </summary>
        public bool ShowSoftwareUpdateView(SoftwareUpdateInfo softwareUpdateInfo)
        {
            var softwareUpdateView = m_container.Resolve<SoftwareUpdateView>();

            softwareUpdateView.Owner = Application.Current.MainWindow;
            softwareUpdateView.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            softwareUpdateView.PopulateSoftwareUpdateInfo(softwareUpdateInfo);
            softwareUpdateView.ShowDialog();

            return softwareUpdateView.RemindMeNextTime;
        }

        public void ShowLicenceAgreement()
        {
            var licenseAgreement = m_container.Resolve<LicenceAgreement>();

            licenseAgreement.Owner = Application.Current.MainWindow;
            licenseAgreement.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            licenseAgreement.ShowDialog();
        }

        public void ShowAboutView()
        {
            var aboutView = m_container.Resolve<AboutDialog>();
            aboutView.Owner = Application.Current.MainWindow;
            aboutView.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            aboutView.ShowDialog();
        }

        public void ShowEditTargetsView()
        {
            var editTargetsView = m_container.Resolve<EditTargetsView>();
            editTargetsView.Owner = Application.Current.MainWindow;
            editTargetsView.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            editTargetsView.ShowDialog();
        }

        /// <summary>
        /// ShowDialog returns a nullable bool, so only an explicit true gives true. False, or null
        /// when the window closes without a result, both give false.
        /// </summary>
        public bool PromptDatum()
        {
            var datumPromptView = m_container.Resolve<DatumPromptView>();
            datumPromptView.Owner = Application.Current.MainWindow;
            datumPromptView.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            var result = datumPromptView.ShowDialog();
            if (result.HasValue && result.Value)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// The null check runs before any dialog appears. Nothing is printed if the user cancels or
        /// closes the print dialog.
        /// </summary>
        public void PrintDocument(IDocumentPaginatorSource document, string description)
        {
            if (document == null)
            {
                throw new ArgumentNullException(nameof(document));
            }

            var dialog = new System.Windows.Controls.PrintDialog();

            bool? result = dialog.ShowDialog();
            if (result == true)
            {
                // The paginator is fetched only after the user confirms the print dialog.
                DocumentPaginator documentPaginator = document.DocumentPaginator;
                dialog.PrintDocument(documentPaginator, description);
            }
        }

        /// <summary>
        /// A new icon control is built on each call. Any image other than Error, Information,
        /// Question or None falls through to the warning icon; for example, Exclamation coming from
        /// the converter gets the warning icon.
        /// </summary>
        private static IconPresenter GetMessageBoxIcon(MeltazoMessageBoxImage image)
        {
            switch (image)
            {
                case MeltazoMessageBoxImage.Error:
                    return new MessageError();
                case MeltazoMessageBoxImage.Information:
                    return new MessageInformation();
                case MeltazoMessageBoxImage.Question:
                    return new MessageQuestion();
                case MeltazoMessageBoxImage.None:
                    return new Messages();
                case MeltazoMessageBoxImage.Warning:
                default:
                    return new MessageWarning();
            }
        }

        /// <summary>
        /// Returns the dialog's Result as it stands after the modal dialog closes, whichever way it
        /// was closed.
        /// </summary>
        public AxisSelectionResult ShowAxisSelectionView()
        {
            var axisSelectionView = m_container.Resolve<AxisSelectionDialog>();
            axisSelectionView.Owner = Application.Current.MainWindow;
            axisSelectionView.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            axisSelectionView.ShowDialog();
            return axisSelectionView.Result;
        }

        /// <summary>
        /// Returns the chosen path, or string.Empty when the dialog is cancelled, so callers test
        /// for an empty string rather than null.
        /// </summary>
        public string ShowSaveFileDialog(string title, string suggestedFilename, string fileFilter)
        {
            Microsoft.Win32.SaveFileDialog dialog = new Microsoft.Win32.SaveFileDialog();
            dialog.Title = title;
            dialog.FileName = suggestedFilename;
            dialog.Filter = fileFilter;

            bool? result = dialog.ShowDialog();
            if (result == true)
            {
                return dialog.FileName;
            }

            return string.Empty;
        }
    }
}
