/*
 * Tab control that announces a selection change at once but delays the normal selection handling
 * by half a second. Each change raises SelectionChanging and restarts the single DispatcherTimer
 * held in timer. When the timer ticks, the base TabControl handling runs with that change's
 * arguments.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;

namespace Meltazo.Calibration.Valrevia
{
    public class AnimatedTabControl : TabControl
    {

        #region Public Properties

        /// <summary>
        /// Direct routing means only handlers attached to this control receive the event.
        /// </summary>
        public static readonly RoutedEvent SelectionChangingEvent = EventManager.RegisterRoutedEvent("SelectionChanging", RoutingStrategy.Direct, typeof(RoutedEventHandler), typeof(AnimatedTabControl));

        /// <summary>
        /// Raised when the selection is changed.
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

        #endregion 

        /// <summary>
        /// Constructs a new instance of the <see cref="AnimatedTabControl"/> class.
        /// </summary>
        public AnimatedTabControl()
        {
            // Makes WPF look up the default style under this type instead of TabControl.
            DefaultStyleKey = typeof(AnimatedTabControl);
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            Dispatcher.BeginInvoke(new Action(() =>
            {
                RaiseSelectionChangingEvent();
                // Stopping the pending timer means that only the last of several quick changes
                // completes. Changes at 0 and 200 ms give one base call near 700 ms.
                StopTimer();
                timer = new DispatcherTimer();
                timer.Interval = new TimeSpan(0, 0, 0, 0, 500);
                timer.Tick += (sender, args) =>
                {
                    StopTimer();
                    base.OnSelectionChanged(e);
                };
                timer.Start();
            }));
        }

        private void RaiseSelectionChangingEvent()
        {
            RoutedEventArgs newEventArgs = new RoutedEventArgs(AnimatedTabControl.SelectionChangingEvent);
            RaiseEvent(newEventArgs);
        }

        private void StopTimer()
        {
            if (timer != null)
            {
                timer.Stop();
                timer = null;
            }
        }

        #region Private Fields
        private DispatcherTimer timer;
        #endregion
    }
}
