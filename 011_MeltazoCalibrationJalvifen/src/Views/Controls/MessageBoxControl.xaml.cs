using System.Windows;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Interaction logic for MessageBoxControl.xaml
    /// </summary>
    public partial class MessageBoxControl
    {
        #region Private Members

        /// <summary>The icon m_iconSource<see cref="IconPresenter" />.</summary>
        private IconPresenter m_iconSource;

        /// <summary>The title m_dialogTitle.</summary>
        private string m_dialogTitle;

        /// <summary>The message m_dialogMessage.</summary>
        private string m_dialogMessage;

        /// <summary>The buttons that should be shown <see cref="MessageBoxButton" />.</summary>
        private MessageBoxButton m_dialogButtons;

        #endregion

        #region Constructor

        /// <summary>
        /// Sets the parameters for the new dialog.
        /// </summary>
        /// <param name="imageSource">Icon source object.</param>
        /// <param name="dialogTitle">The title.</param>
        /// <param name="dialogMessage">The dialogMessage.</param>
        /// <param name="dialogButtons">The dialogButtons <see cref="MessageBoxButton"/></param>
        public MessageBoxControl(IconPresenter imageSource, string dialogTitle, string dialogMessage, MessageBoxButton dialogButtons)
        {
            // The named parts of the XAML exist only after this call, so it has to come before
            // anything that could touch them.
            InitializeComponent();
            IconSource = imageSource;
            DialogTitle = dialogTitle;
            DialogMessage = dialogMessage;
            DialogButtons = dialogButtons;

            // Bindings resolve against this window's own properties, which are plain CLR
            // properties without change notification; they must all be set before this line,
            // because changes made after binding are not shown.
            DataContext = this;
        }
        #endregion

        #region User interface objects

        /// <summary>Gets or sets the Icon Source object.</summary>
        public IconPresenter IconSource
        {
            get
            {
                return m_iconSource;
            }
            set
            {
                m_iconSource = value;
            }
        }

        /// <summary>Gets or sets the DialogTitle.</summary>
        public string DialogTitle
        {
            get
            {
                return m_dialogTitle;
            }
            set
            {
                m_dialogTitle = value;
            }
        }

        /// <summary>Gets or sets the DialogMessage.</summary>
        public string DialogMessage
        {
            get
            {
                return m_dialogMessage;
            }
            set
            {
                m_dialogMessage = value;
            }
        }

        /// <summary>Gets or sets the dialogButtons available.</summary>
        public MessageBoxButton DialogButtons
        {
            get
            {
                return m_dialogButtons;
            }
            set
            {
                m_dialogButtons = value;
            }
        }

        /// <summary>Gets the Result.</summary>
        public MessageBoxResult Result
        {
            get;
            private set;
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Closes with None rather than Cancel, so a caller can tell an outside request apart from
        /// the user pressing Cancel.
        /// </summary>
        public void CancelRequested()
        {
            this.CloseWithResult(MessageBoxResult.None);
        }

        /// <summary>
        /// Click event for button NO
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnNo_Click(object sender, RoutedEventArgs e)
        {
            CloseWithResult(MessageBoxResult.No);
        }

        /// <summary>
        /// Click event for button YES
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnYes_Click(object sender, RoutedEventArgs e)
        {
            CloseWithResult(MessageBoxResult.Yes);
        }

        /// <summary>
        /// Click event for button OK
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOk_Click(object sender, RoutedEventArgs e)
        {
            CloseWithResult(MessageBoxResult.OK);
        }

        /// <summary>
        /// Click event for button CANCEL
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            CloseWithResult(MessageBoxResult.Cancel);
        }

        /// <summary>
        /// Close the dialog with the defined dialog result
        /// </summary>
        /// <param name="result">The DialogResult.</param>
        private void CloseWithResult(MessageBoxResult result)
        {
            Result = result;

            this.Close();
        }

        #endregion
    }
}
