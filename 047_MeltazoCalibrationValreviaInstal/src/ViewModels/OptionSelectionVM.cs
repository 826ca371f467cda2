using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Properties;
using Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Views;

using System;
using System.Windows;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels {
   internal class OptionSelectionVM : BindableBase {

      #region Fields
      /// <summary>
      /// Instance of the bootstrapper engine.
      /// </summary>
      private Engine m_engine;

      /// <summary>
      /// Instance of the parent UI.
      /// </summary>
      private MainView m_shell;

      /// <summary>
      /// Indicates whether an issue was found during startup.
      /// </summary>
      private bool m_warningFound;

      /// <summary>
      /// String containing the text error or warning message to be displayed in the UI.
      /// </summary>
      private string m_warningMessage;

      #endregion

      #region Construction

      /// <summary>
      /// Initializes a new instance of the OptionSelectionVM class.
      /// </summary>
      /// <param name="shell">The parent shell.</param>
      /// <param name="engine">The bootstrapper engine.</param>
      public OptionSelectionVM(MainView shell, Engine engine) {
         m_shell = shell;
         m_engine = engine;
         // Commands are created before PopulateStatus, so the bindings see them while the warning
         // state is being reset.
         UninstallCommand = new DelegateCommand(HandleUninstall);
         RepairCommand = new DelegateCommand(HandleRepair);
         CloseCommand = new DelegateCommand(HandleClose);
         // This resets the warning flag to false and raises PropertyChanged. WarningEncountered
         // therefore starts false unless it is set later.
         PopulateStatus();
      }

      /// <summary>
      /// Prevents a default instance of the OptionSelectionVM class from being created
      /// without a shell and engine.
      /// </summary>
      private OptionSelectionVM() {
         UninstallCommand = new DelegateCommand(HandleUninstall);
         RepairCommand = new DelegateCommand(HandleRepair);
         CloseCommand = new DelegateCommand(HandleClose);
         PopulateStatus();
      }

      #endregion

      #region Events

      /// <summary>
      /// Called when the OptionSelectionVM has requested the window be closed.
      /// </summary>
      public event EventHandler CloseRequest;

      /// <summary>
      /// Called when the user has requested that the selected product family be repaired.
      /// </summary>
      public event EventHandler RepairExecute;

      /// <summary>
      /// Called when the user has requested that the selected product family be uninstalled.
      /// </summary>
      public event EventHandler UninstallExecute;

      #endregion

      #region Properties
      /// <summary>
      /// Gets the close command.
      /// </summary>
      public ICommand CloseCommand {
         get;
         private set;
      }

      /// <summary>
      /// Gets the repair command.
      /// </summary>
      public ICommand RepairCommand {
         get;
         private set;
      }

      /// <summary>
      /// Gets the uninstall command.
      /// </summary>
      public ICommand UninstallCommand {
         get;
         private set;
      }

      /// <summary>
      /// Gets or sets a value indicating whether the engine has encountered a problem as part
      /// of its detection phase. Setting this property will raise the PropertyChanged event for
      /// the class.
      /// </summary>
      public bool WarningEncountered {
         get {
            return m_warningFound;
         }

         set {
            m_warningFound = value;
            OnPropertyChanged("WarningEncountered");
         }
      }

      /// <summary>
      /// Gets or sets a message related to some issue found during the detection phase.
      /// </summary>
      public string WarningMessage {
         get {
            return m_warningMessage;
         }

         set {
            m_warningMessage = value;
            OnPropertyChanged("WarningMessage");
         }
      }
      #endregion

      #region Methods

      /// <summary>
      /// Handler for the close command.
      /// </summary>
      private void HandleClose() {
         if (CloseRequest != null) {
            CloseRequest(this, new EventArgs());
         }
      }

      /// <summary>
      /// Handles the repair command.
      /// </summary>
      private void HandleRepair() {
         // Notify parent UI to initiate repair
         if (RepairExecute != null) {
            RepairExecute(this, new EventArgs());
         }
      }

      /// <summary>
      /// Handler for the uninstall command.
      /// </summary>
      private void HandleUninstall() {
         bool uninstallAllowed = true;

         // Confirmation is asked only when a warning is flagged. With no warning, uninstall goes
         // ahead straight away.
         if (WarningEncountered) {
            try {
               // The default button is No, so pressing Enter does not start an uninstall.
               MessageBoxResult confirmationResult = MessageBox.Show(
                  m_shell,
                  Resources.LblLicencePendingAsk,
                  Resources.LblLicenceLocked,
                  MessageBoxButton.YesNo,
                  MessageBoxImage.Warning,
                  MessageBoxResult.No);

               // Cancel is also treated as refusal, even though a YesNo box offers no Cancel
               // button.
               if (confirmationResult == MessageBoxResult.No || confirmationResult == MessageBoxResult.Cancel) {
                  uninstallAllowed = false;
                  m_engine.Log(LogLevel.Verbose, "FLEXERA::Licence locked... and uninstalling.");
               }
            }

            catch (Exception ex) {
               m_engine.Log(LogLevel.Verbose, "FLEXERA::" + ex.Message + "\n" + ex.StackTrace);
            }
         }

         // The event is raised only when it has subscribers and the user did not decline.
         if (uninstallAllowed && UninstallExecute != null) {
            UninstallExecute(this, new EventArgs());
         }
      }

      /// <summary>
      /// Checks for errors or warnings that should be displayed and updates the
      /// UI accordingly.
      /// </summary>
      private void PopulateStatus() {
         WarningEncountered = false;
      }
      #endregion
   }
}
