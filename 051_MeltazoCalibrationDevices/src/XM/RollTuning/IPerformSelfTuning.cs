/*
 * Runs roll tuning on an IXM60RollProxy under a cancellation token, or restores the default roll
 * tuning parameters on that proxy.
 */
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    public interface IPerformSelfTuning
    {
        RollCalibrator RollCalibrator { get; }

        Task PerformTuningAsync(IXM60RollProxy device, CancellationToken token);

        void RestoreDefaultRollTuningParameters(IXM60RollProxy device);
    }
}
