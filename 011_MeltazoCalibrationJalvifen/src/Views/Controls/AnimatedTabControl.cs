using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// This TabControl descendant, unlike its ancestor, is able to animate newly selected tab pages
    /// through events that are fired before and after selection change.
    /// </summary>
    public class AnimatedTabControl : TabControl
    {
        // Keeps State For The Dispatcher Timer
        private DispatcherTimer timer;

        /// <summary>
        /// Default constructor sets Default Style for this control.
        /// </summary>
        public AnimatedTabControl()
        {
            DefaultStyleKey = typeof(AnimatedTabControl);
        }

        /// <summary>
        /// The event is fired before the selection has actually changed in order to give a chance to animate the pages
        /// </summary>
        public event RoutedEventHandler SelectionChanging
        {
            add
            {
                AddHandler(SelectionChangingEvent, value);
            }
            remove
            {
                RemoveHandler(SelectionChangingEvent, value);
            }
        }

       // The Event Definition
        public static readonly RoutedEvent SelectionChangingEvent = EventManager.RegisterRoutedEvent("SelectionChanging", RoutingStrategy.Direct, typeof(RoutedEventHandler), typeof(AnimatedTabControl));

        /// <summary>
        /// Overrides the OnSelectionChanged method to inject First the SelectionChanging RaiseEvent Handler and to 
        /// use the DispatcherTimer to delay the base.OnSelectionChanged call which will give the animation time to run. 
        /// </summary>
        /// <param name="e">Args</param>
        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            // Raise Our Event And Create The Timer To Call The Base After Half A Second
            Dispatcher.BeginInvoke(new Action(
                () =>
                    {
                        // The event is raised before the timer starts, so handlers can begin their
                        // animation while the base selection change is held back.
                        RaiseSelectionChangingEvent();
                        // A new selection within the delay cancels the pending one, so only the
                        // last change reaches the base class after its own 500 ms wait.
                        StopTimer();
                        timer = new DispatcherTimer { Interval = new TimeSpan(0, 0, 0, 0, 500) };
                        timer.Tick += (sender, args) =>
                                          {
                                              StopTimer();
                                              // The base call gets the arguments captured from the
                                              // first call, so SelectionChanged handlers run about
                                              // half a second after the actual selection.
                                              base.OnSelectionChanged(e);
                                          };
                        timer.Start();
                    }));
        }

        /// <summary>
        /// Calls the RaiseEvent method so the event handler of the framework-level element will be invoked
        /// around an element in the logical tree. It raises a routed event along a route within a logical 
        /// tree as opposed to through the UIElement derived classes.  
        /// </summary>
        private void RaiseSelectionChangingEvent()
        {
            var args = new RoutedEventArgs(SelectionChangingEvent);
            RaiseEvent(args);
        }

        /// <summary>
        /// Stops the DispatcherTimer, if it is still active, and releases it.
        /// </summary>
        private void StopTimer()
        {
            // The timer is cleared before the base call in the tick, so a selection change raised
            // during that call starts a fresh timer instead of stopping this one.
            if (timer != null)
            {
                timer.Stop();
                timer = null;
            }
        }
    }
}
