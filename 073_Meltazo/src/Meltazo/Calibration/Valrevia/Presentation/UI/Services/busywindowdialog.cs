namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using System.ComponentModel;
    using System.Threading;
    using System.Windows;

    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Presentation.UI.Views;

    /// <summary>
    /// Shows busy icons when a plugin is calling this service
    /// </summary>
    public class BusyWindowDialog : IBusyWindowIndicator
    {
        /// <summary>
        /// Synchronization context object
        /// </summary>
        private readonly SynchronizationContext m_context;

        /// <summary>
        /// Parent window object
        /// </summary>
        private readonly Window m_parent;

        /// <summary>
        /// Window object
        /// </summary>
        private volatile Window m_window;

        /// <summary>
        /// Used for tracking...
        /// </summary>
        private int m_count;

        /// <summary>
        /// Initializes a new instance of the <see cref="BusyWindowDialog"/> class.
        /// </summary>
        public BusyWindowDialog()
        {
            // The context is captured on the creating thread so later calls from worker threads
            // can post window work back to the UI thread.
            this.m_context = SynchronizationContext.Current;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BusyWindowDialog"/> class.
        /// </summary>
        /// <param name="parent">The parent window.</param>
        public BusyWindowDialog(Window parent)
        {
            // This instance must be built on the UI thread, otherwise the captured context may be
            // null and Post will throw.
            this.m_context = SynchronizationContext.Current;
            this.m_parent = parent;
        }

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public void Close()
        {
            // The count only moves between 0 and 1, so nested ShowBusy calls do not stack windows
            // and one Close hides the single window.
            if (this.m_count == 1)
            {
                // Window, effect and parent changes are posted because Close may be called from a
                // non-UI thread.
                this.m_context.Post(x => 
                {
                    this.m_window.Close();
                    if (this.m_parent != null)
                    {
                        WindowEffectApplicator.Instance.ClearEffect();
                        this.m_parent.IsEnabled = true;
                    }
                }, null);

                // The count is changed on the caller's thread right away, before the posted close
                // has run.
                this.m_count--;                
            }
        }

        /// <summary>
        /// Displays busy icon
        /// </summary>
        /// <param name="message">The message.</param>
        public void ShowBusy(string message)
        {
            // Only the first call creates a window; calls made while it is shown are ignored,
            // including their message.
            if (this.m_count == 0)
            {
                this.m_context.Post(x => 
                    {
                        // A new window is made each time because a closed WPF window cannot be
                        // shown again.
                        this.m_window = new ChromelessModalDialog();
                        var user = new ProgressWindow();
                        user.Status = message;
                        this.m_window.Title = message;
                        this.m_window.Content = user;
                        // Owning the window by the parent keeps it above the parent; the
                        // constructor without a parent leaves this null, so the parent steps are
                        // skipped.
                        this.m_window.Owner = this.m_parent;
                        // Disabling the parent blocks input, since a modeless Show does not do
                        // that itself.
                        if (this.m_parent != null)
                        {
                            this.m_parent.IsEnabled = false;
                            WindowEffectApplicator.Instance.SendToBackground(this.m_parent);
                        }
                        this.m_window.Closing += new CancelEventHandler(this.PopupClosing);
                        this.m_window.Show();
                    }, null);
                this.m_count++;
            }
        }

        /// <summary>
        /// closes the busy indicator
        /// </summary>
        /// <param name="sender">sender object</param>
        /// <param name="e">Parameters passed</param>
        private void PopupClosing(object sender, CancelEventArgs e)
        {
        }
    }
}
