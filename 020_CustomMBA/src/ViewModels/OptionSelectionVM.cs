/*
 * Exposes the uninstall, repair and close choices as Prism commands and turns each into a plain
 * event, so this view model performs no action itself and whoever subscribes to UninstallExecute,
 * RepairExecute or CloseRequest does the work. It also carries a warning flag and message for the
 * view to bind to, each raising change notification when set.
 */
using System;
using System.Windows;
using System.Windows.Input;
using CustomMBA.Model;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace CustomMBA.ViewModels
{
    public class OptionSelectionVM : NotificationObject
    {
        #region Events

        public event EventHandler UninstallExecute;
        public event EventHandler RepairExecute;
        public event EventHandler CloseRequest;

        #endregion


        #region Constructors

        private OptionSelectionVM()
        {
            this.UninstallCommand = new DelegateCommand(HandleUninstall);
            this.RepairCommand = new DelegateCommand(HandleRepair);
            this.CloseCommand = new DelegateCommand(HandleClose);
        }

        /// <summary>
        /// Construct with ShellVM reference
        /// </summary>
        /// <param name="shell"></param>
        /// <param name="engine"></param>
        public OptionSelectionVM(MainView shell, Engine engine)
        {
            // The shell and engine references are stored here; the commands are created the same
            // way in both constructors, so either path leaves all three commands usable.
            m_shell = shell;
            m_engine = engine;
            UninstallCommand = new DelegateCommand(HandleUninstall);
            RepairCommand = new DelegateCommand(HandleRepair);
            CloseCommand = new DelegateCommand(HandleClose);
        }
        #endregion

        #region Commands

        #region UninstallCommand

        public ICommand UninstallCommand { get; private set; }

        #endregion

        #region Repair Command

        public ICommand RepairCommand { get; private set; }

        #endregion
        #region Close Command

        public ICommand CloseCommand { get; private set; }

        #endregion

        #endregion
        /// <summary>
        /// Each handler checks for subscribers first, because raising an event with none attached
        /// would throw; with no subscriber the command does nothing.
        /// </summary>
        private void HandleClose()
        {
            if (CloseRequest != null)
            {
                CloseRequest(this, new EventArgs());
            }
        }

        private void HandleUninstall()
        {
            if (UninstallExecute != null)
            {
                UninstallExecute(this, new EventArgs());
            }
        }

        private void HandleRepair()
        {
            if (RepairExecute != null)
            {
                RepairExecute(this, new EventArgs());
            }
        }

        /// <summary>
        /// The flag and the message are set independently, so a caller showing a warning must set
        /// both.
        /// </summary>
        public bool WarningEncountered
        {
            get { return m_warningFound; }
            set
            {
                m_warningFound = value;
                RaisePropertyChanged(()=> WarningEncountered);
            }
        }

        public string WarningMessage
        {
            get { return m_warningMessage; }
            set
            {
                m_warningMessage = value;
                RaisePropertyChanged(() => WarningMessage);
            }
        }
        private MainView m_shell;
        private bool m_warningFound;
        private string m_warningMessage;
        private Engine m_engine;

    }
}
