/*
 * Dialog for editing targets, bound to an EditTargetsViewModel. It counts binding validation
 * errors that bubble up to it and keeps Accept and Randomize disabled while any error is present.
 * The main window is dimmed from Loaded until the dialog starts closing, and a Tab released in the
 * targets grid is raised again as a Return key-down so the grid handles it as Return.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Effects;
using Meltazo.Calibration.Jalvifen.ViewModels;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Interaction logic for EditTargetsView.xaml.
    /// </summary>
    public partial class EditTargetsView
    {
        private int m_errorCount;
        private readonly Window m_mainWindow = Application.Current.MainWindow;

        /// <summary>
        /// Creates a new instance of the <see cref="EditTargetsView"/> class.
        /// </summary>
        public EditTargetsView(EditTargetsViewModel editTargetsViewModel)
        {
            // DataContext is set before InitializeComponent, so the XAML bindings resolve against
            // the view model as soon as they are created.
            DataContext = editTargetsViewModel;
            InitializeComponent();
            // Receives the bubbling Validation.Error event, which is raised only by bindings that
            // have NotifyOnValidationError set.
            Validation.AddErrorHandler(this, HandleError);
        }

        private void ContentControl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            DragMove();
        }

        private void m_targetsListBox_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Tab)
            {
                var dg = (DataGrid)sender;

                if (dg == null)
                {
                    return;
                }

                // The synthetic Return key-down is raised on the grid itself, so the grid's own
                // Return handling runs as if Return had been pressed there.
                var eventArg = new KeyEventArgs(
                              Keyboard.PrimaryDevice,
                              PresentationSource.FromDependencyObject(dg),
                              Environment.ProcessorCount,
                              Key.Return) { RoutedEvent = KeyDownEvent };
                dg.RaiseEvent(eventArg);
            }
        }

        private void HandleError(object sender, ValidationErrorEventArgs e)
        {
            if (e.Action == ValidationErrorEventAction.Added)
            {
                // Each added error increments the count, and the first one disables both buttons.
                m_errorCount++;
                BtnAccept.IsEnabled = false;
                BtnRandomize.IsEnabled = false;
            }
            else if (e.Action == ValidationErrorEventAction.Removed)
            {
                m_errorCount--;
                // Buttons come back only when the count is back to zero; for example, after two
                // errors are added and one removed they stay disabled.
                if (m_errorCount == 0)
                {
                    BtnAccept.IsEnabled = true;
                    BtnRandomize.IsEnabled = true;
                }
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The Closing handler is attached here, together with the dimming, so every dim
            // applied on load is cleared when the dialog closes.
            ApplyEffect(m_mainWindow);
            Closing += ViewTargetsDialog_Closing;
        }

        private void ViewTargetsDialog_Closing(object sender, CancelEventArgs e)
        {
            ClearEffect(m_mainWindow);
        }

        private static void ApplyEffect(Window win)
        {
            // Only the brush's alpha counts in an opacity mask, so the main window renders at half
            // opacity.
            var brush = new SolidColorBrush(Colors.White) { Opacity = 0.5 };

            win.OpacityMask = brush;
        }

        private static void ClearEffect(Window win)
        {
            // A null mask restores full opacity.
            win.OpacityMask = null;
        }

        private void CloseWindow(object sender, RoutedEventArgs e)
        {
            // Closes the dialog, which raises Closing and so restores the main window.
            Close();
        }
    }
}
