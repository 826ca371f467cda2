/*
 * Lets Escape undo a text box's last edit, and sets its undo limit to one step whenever it loses
 * focus.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interactivity;

namespace Meltazo.Calibration.Valrevia.Presentation.UI
{
	public class TextBoxClear: Behavior<UIElement>
	{
		protected override void OnAttached()
		{
			base.OnAttached();
			AssociatedObject.KeyDown += HandleKeyPress;
			AssociatedObject.LostFocus += LostFocus;
		}

		private void LostFocus(object sender, RoutedEventArgs e)
		{
			((TextBox)sender).UndoLimit = 1;
		}

		private void HandleKeyPress(object sender, KeyEventArgs e)
		{
			// The cast requires the behaviour to be attached to a TextBox. On any other element
			// the first key press throws InvalidCastException.
			var textBox = (TextBox)sender;

			if (e.Key == Key.Escape)
			{
				textBox.Undo();
				e.Handled = true;
			}
		}
	}
}
