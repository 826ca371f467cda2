using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen
{
    /// <summary>
    /// A system made of several devices (laser, weather station) that each give their device information.
    /// </summary>
    public interface IMultiDeviceInfoProvider
    {
        IList<IDeviceInfoProvider> Devices { get; }
    }
}
