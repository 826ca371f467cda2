using System;
using System.Windows.Input;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    /// <summary>
    /// This view model backs the final screen, whose title joins the action name and its outcome,
    /// e.g. "Installation Successful".
    /// </summary>
    class ApplyCompleteVM : BindableBase 
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ApplyCompleteVM"/> class.
        /// </summary>
        /// <param name="model">The model.</param>
        /// <param name="e">The apply complete event data.</param>
        public ApplyCompleteVM(InstallerModel model, ApplyCompleteEventArgs e)
        {
            // When the action is not Install, Repair or Uninstall, the title stays null and the
            // launch option stays hidden.
            if (model == null)
                throw new ArgumentNullException("model");

            // Create commands
            this.ExitCommand = new DelegateCommand(HandleExit);

            // Set the title and launch application visibility
            switch (model.Action)
            {
                // Just installed
                case LaunchAction.Install:
                    // Only the Install case turns the launch option on by default, while the other
                    // cases leave it false.
                    this.m_launchApplication = true;
                    this.IsInstalling = true;
                    this.Title = Properties.Resources.LblInstallation + " " + GetActionStatus(e);

                    // This holds a Visibility name as a string, so the binding must convert
                    // "Visible" or "Hidden" to a visibility value.
                    this.ShowAppLaunch = "Visible";
                    this.OnPropertyChanged("ShowAppLaunch");
                    break;

                // Just repaired
                case LaunchAction.Repair:
                    this.Title = Properties.Resources.LblReapiring + " " + GetActionStatus(e);

                    this.ShowAppLaunch = "Visible";
                    this.OnPropertyChanged("ShowAppLaunch");
                    break;

                // Just uninstalled
                case LaunchAction.Uninstall:
                    this.Title = Properties.Resources.LblUninstallation + " " + GetActionStatus(e);
                    break;
            }
        }
        #endregion

        #region Interface

        #region Events

        /// <summary>
        /// Occurs when [exit initiated].
        /// </summary>
        public event EventHandler<ApplyCompletedEventArgs> ExitInitiated;

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the exit command.
        /// </summary>
        /// <value>The exit command.</value>
        public ICommand ExitCommand { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance is installing.
        /// </summary>
        /// <value><c>true</c> if this instance is installing; otherwise, <c>false</c>.</value>
        public bool IsInstalling { get; private set; }

        /// <summary>
        /// Despite its name, this is the launch checkbox state, and HandleExit passes it on in the
        /// event args.
        /// </summary>
        public bool LaunchAppCommand
        {
            get
            {
                return this.m_launchApplication;
            }
            set
            {
                this.m_launchApplication = value;
                this.OnPropertyChanged("LaunchAppCommand");
            }
        }

        /// <summary>
        /// Gets and sets the overall progress.
        /// </summary>
        public int Progress
        {
            get
            {
                return this.m_progress;
            }
            set
            {
                this.m_progress = value;
                this.OnPropertyChanged("Progress");
            }
        }

        public string ShowAppLaunch
        {
            get
            {
                return this.m_showAppLaunch;
            }
            set
            {
                // The equality check stops the nested assignment from recursing, because on
                // re-entry the value already matches.
                if (value != this.m_showAppLaunch)
                {
                    this.m_showAppLaunch = value;
                    this.ShowAppLaunch = value;
                    this.OnPropertyChanged("ShowAppLaunch");
                }
            }
        }

        /// <summary>
        /// Gets and sets the title.
        /// </summary>
        public string Title
        {
            get
            {
                return this.m_title;
            }
            set
            {
                this.m_title = value;
                this.OnPropertyChanged("Title");
            }
        }
        #endregion
        #endregion

        #region Private Methods

        /// <summary>
        /// Gets the action status.
        /// </summary>
        /// <param name="e">The <see cref="ApplyCompleteEventArgs"/> instance containing the event data.</param>
        /// <returns></returns>
        static string GetActionStatus(ApplyCompleteEventArgs e)
        {
            // A cancel result is checked before the status, so a cancelled run never reports
            // success or failure.
            if (e.Result == Result.Cancel)
                return Properties.Resources.LblCancelled;
            else if (Hresult.Succeeded(e.Status))
                return Properties.Resources.LblSuccessful;
            else
                return Properties.Resources.LblFailed;
        }

        /// <summary>
        /// Handles the exit.
        /// </summary>
        void HandleExit()
        {
            // The path is always empty here.
            string path = "";

            // Update the UI
            if (this.ExitInitiated != null)
                this.ExitInitiated(this, new ApplyCompletedEventArgs(this.m_launchApplication, path));
        }
        #endregion

        #region Internal Data

        string m_title;
        int m_progress;
        bool m_launchApplication;
        string m_showAppLaunch = "Hidden";
        #endregion
    }
}
