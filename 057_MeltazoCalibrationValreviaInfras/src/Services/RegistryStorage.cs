using System;
using System.Data;
using System.Globalization;
using Microsoft.Win32;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Registry Storage.
    /// </summary>
    public class RegistryStorage : IRegistryStorage
    {
        #region Public Properties
        /// <summary>
        /// current user pc Software Version Check Date
        /// </summary>
        public DateTime SoftwareVersionCheckDate
        {
            get { return this.GetSoftwareVersionCheckDateFromCurrentUser(); }
            set { this.SetSoftwareVersionCheckDateFromCurrentUser(value); }
        }

        /// <summary>
        /// current user pc No Check For Version
        /// </summary>
        public string NoCheckForVersion
        {
            get { return this.GetNoCheckForVersionFromCurrentUser(); }
            set { this.SetNoCheckForVersionFromCurrentUser(value); }
        }
        #endregion Public Properties

        #region Others
        /// <summary>
        /// Gets the get software version checkDate from current user.
        /// </summary>
        /// <returns>DateTime value</returns>
        private DateTime GetSoftwareVersionCheckDateFromCurrentUser()
        {
            DateTime softwareVersionCheckDate;
            // Each read opens a fresh chain; when the product key is missing, the result falls
            // back to today.
            if (Registry.CurrentUser.OpenSubKey(@"Software\Meltazo plc\Meltazo CARTO") != null)
            {
                if (Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey("Meltazo CARTO").GetValue("SoftwareVersionCheckDate") != null)
                {
                    softwareVersionCheckDate = DateTime.Today;
                    // A value that cannot be parsed leaves the TryParse result as
                    // DateTime.MinValue, not today, and that is what gets returned.
                    if (DateTime.TryParse(Convert.ToString(Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey("Meltazo CARTO").GetValue("SoftwareVersionCheckDate"), CultureInfo.CurrentCulture), out softwareVersionCheckDate) == true)
                    {
                        softwareVersionCheckDate = Convert.ToDateTime(Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey("Meltazo CARTO").GetValue("SoftwareVersionCheckDate"), CultureInfo.CurrentCulture);
                    }

                    return softwareVersionCheckDate;
                }

                return DateTime.Today;
            }

            return DateTime.Today;
        }

        /// <summary>
        /// Sets the get software version checkDate from current user.
        /// </summary>
        /// <param name="value">DateTime value</param>
        private void SetSoftwareVersionCheckDateFromCurrentUser(DateTime value)
        {
            Convert.ToString(value);
            // The "Meltazo CARTO" key is created when it does not exist yet. The value is stored
            // as a string using the current culture's DateTime formatting.
            Registry.CurrentUser.CreateSubKey(@"Software\Meltazo plc\Meltazo CARTO").SetValue("SoftwareVersionCheckDate", value);
        }

        /// <summary>
        /// Gets the get no Check for version from current user.
        /// </summary>
        /// <returns>string value</returns>
        private string GetNoCheckForVersionFromCurrentUser()
        {
            if (Registry.CurrentUser.OpenSubKey(@"Software\Meltazo plc\Meltazo CARTO") != null)
            {
                if (Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey("Meltazo CARTO").GetValue("NoCheckForVersion") != null)
                {
                    return Convert.ToString(Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey("Meltazo CARTO").GetValue("NoCheckForVersion"), CultureInfo.CurrentCulture);
                }

                // When the key exists but holds no value, the default "CheckForAllVersions" is
                // written back so later reads find it.
                this.SetNoCheckForVersionFromCurrentUser("CheckForAllVersions");
                return "CheckForAllVersions";
            }

            // An empty string means the product key does not exist.
            return string.Empty;
        }

        /// <summary>
        /// Sets the get no check for version from current user.
        /// </summary>
        /// <param name="value">string value</param>
        private void SetNoCheckForVersionFromCurrentUser(string value)
        {
            if (Registry.CurrentUser.OpenSubKey(@"Software\Meltazo plc\Meltazo CARTO") != null)
            {
                Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Meltazo plc").OpenSubKey("Meltazo CARTO", true).SetValue("NoCheckForVersion", value);
            }
        }
        #endregion Others
    }
}
