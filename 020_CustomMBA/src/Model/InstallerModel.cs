/*
 * Plain data holder for installer state: the bootstrapper launch action plus product name,
 * description, version, culture and install folders.
 */
using System;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace CustomMBA.Model
{
    public class InstallerModel
    {
        /// <summary>
        /// The progress view model reads this, and only Install marks it as installing.
        /// </summary>
        public LaunchAction Action { get; set; }
        
        public string ProductName { get; set; }

        public string ProductDescription
        {
            get;
            set;
        }
        
        public string ProductVersion { get; set; }

        public Int32 Culture { get; set; }

        public String InstallFolders { get; set; }
    }
}
