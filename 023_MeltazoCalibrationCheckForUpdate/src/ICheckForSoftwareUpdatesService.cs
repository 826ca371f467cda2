/*
 * Contract for looking up whether a newer version exists for a given product, client and installed
 * version.
 */
using System;
using System.Threading.Tasks;

namespace Meltazo.Calibration.CheckForUpdatesService
{
    public interface ICheckForSoftwareUpdatesService
    {
        Task<SoftwareUpdateInfo> GetLatestSoftwareVersionInfo(string productId, string clientId, Version currentVersion);
    }
}
