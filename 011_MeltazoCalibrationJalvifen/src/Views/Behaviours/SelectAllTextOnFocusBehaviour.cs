using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace Meltazo.Calibration.Jalvifen.Views.Behaviours
{
   public class SelectAllTextOnFocusBehaviour : Behavior<UIElement>
   {
      protected override void OnAttached()
      {
         base.OnAttached();

         this.AssociatedObject.GotKeyboardFocus += HandleKeyboardFocus;
         // The mouse handler only acts when the associated element is itself a TextBox. The focus
         // handler uses NewFocus, so it also covers TextBoxes inside the associated element.
         this.AssociatedObject.PreviewMouseLeftButtonDown += this.HandlePreviewMouseDown;
      }

      private void HandlePreviewMouseDown(object sender, MouseButtonEventArgs e)
      {
         var txt = sender as TextBox;
         if (txt != null && !txt.IsKeyboardFocusWithin)
         {
            // Marking the click handled stops it from placing the caret, which would undo the
            // selection made once Focus raises GotKeyboardFocus.
            e.Handled = true;
            txt.Focus();
         }
      }

      protected override void OnDetaching()
      {
         base.OnDetaching();

         this.AssociatedObject.GotKeyboardFocus -= HandleKeyboardFocus;
         this.AssociatedObject.PreviewMouseLeftButtonDown -= this.HandlePreviewMouseDown;
      }

      private static void HandleKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
      {
         var txt = e.NewFocus as TextBox;
         if (txt != null)
         {
            txt.SelectAll();
         }

         // Set even when no TextBox gained focus, which stops the bubbling event here.
         e.Handled = true;
      }
   }
}
