/*
 * Takes version data in and returns a bool, handing back update details through an out parameter.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    public interface ICheckForSoftwareUpdatesService
    {
        bool GetCurrentSoftwareVersion(FileVersionInfoData input, out FileVersionInfoData updateDetails);
    }
}
