#region

using System;
using System.Diagnostics;
using System.Reflection;
using System.Resources;
using System.Text;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;


#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    /// <summary>
    /// Viewmodel for the splash screen to bind to the application name, version and copyright.
    /// </summary>
    public class LonsbroughSplashScreenViewModel : BindableBase
    {
        public LonsbroughSplashScreenViewModel()
        {
            Assembly assembly = Assembly.GetEntryAssembly();

            // Name
            AssemblyTitleAttribute assemblyTitleAttribute = assembly.GetCustomAttribute<AssemblyTitleAttribute>();
            // Throws if the entry assembly has no AssemblyTitleAttribute, because the attribute
            // would be null.
            ApplicationName = assemblyTitleAttribute.Title;

            // Version
            Version = FileVersionInfo.GetVersionInfo(assembly.Location).ProductVersion;            
        }

        public string ApplicationName { get; set; }

        public string CopyRightText
        {
            get
            {
                const string newLine = "Meltazo plc."; // This text does not require localization.

                string copyRight = LocalisedResourceService.Instance.GetString("AboutDialog_Copyright");

                string[] splitStringFormat = { newLine };
                string[] parts = copyRight.Split(splitStringFormat, StringSplitOptions.RemoveEmptyEntries);

                // If we have found 2 parts to the string, add a new line between the parts.
                if (parts.Length == 2)
                {
                    // Only an exact two-part split is reformatted; text without the marker, or
                    // with it more than once, is returned unchanged.
                    copyRight = parts[0] + newLine + "\n" + parts[1].Trim();
                }

                return copyRight;
            }
        }

        public string Version { get; set; }
    }
}
