/*
 * Holds off a window's closing until a storyboard finishes. The first close is cancelled, the
 * handler unhooks itself, the storyboard starts against the window, and the window closes again
 * when the storyboard completes. With no storyboard set, closing goes ahead unchanged.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Media.Animation;

namespace Presentation.Behaviours
{
    public class CloseBehavior : Behavior<Window>
    {
        public static readonly DependencyProperty StoryboardProperty = 
            DependencyProperty.Register(
                "Storyboard",
                typeof(Storyboard),
                typeof(CloseBehavior),
                new PropertyMetadata(null));

        public Storyboard Storyboard
        {
            get { return (Storyboard)GetValue(StoryboardProperty); }
            set { SetValue(StoryboardProperty, value); }
        }

        protected override void OnAttached()
        {
            base.OnAttached();
            AssociatedObject.Closing += onWindowClosing;
        }

        private void onWindowClosing(object sender, CancelEventArgs e)
        {
            if (Storyboard == null) return;

            e.Cancel = true;
            // Unhooking first lets the Close call from Completed go through instead of being
            // cancelled again.
            AssociatedObject.Closing -= onWindowClosing;
            Storyboard.Completed += (o, a) => AssociatedObject.Close();
            Storyboard.Begin(AssociatedObject);
        }
    }
}
