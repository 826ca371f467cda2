/*
 * Turns the shell's version query into one synchronous call to the update service client and
 * copies the answer back into the shell's own data type. The product version text is parsed into a
 * Version, the call is made with the product name and machine name, and the reply's fields fill
 * the out parameter.
 */
using System;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Services
{
    /// <summary>
    /// The shell's software update check (registered in the program's .config): hands the product
    /// name and version on to the update web service client of Meltazo.Calibration.CheckForUpdatesService.
    /// </summary>
    public class SoftwareUpdatesService : ICheckForSoftwareUpdatesService
    {
        private readonly CheckForUpdatesService.CheckForSoftwareUpdatesService m_service = new CheckForUpdatesService.CheckForSoftwareUpdatesService();

        public bool GetCurrentSoftwareVersion(FileVersionInfoData input, out FileVersionInfoData updateDetails)
        {
            Version currentVersion;
            // A version string that TryParse rejects, such as an empty or null one, is sent as
            // 0.0.
            if (!Version.TryParse(input.ProductVersion, out currentVersion))
            {
                currentVersion = new Version(0, 0);
            }

            // GetAwaiter().GetResult() blocks the calling thread until the reply arrives and
            // rethrows the task's own exception rather than an AggregateException.
            var info = m_service.GetLatestSoftwareVersionInfo(input.ProductName, Environment.MachineName, currentVersion).GetAwaiter().GetResult();
            updateDetails = new FileVersionInfoData
            {
                ProductName = info.ProductName,
                ProductVersion = info.ProductVersion,
                Description = info.Description,
                Url = info.Url,
                Highlights = info.Highlights,
                UpdateIsAvailable = info.UpdateIsAvailable
            };
            // The return value repeats updateDetails.UpdateIsAvailable.
            return info.UpdateIsAvailable;
        }
    }
}
