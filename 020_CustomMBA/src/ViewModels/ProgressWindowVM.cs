/*
 * View model for an installer progress window that exposes Title and Progress for binding, plus
 * exit and cancel commands. The Title and Progress setters raise change notifications. Cancelling
 * asks the user to confirm, then marks the instance cancelled, which disables the cancel command.
 * ExitCommand only raises ExitInitiated for any subscriber. The synchronization context captured
 * at construction lets IsCancelled be set from any thread while the command refresh is posted back
 * to that context.
 */
using System;
using System.Windows.Input;
using System.Threading;
using CustomMBA.Model;
using CustomMBA.Properties;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace CustomMBA.ViewModels
{
    public class ProgressWindowVM : NotificationObject
    {
        public ProgressWindowVM(InstallerModel model)
        {
            // Captured on the constructing thread, normally the UI thread. The plain fallback
            // context posts work to the thread pool when no context exists.
            m_context = SynchronizationContext.Current ?? new SynchronizationContext();
            m_isCancelled = false;
            // Only the Install action sets IsInstalling. IsUninstalling and IsRepairing are never
            // assigned in this class and stay false.
            if (model.Action == LaunchAction.Install)
                IsInstalling = true;
            ExitCommand = new StrongRefDelegateCommand(HandleExit);
            // CanCancel gates the cancel command, so it reports itself disabled once IsCancelled
            // is true.
            CancelCommand = new StrongRefDelegateCommand(HandleCancel, CanCancel);
        }
        /// <summary>
        /// Determines whether this instance can cancel the command.
        /// </summary>
        /// <returns>true if this instance can cancel the command;<c>false</c></returns>
        private bool CanCancel()
        {
            return !IsCancelled;
        }

        /// <summary>
        /// Handles the exit bootstrapper command.
        /// </summary>
        private void HandleExit()
        {
            if (ExitInitiated != null)
            {
                // Nothing happens when there is no subscriber.
                ExitInitiated(this, new EventArgs());
            }
        }

        /// <summary>
        /// Handles the cancel bootstrapper command.
        /// </summary>
        private void HandleCancel()
        {
            lock (this)
            {
                var result = System.Windows.MessageBox.Show(Properties.Resources.CancelConfirmation, Properties.Resources.LblCancel, System.Windows.MessageBoxButton.YesNo);
                if (result == System.Windows.MessageBoxResult.Yes)
                {
                    // Setting the property rather than the field is what triggers the command
                    // refresh.
                    IsCancelled = true;
                    Title = Resources.MB_Cancelling;
                }
            }
        }

        private string m_title;
        private int m_progress;
        private bool m_isCancelled;
        public event EventHandler ExitInitiated;
        private SynchronizationContext m_context;

        public bool IsUninstalling { get; private set; }

        public bool IsInstalling { get; private set; }

        public bool IsRepairing{ get; private set; }

        public bool IsCancelled
        {
            get { return m_isCancelled; }
            set
            {
                m_isCancelled = value;
                // Posted instead of called directly, so CanExecuteChanged listeners run on the
                // captured context even when the setter runs on a worker thread.
                m_context.Post(x => (CancelCommand as StrongRefDelegateCommand).RaiseCanExecuteChanged(), null);
            }
        }

        public string Title
        {
            get { return m_title; }
            set
            {
                m_title = value;
                RaisePropertyChanged(() => Title);
            }
        }

        public int Progress
        {
            get { return m_progress; }
            set
            {
                m_progress = value;
                // The notification is raised on every set, even when the value is unchanged.
                RaisePropertyChanged(() => Progress);
            }
        }

        public ICommand ExitCommand { get; private set; }

        public ICommand CancelCommand { get; private set; }
    }
}
