namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels {
    using System;
    using System.Reflection;
    using System.Windows.Input;

   /// <summary>
   /// ViewModel class for the main installer window.
   /// </summary>
   internal class MainViewModel : BindableBase {
      #region Construction

      /// <summary>
      /// Initializes a new instance of the MainViewModel class.
      /// </summary>
      public MainViewModel() {
         CloseInstallerCommand = new DelegateCommand(HandleCloseInstallerCommand);

         Assembly assemblyInfo = Assembly.GetExecutingAssembly();
         VersionNumber = (assemblyInfo.GetName().Version.ToString());
      }

      #endregion

      #region Events

      /// <summary>
      /// Raised when the installer window needs to be closed.
      /// </summary>
      public event EventHandler CloseInstallerEvent;

      #endregion

      #region Properties

      /// <summary>
      /// Gets the command used to close the installer.
      /// </summary>
      public ICommand CloseInstallerCommand {
         get;
         private set;
      }

      /// <summary>
      /// Gets the current executable version number.
      /// </summary>
      public string VersionNumber {
         get;
         set;
      }
      #endregion

      #region Methods

      /// <summary>
      /// Handler for when the user clicks on the Close button.
      /// </summary>
      private void HandleCloseInstallerCommand() {
         // The check guards against raising the event with no subscribers, so a click with none
         // attached does nothing.
         if (CloseInstallerEvent != null) {
            CloseInstallerEvent(this, new EventArgs());
         }
      }
      #endregion
   }
}
