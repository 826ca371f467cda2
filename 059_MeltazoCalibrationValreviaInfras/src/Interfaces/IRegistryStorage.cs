/*
 * Exposes a read-write software version check date and a NoCheckForVersion string.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    public interface IRegistryStorage
    {
        DateTime SoftwareVersionCheckDate { get; set; }
        string NoCheckForVersion { get; set; }
    }
}
