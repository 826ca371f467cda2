/*
 * Two tuning steps, each async and cancellable, plus two integer results exposed as read-only
 * properties.
 */
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    public interface IRollTune
    {
        Task InitializeTuningAsync(CancellationToken token);

        Task PerformTuningAsync(CancellationToken token);

        int GainBalancingResult { get; }

        int ZeroPointNullingResult { get; }
    }
}
