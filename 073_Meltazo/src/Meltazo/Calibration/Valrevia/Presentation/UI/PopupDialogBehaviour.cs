/*
 * Provides an attached Close flag that a view model can bind to. When the flag changes to true,
 * the window hosting the element is found and closed.
 */
using System.Windows;

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    public static class PopupDialogBehaviour
    {
        public static readonly DependencyProperty WindowClosing =
            DependencyProperty.RegisterAttached(
               "Close",
               typeof(bool),
               typeof(PopupDialogBehaviour),
               new UIPropertyMetadata(false, OnClose));

        public static void SetClose(DependencyObject target, bool value)
        {
            target.SetValue(WindowClosing, value);
        }

        private static void OnClose(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            bool? closing = e.NewValue as bool?;

            // Only a change to true acts. The callback fires only when the value changes, so
            // setting true again while it is already true closes nothing.
            if (closing != null && (bool)closing)
            {
                Window window = GetWindow(sender);

                if (window != null)
                {
                    window.Close();
                }
            }
        }

        private static Window GetWindow(DependencyObject sender)
        {
            Window window = null;

            // The target may be the Window itself. Otherwise Window.GetWindow walks up to the
            // hosting window, and it returns null for an element that is not in a window.
            window = sender as Window;

            if (window == null)
            {
                window = Window.GetWindow(sender);
            }

            return window;
        }
    }
}
