using Meltazo.Calibration.Jalvifen.ViewModels;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// View for modifying calibration units
    /// </summary>
    public partial class ModifySettingsView : Window
    {
        /// <summary>
        /// Pointer to the main window.
        /// </summary>
        private readonly Window m_mainWindow = Application.Current.MainWindow;

        /// <summary>
        /// Initializes a new instance of the ModifySettingsView class.
        /// </summary>
        /// <param name="viewModel">The view model.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public ModifySettingsView(ModifySettingsViewModel viewModel)
        {
            // DataContext is set before InitializeComponent, so bindings resolve against the view
            // model while the XAML loads.
            DataContext = viewModel;

            InitializeComponent();

            // needed for view model to close this dialog.
            // the asignment can't be done by applying the XAML annotations because
            // the view model never gets to see a reference to the view.
            // Howerver it is possible to see if the CloseAction is null.
            viewModel.CloseAction = Close;

            // alter the ui to appear faded out.
            ApplyEffect(m_mainWindow);

            // add a handler to the closing event so that we can fade the ui back in.
            Closing += ModifyUnitsView_Closing;
        }

        /// <summary>
        /// Invoked when an error occurs.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Data about the event.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public void HandleError(object sender, ValidationErrorEventArgs e)
        {
            // Raised for every validation error under the ScrollViewer, because the XAML attaches
            // Validation.Error there; bindings must set NotifyOnValidationError for this to fire.
            Guard.ArgumentNotNull(e);
            var viewmodel = (ModifySettingsViewModel)DataContext;
            // The count stays correct only if every Added is matched by a Removed; an unmatched
            // Removed can push it below zero.
            if (e.Action == ValidationErrorEventAction.Added)
            {
                viewmodel.ValidationErrorCount++;
            }
            else if (e.Action == ValidationErrorEventAction.Removed)
            {
                viewmodel.ValidationErrorCount--;
            }
        }

        /// <summary>
        /// Invoked when the ModifyUnits window is closed.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Data about the event.</param>
        private void ModifyUnitsView_Closing(object sender, CancelEventArgs e)
        {
            // restore the ui from fade out mode.
            ClearEffect(m_mainWindow);
            // The ModifySettingsOtherRegion view is kept by the region manager: let go of it, so the next dialog can show it.
            exOther.Content = null;
        }

        /// <summary>
        /// Invoked when left mouse button is down.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Data about the event.</param>
        private void ContentControl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Throws unless the left mouse button is pressed, which holds here because only
            // MouseLeftButtonDown calls it.
            DragMove();
        }

        /// <summary>
        /// Makes the given window semi-transparent.
        /// </summary>
        /// <param name="win">Window that needs to be faded out.</param>
        private static void ApplyEffect(Window win)
        {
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
        /// Invoked when the cancel button is clicked.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Data about the event.</param>
        private void Cancel(object sender, RoutedEventArgs e)
        {
            // The view model's Cancel command runs before the window closes, so it still sees the
            // dialog open; null is passed as the command parameter.
            var viewmodel = (ModifySettingsViewModel)DataContext;
            viewmodel.Cancel.Execute(null);
            Close();
        }       
    }
}
