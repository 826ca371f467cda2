/*
 * The device operations that roll tuning needs: receiver stream reads and restarts, gain, servo
 * and diode settings, and a settable OperatingConditions with RestoreOperatingConditions to put
 * them back. The settable IsPerformingTuning flag lets callers mark when tuning is in progress.
 */
using System.Threading;
using System.Threading.Tasks;
namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    public interface IXM60RollProxy
    {
        OperatingConditions OperatingConditions { get; set; }

        void RestoreOperatingConditions();

        Task<RollSample[]> ReadReceiverStreamAsync(int count, CancellationToken token);

        XM60Gains ReadReceiverGains();

        Task RestartStream(CancellationToken token);

        void SetGainA(int gain);

        void SetGainB(int gain);

        void SetServoLevel(int servoLevel);

        void SetServoStep(int servoStep);

        void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse);

        void NotifyDetached();

        bool IsPerformingTuning { get; set; }
    }
}
