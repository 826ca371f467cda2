using Meltazo.Calibration.Jalvifen.ViewModels;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using Meltazo.Calibration.CheckForUpdatesService;


namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// View with checkbox displaying software update info.
    /// </summary>
    public partial class SoftwareUpdateView : Window
    {
        /// <summary>
        /// Pointer to the main window.
        /// </summary>
        private readonly Window m_mainWindow = Application.Current.MainWindow;

        /// <summary>
        /// Initializes a new instance of the SoftwareUpdateView class.
        /// </summary>
        public SoftwareUpdateView(SoftwareUpdatesViewModel viewModel )
        {
            
            // InitializeComponent runs before DataContext is set, so bindings such as
            // DoNotRemindMeAgain resolve only once the view model is assigned on the next line.
            InitializeComponent();

            DataContext = viewModel;

            // Fades the main window while this dialog is open; the Closing handler below is the
            // only place that clears it.
            ApplyEffect(m_mainWindow);

            // Without this handler the main window stays half transparent after the dialog closes.
            Closing += SoftwareUpdatesView_Closing;
        }

        /// <summary>
        /// Invoked when the window is closing.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Data about the event.</param>
        private void SoftwareUpdatesView_Closing(object sender, CancelEventArgs e)
        {
            ClearEffect(m_mainWindow);
        }


        /// <summary>
        /// Read only property to determine if the message box should be shown again.
        /// </summary>
        public bool RemindMeNextTime
        {
            // Throws if DataContext has been replaced by anything other than a
            // SoftwareUpdatesViewModel, since the "as" cast then yields null.
            get { return !(DataContext as SoftwareUpdatesViewModel).DoNotRemindMeAgain; }
        }

        /// <summary>
        /// Invoked when left mouse button is down.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Data about the event.</param>
        private void ContentControl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // The window has no style border, so this transparent header strip is the only way to
            // drag it; DragMove needs the left button held.
            DragMove();
        }


        /// <summary>
        /// Makes the given window semi-transparent.
        /// </summary>
        /// <param name="win">Window that needs to be faded out.</param>
        private static void ApplyEffect(Window win)
        {
            // OpacityMask uses only the brush's alpha, so a white brush at 0.5 halves the window's
            // visibility whatever its colours.
            var blurEffect = new SolidColorBrush(Colors.White) { Opacity = 0.5 };
            win.OpacityMask = blurEffect;
        }


        /// <summary>
        /// Clears transparency effects from the given window.
        /// </summary>
        /// <param name="win">Window that needs to be returned to normal.</param>
        private static void ClearEffect(Window win)
        {
            win.OpacityMask = null;
        }
        /// <summary>
        /// Passes update info to viewmodel
        /// </summary>
        /// <param name="update"></param>
        public void PopulateSoftwareUpdateInfo(SoftwareUpdateInfo update)
        {
            (DataContext as SoftwareUpdatesViewModel).PopulateSoftwareUpdateInfo(update);
        }

        /// <summary>
        /// Invoked when the OK button is clicked.
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">Ignored</param>
        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            // Closing raises the Closing event, which restores the main window.
            Close();
        }
    }
}
