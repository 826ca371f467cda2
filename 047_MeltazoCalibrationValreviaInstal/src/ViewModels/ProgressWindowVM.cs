using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Properties;

using System;
using System.Windows;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels {
   internal class ProgressWindowVM : BindableBase {

      #region Fields

      /// <summary>
      /// Stores current progress value.
      /// </summary>
      private int m_progress;

      /// <summary>
      /// The title of the current progress window.
      /// </summary>
      private string m_title;

      private bool m_isCanceled;

      private DelegateCommand m_cancelCommand;
      #endregion

      #region Construction

      /// <summary>
      /// Initializes a new instance of the ProgressWindowVM class.
      /// </summary>
      /// <param name="model">The installer model.</param>
      public ProgressWindowVM(InstallerModel model) {
         if (model == null) {
            throw new ArgumentNullException("model");
         }

         IsCanceled = false;

         // Only IsInstalling is set, and only for the Install action. IsRepairing and
         // IsUninstalling stay false because nothing shown sets them.
         if (model.Action == LaunchAction.Install) {
            IsInstalling = true;
         }

         ExitCommand = new DelegateCommand(HandleExit);
         m_cancelCommand = new DelegateCommand(HandleCancel, CanCancel);
         CancelCommand = m_cancelCommand;
      }
      #endregion

      #region Events

      /// <summary>
      /// Indicates that the UI wants to exit and close the progress window.
      /// </summary>
      public event EventHandler ExitInitiated;


      #endregion

      #region Properties

      /// <summary>
      /// Gets a command used to cancel the current installer session.
      /// </summary>
      public ICommand CancelCommand {
         get;
         private set;
      }

      /// <summary>
      /// Gets the exit command.
      /// </summary>
      public ICommand ExitCommand {
         get;
         private set;
      }

      /// <summary>
      /// Gets or sets a value indicating whether the setup has been cancelled.
      /// </summary>
      public bool IsCanceled {
         get {
            return m_isCanceled;
         }

         set {
            m_isCanceled = value;
            // Once cancelled, the cancel button is disabled (the constructor sets this before the
            // command exists).
            m_cancelCommand?.RaiseCanExecuteChanged();
         }
      }

      /// <summary>
      /// Indicates whether the product is being installed.
      /// </summary>
      public bool IsInstalling {
         get;
         private set;
      }

      /// <summary>
      /// Indicates whether product is being repaired.
      /// </summary>
      public bool IsRepairing {
         get;
         private set;
      }

      /// <summary>
      /// Indicates whether the product is being uninstalled.
      /// </summary>
      public bool IsUninstalling {
         get;
         private set;
      }

      /// <summary>
      /// Gets or sets the current progress value.
      /// </summary>
      public int Progress {
         get {
            return m_progress;
         }

         set {
            // No range is enforced. Callers decide the scale and bounds of the value.
            m_progress = value;
            OnPropertyChanged("Progress");
         }
      }

      /// <summary>
      /// Gets or sets the title of the progress window.
      /// </summary>
      public string Title {
         get {
            return m_title;
         }

         set {
            m_title = value;
            OnPropertyChanged("Title");
         }
      }

      #endregion

      #region Methods

      private bool CanCancel() {
         return !IsCanceled;
      }

      /// <summary>
      /// Called by the command to cancel the setup.
      /// </summary>
      private void HandleCancel() {
         // The lock serialises cancel requests on this instance. IsCanceled itself is not
         // locked, so readers elsewhere do not take this lock.
         lock (this) {
            MessageBoxResult answer = MessageBox.Show(Resources.CancelConfirmation, Resources.LblCancel, MessageBoxButton.YesNo);
            // Answering No writes false, which clears an earlier cancel rather than leaving it in
            // place.
            this.IsCanceled = (answer == MessageBoxResult.Yes);
            if (this.IsCanceled) {
               Title = Resources.MB_Cancelling;
            }
         }
      }

      /// <summary>
      /// Called by the UI when it wants to exit and close the progress window.
      /// </summary>
      private void HandleExit() {
         if (ExitInitiated != null) {
            ExitInitiated(this, new EventArgs());
         }
      }
      #endregion
   }
}
