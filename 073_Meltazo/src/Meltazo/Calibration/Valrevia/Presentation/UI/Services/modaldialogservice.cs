/*
 * Shows views and user controls in owned modal windows, and wraps a styled custom message box so
 * that callers get standard WPF MessageBoxResult values back. Both ShowDialog overloads choose a
 * chromeless transparent window or a bordered one. They copy the view's DataContext to it, make
 * ParentWindow its owner and push the parent into the background through the shared
 * WindowEffectApplicator while the dialog blocks. Afterwards the effect is cleared and the parent
 * is activated again. ParentWindow must be assigned before any ShowDialog call. The message
 * methods translate MessageBoxImage into the custom image enum and the custom result back into
 * Yes, No or Cancel.
 */
namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using System;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Input;
    using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Presentation.UI.Views;

    /// <summary>
    /// Class to pop up dialog windows.
    /// </summary>
    public class ModalDialogService : IModalDialogService
    {
        /// <summary>
        /// private variable of window that user control will be placed in.
        /// </summary>
        private Window m_windowfromUserControl;

        /// <summary>
        /// Show dialog function for user controls
        /// </summary>
        /// <param name="view">User Control to show in modal dialog box</param>
        /// <param name="isTransparent">Indicates if the window background should be transparent</param>
        /// <param name="title">String title for modal window</param>
        public void ShowDialog(System.Windows.Controls.UserControl view, bool isTransparent = false, string title = null)
        {
            // A bordered ModalDialog is the default; the transparent branch below replaces it with
            // a chromeless window before anything else is set on it.
            this.m_windowfromUserControl = new ModalDialog();

            if (isTransparent)
            {
                this.m_windowfromUserControl = new ChromelessModalDialog();
                // AllowsTransparency is only accepted together with WindowStyle.None, so both are
                // set here before the window is shown.
                this.m_windowfromUserControl.WindowStyle = WindowStyle.None;
                this.m_windowfromUserControl.AllowsTransparency = true;
            }
            else
            {
                this.m_windowfromUserControl.WindowStyle = WindowStyle.SingleBorderWindow;
            }

            // The window shares the view's DataContext, so bindings set on the window itself see
            // the same object as the hosted control.
            this.m_windowfromUserControl.DataContext = view.DataContext;
            this.m_windowfromUserControl.Content = view;
            // Owning the dialog by ParentWindow keeps it above the parent; a null ParentWindow
            // leaves it unowned.
            this.m_windowfromUserControl.Owner = this.ParentWindow;

            // Without a title the window keeps whatever title its own class gives it.
            if (null != title)
            {
                this.m_windowfromUserControl.Title = title;
            }

            // The effect applied here is removed by windowfromUserControl_Closing when this window
            // closes.
            WindowEffectApplicator.Instance.SendToBackground(this.ParentWindow);
            // The drag handler uses the field, which each call overwrites, so it refers to the
            // window of the latest call.
            this.m_windowfromUserControl.MouseLeftButtonDown += new MouseButtonEventHandler(this.Control_MouseLeftButtonDown);
            this.m_windowfromUserControl.Closing += new CancelEventHandler(this.windowfromUserControl_Closing);
            // ShowDialog blocks until the window closes, and the parent is activated only after
            // that; Activate throws a NullReferenceException if ParentWindow was never set.
            this.m_windowfromUserControl.ShowDialog();
            this.ParentWindow.Activate();
        }

        /// <summary>
        /// handles window closing event
        /// </summary>
        /// <param name="sender">Object from which event originated</param>
        /// <param name="e">Parameters passed</param>
        private void windowfromUserControl_Closing(object sender, CancelEventArgs e)
        {
            // Undoes the SendToBackground done just before the dialog was shown, as soon as the
            // window starts closing.
            WindowEffectApplicator.Instance.ClearEffect();
        }

        /// <summary>
        /// handles dragging of window
        /// </summary>
        /// <param name="sender">Object from which event originated</param>
        /// <param name="e">Parameters passed</param>
        private void Control_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // DragMove needs the left button held down, which is the case inside this handler; it
            // lets a chromeless window, which has no title bar, be moved by pressing anywhere on
            // it.
            this.m_windowfromUserControl.DragMove();
        }

        /// <summary>
        /// Show dialog function for views
        /// </summary>
        /// <param name="view">View to show in modal dialog box</param>
        /// <param name="isTransparent">Indicates if the window background should be transparent</param>
        /// <param name="title">String title for modal window</param>
        public void ShowDialog(IView view, bool isTransparent = false, string title = null)
        {
            // Declared as Window so that both branches feed one shared setup below.
            Window windowHolder = null;

            if (isTransparent)
            {
                var window = new ChromelessModalDialog();
                // Only a ProgressViewModel is handed to the dialog's ViewModel property; any other
                // DataContext leaves it unset and reaches the window only through DataContext.
                if (view.DataContext is ProgressViewModel)
                {
                    window.ViewModel = view.DataContext as ProgressViewModel;
                }

                windowHolder = window;
                windowHolder.WindowStyle = WindowStyle.None;
                windowHolder.AllowsTransparency = true;
            }
            else
            {
                var window = new ModalDialog();
                window.WindowStyle = WindowStyle.SingleBorderWindow;
                if (view.DataContext is ProgressViewModel)
                {
                    window.ViewModel = view.DataContext as ProgressViewModel;
                }

                windowHolder = window;
            }

            windowHolder.DataContext = view.DataContext;
            windowHolder.Content = view;
            windowHolder.Owner = this.ParentWindow;

            if (null != title)
            {
                windowHolder.Title = title;
            }

            // Unlike the UserControl overload, this one attaches no Closing or drag handler; the
            // effect is cleared right after ShowDialog returns.
            WindowEffectApplicator.Instance.SendToBackground(this.ParentWindow);
            windowHolder.ShowDialog();
            WindowEffectApplicator.Instance.ClearEffect();
            this.ParentWindow.Activate();
        }

        /// <summary>
        /// Brings up a yes or no popup box
        /// </summary>
        /// <param name="msg">Message to show in box</param>
        /// <param name="caption">Caption to show in box</param>
        /// <returns>Dialog result</returns>
        public MessageBoxResult ShowMessage(string msg, string caption)
        {
            // Cancel is kept only if the custom box returns a value outside the five cases below.
            MessageBoxResult val = MessageBoxResult.Cancel;

            // The box is owned by the application's main window, not by ParentWindow.
            WPF_Styles.CustomControls.MeltazoMessageBoxResult result = WPF_Styles.CustomControls.MessageBox.Show(msg, caption, WPF_Styles.CustomControls.MeltazoMessageBoxButton.YesNo, Application.Current.MainWindow);

            switch (result)
            {
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.No:
                    val = MessageBoxResult.No;
                    break;
                // A Close result is reported as No and an OK result as Yes, so callers only ever
                // see Yes, No or Cancel.
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.Close:
                    val = MessageBoxResult.No;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.Cancel:
                    val = MessageBoxResult.Cancel;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.Yes:
                    val = MessageBoxResult.Yes;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.OK:
                    val = MessageBoxResult.Yes;
                    break;
            }

            return val;
        }

        /// <summary>
        /// Gets or sets ParentWindow.
        /// </summary>
        /// <value> The parent window of any child window. </value>
        public Window ParentWindow { get; set; }

        /// <summary>
        /// Shows a pop up message box
        /// </summary>
        /// <param name="msg">Message to show</param>
        /// <param name="caption">Caption of message box</param>
        /// <param name="img">The error image to show</param>
        public void ShowMsg(string msg, string caption, MessageBoxImage img)
        {
            // With no image, the box shows an OK button only and is shown without the main-window
            // owner that the other calls pass.
            if (img == MessageBoxImage.None)
            {
                WPF_Styles.CustomControls.MessageBox.Show(msg, caption, WPF_Styles.CustomControls.MeltazoMessageBoxButton.OK);
                return;
            }

            WPF_Styles.CustomControls.MeltazoMessageBoxImage image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error;

            // WPF's MessageBoxImage names share values (Information equals Asterisk, Warning
            // equals Exclamation, Error and Stop equal Hand), so those aliases land in the
            // matching cases; any other value falls back to Error.
            switch (img)
            {
                case MessageBoxImage.Asterisk:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Information;
                    break;
                case MessageBoxImage.Exclamation:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Warning;
                    break;
                case MessageBoxImage.Hand:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error;
                    break;
                case MessageBoxImage.Question:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Question;
                    break;
                default:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error;
                    break;
            }

            WPF_Styles.CustomControls.MessageBox.Show(msg, caption, WPF_Styles.CustomControls.MeltazoMessageBoxButton.OK, image, Application.Current.MainWindow);
        }

        /// <summary>
        /// Show a yes or no message box
        /// </summary>
        /// <param name="msg">Message to show in box</param>
        /// <param name="caption">Caption to show in box</param>
        /// <param name="msgboximage">Image to show on the box</param>
        /// <returns>result of dialog</returns>
        public MessageBoxResult ShowMessage(string msg, string caption, MessageBoxImage msgboximage)
        {
            MessageBoxResult val = MessageBoxResult.Cancel;
            WPF_Styles.CustomControls.MeltazoMessageBoxResult result;

            WPF_Styles.CustomControls.MeltazoMessageBoxImage image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error;

            // The mapped image only decides which buttons are shown below; it is never passed to
            // the box itself.
            switch (msgboximage)
            {
                case MessageBoxImage.Asterisk:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Information;
                    break;
                case MessageBoxImage.Exclamation:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Warning;
                    break;
                case MessageBoxImage.Hand:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error;
                    break;
                case MessageBoxImage.Question:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Question;
                    break;
                default:
                    image = WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error;
                    break;
            }

            // Error, including every unmapped image, gives an OK-only box, and its OK result is
            // returned as Yes.
            if (image == WPF_Styles.CustomControls.MeltazoMessageBoxImage.Error)
            {
                result = WPF_Styles.CustomControls.MessageBox.Show(msg, caption, WPF_Styles.CustomControls.MeltazoMessageBoxButton.OK, Application.Current.MainWindow);
            }
            else if (image == WPF_Styles.CustomControls.MeltazoMessageBoxImage.Question)
            {
                result = WPF_Styles.CustomControls.MessageBox.Show(msg, caption, WPF_Styles.CustomControls.MeltazoMessageBoxButton.YesNoCancel, Application.Current.MainWindow);
                // A No on the three-button question box is turned into Cancel, so Question plus a
                // No click returns MessageBoxResult.Cancel, not No.
                if (result == WPF_Styles.CustomControls.MeltazoMessageBoxResult.No)
                {
                    result = WPF_Styles.CustomControls.MeltazoMessageBoxResult.Cancel;
                }
            }
            else
            {
                // Information and Warning both get a Yes/No box; for example, Exclamation maps to
                // Warning, and a No click returns MessageBoxResult.No.
                result = WPF_Styles.CustomControls.MessageBox.Show(msg, caption, WPF_Styles.CustomControls.MeltazoMessageBoxButton.YesNo, Application.Current.MainWindow);
            }

            // Same translation as the two-argument ShowMessage: Close becomes No and OK becomes
            // Yes.
            switch (result)
            {
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.No:
                    val = MessageBoxResult.No;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.Close:
                    val = MessageBoxResult.No;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.Cancel:
                    val = MessageBoxResult.Cancel;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.Yes:
                    val = MessageBoxResult.Yes;
                    break;
                case WPF_Styles.CustomControls.MeltazoMessageBoxResult.OK:
                    val = MessageBoxResult.Yes;
                    break;
            }

            return val;
        }
    }
}
