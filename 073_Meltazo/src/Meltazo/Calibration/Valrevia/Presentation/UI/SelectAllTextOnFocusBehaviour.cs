/*
 * Selects all of a text box's contents whenever it gains keyboard focus, including focus that
 * comes from a mouse click. The first click is swallowed, because it would otherwise place the
 * caret and lose the selection, and focus is moved in code so the focus handler's SelectAll
 * survives.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
    /// <summary>
    /// Allows the selection of all text or numbers in the textbox as soon as the textbox is
    /// in focus
    /// </summary>
    public class SelectAllTextOnFocusBehaviour : Behavior<UIElement>
    {
        protected override void OnAttached()
        {
            base.OnAttached();
            AssociatedObject.GotKeyboardFocus += HandleKeyboardFocus;
            AssociatedObject.PreviewMouseLeftButtonDown += HandlePreviewMouseDown;
        }

        private void HandlePreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            var textBox = sender as TextBox;

            // Once the box already has focus, clicks pass through so the user can place the caret
            // or select part of the text.
            if (textBox != null && !textBox.IsKeyboardFocusWithin)
            {
                e.Handled = true;
                textBox.Focus();
            }
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();
            AssociatedObject.GotKeyboardFocus -= HandleKeyboardFocus;
            AssociatedObject.PreviewMouseLeftButtonDown -= HandlePreviewMouseDown;
        }

        private static void HandleKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // GotKeyboardFocus bubbles, so e.NewFocus is used rather than sender. It may be a
            // TextBox nested inside the associated element.
            var textBox = e.NewFocus as TextBox;

            if (textBox != null)
            {
                textBox.SelectAll();
            }

            // Marking the event handled stops it bubbling further, even when the new focus is not
            // a text box.
            e.Handled = true;
        }
    }
}
