using System;
using Meltazo.Calibration.Devices.XL;

namespace Meltazo.Calibration.Jalvifen.Models.XL
{
    /// <summary>
    /// Defines an interface for factories which return an ITrigger instance
    /// to suit a specified settings.
    /// </summary>
    public interface IXL80TriggerFactory
    {
        /// <summary>
        /// Creates an ITrigger to capture a laser reading when crossing a specified target.
        /// </summary>
        /// <param name="settings">The trigger settings.</param>
        /// <param name="sampleRate">The sample Rate of the device.</param>
        /// <param name="target">The trigger target.</param>
        /// <param name="progress">The progress reporting mechanism.</param>
        /// <returns>An ITrigger instance.</returns>
        ITrigger Create(TriggerSettings settings, double sampleRate, double target, IProgress<double> progress);
    }
}
