using System;
using System.Diagnostics;
using System.Globalization;
using Microsoft.Win32;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Interface with Lonsborough.
    /// </summary>
    public class LonsbroughService : ILonsbroughService
    {
        /// <summary>
        /// The Explore registry key path for 64 bit.
        /// </summary>
        private const string Explore64BitRegistryKey = @"SOFTWARE\Meltazo plc\CARTO\Explore";
        
        /// <summary>
        /// The Explore registry key path for 32 bit.
        /// </summary>
        private const string Explore32BitRegistryKey = @"SOFTWARE\Wow6432Node\Meltazo plc\CARTO\Explore";
        
        /// <summary>
        /// The explore app location.
        /// </summary>
        private string m_appLocation = string.Empty;
        
        /// <summary>
        /// The explore app name.
        /// </summary>
        private string m_appName = string.Empty;

        /// <summary>
        /// Initializes a new instance of the <see cref="LonsbroughService"/> class.
        /// </summary>
        public LonsbroughService()
        {
            // Starts as true, and is cleared if the key or either value is missing.
            IsInstalled = true;

            // Get the location of the Explore Application from the registry
            // First search in  64 bit, then in 32 bit
            RegistryKey registryKey = Registry.LocalMachine.OpenSubKey(Explore64BitRegistryKey);

            if (registryKey == null)
            {
                // This checks the WOW6432Node path. Which registry view OpenSubKey uses depends on
                // the bitness of the process.
                registryKey = Registry.LocalMachine.OpenSubKey(Explore32BitRegistryKey);

                if (registryKey == null)
                {
                    IsInstalled = false;
                }
            }

            if (IsInstalled)
            {
                m_appLocation = (string)registryKey.GetValue("InstallLocation");
                m_appName = (string)registryKey.GetValue("ApplicationName");

                // Both values are required to build the executable path, so a partial registration
                // counts as not installed.
                if (string.IsNullOrEmpty(m_appName) || string.IsNullOrEmpty(m_appLocation))
                {
                    IsInstalled = false;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the Lonsborough service is Installed.
        /// </summary>
        public bool IsInstalled { get; private set; }

        /// <summary>
        /// Opens the given document in the Lonsborough service.
        /// </summary>
        /// <param name="document">The document to open</param>
        public void OpenTestDocument(TestDocument document)
        {
            if (!IsInstalled)
            {
                throw new InvalidOperationException("Explore is not installed");
            }

            if (document == null)
            {
                throw new ArgumentException("OpenTestDocument", "document");
            }

            // Disposing the Process object only releases this handle. The started application
            // keeps running.
            using (var process = new Process())
            {
                process.StartInfo.FileName = m_appLocation + @"\" + m_appName;
                process.StartInfo.WorkingDirectory = m_appLocation;
                // The document Id is the only argument passed, and it is formatted with the
                // invariant culture.
                process.StartInfo.Arguments = string.Format(CultureInfo.InvariantCulture, "-openfromdb {0}", document.Id);
                process.Start();
            }
        }
    }
}
