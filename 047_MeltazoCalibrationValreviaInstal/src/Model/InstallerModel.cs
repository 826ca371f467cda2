using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.Model {
   /// <summary>
   /// Model holding data gathered for products prior to installation.
   /// </summary>
   public class InstallerModel {
      #region Construction

      /// <summary>
      /// Initializes a new instance of the InstallerModel class.
      /// </summary>
      public InstallerModel () {
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets or sets installer action.
      /// </summary>
      public LaunchAction Action {
         // ProgressWindowVM reads this value to set IsInstalling. It defaults to the enum's zero
         // value until it is assigned.
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the UI culture id used to set MSI property.
      /// </summary>
      public int Culture {
         // This holds a numeric culture identifier, not a culture name such as "en-GB".
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the calibration installation folder.
      /// </summary>
      public string InstallFolders {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the product description.
      /// </summary>
      public string ProductDescription {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the name of the product used to display on the screen.
      /// </summary>
      public string ProductName {
         get;
         set;
      }

      /// <summary>
      /// Product version.
      /// </summary>
      public string ProductVersion {
         get;
         set;
      }

      #endregion
   }
}
