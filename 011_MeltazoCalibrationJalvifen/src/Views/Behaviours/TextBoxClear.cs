/*
 * Lets Escape undo the latest edit in the attached TextBox.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace Meltazo.Calibration.Jalvifen.Views.Behaviours
{
   public class TextBoxClear : Behavior<UIElement>
   {
      protected override void OnAttached()
      {
         base.OnAttached();
         // Both handlers cast sender to TextBox, so this must be attached to a TextBox.
         this.AssociatedObject.KeyDown += this.HandleKeyPress;
         this.AssociatedObject.LostFocus += this.LostFocus;
      }

      private void LostFocus(object sender, RoutedEventArgs e)
      {
         var txt = (TextBox)sender;
         // After focus leaves, the undo history holds at most one unit, so Escape reverts only the
         // most recent edit.
         txt.UndoLimit = 1;
      }

      private void HandleKeyPress(object sender, KeyEventArgs e)
      {
         var txt = (TextBox)sender;
         if (e.Key == Key.Escape)
         {
            txt.Undo();
            e.Handled = true;
         }
      }
   }
}
