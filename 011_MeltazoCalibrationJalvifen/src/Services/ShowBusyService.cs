/*
 * Shows and closes a progress window from any thread by posting every window operation to the
 * synchronization context captured at construction. Because Post is asynchronous, Show and Close
 * return before the window changes, and Message is read when the posted callback runs, not when
 * Show is called. When a task is given, the window closes itself once that task ends.
 */
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using Meltazo.UI.Icons.LCPD;
using Meltazo.Calibration.Jalvifen.Views.Controls;

namespace Meltazo.Calibration.Jalvifen.Services
{
    public class ShowBusyService : IShowBusy
    {
        ProgressWindow m_window;
        Task m_task;

        SynchronizationContext m_context;

        public ShowBusyService()
        {
            // If there is no current context, for example when constructed off the UI thread, a
            // base SynchronizationContext is used, and its Post queues work to the thread pool.
            m_context = SynchronizationContext.Current ?? new SynchronizationContext();
        }

        public string Message { get; set; }

        public void Show()
        {
            m_context.Post(x =>
                            {
                                m_window = new ProgressWindow();
                                m_window.Owner = Application.Current.MainWindow;
                                m_window.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                                m_window.WindowTitle = Message;
                                m_window.Show();
                            }, null);
        }

        public void Show(Task task)
        {
            m_context.Post(x =>
            {
                m_window = new ProgressWindow();
                m_task = task;
                m_window.Owner = Application.Current.MainWindow;
                m_window.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                m_window.Loaded += m_window_Loaded;
                m_window.WindowTitle = Message;
                m_window.Show();
            }, null);
        }

        /// <summary>
        /// The continuation is attached only after the window has loaded. ContinueWith without
        /// options runs whether the task completes, faults or is cancelled, so the window closes in
        /// each case.
        /// </summary>
        private void m_window_Loaded(object sender, RoutedEventArgs e)
        {
            if (m_task == null)
            {
                return;
            }

            m_task.ContinueWith(y => Close());
        }

        public void Close()
        {
            m_context.Post(x =>
            {
                // The null check makes a repeated Close do nothing.
                if (m_window != null)
                {
                    m_window.Close();
                    m_window.Loaded -= m_window_Loaded;
                    m_window = null;
                    Application.Current.MainWindow.Activate();
                }
            }, null);
        }
    }
}
