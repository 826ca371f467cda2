/*
 * Runs roll self-tuning using values from the application settings. The constructor creates one
 * RollCalibrator, seeded from settings with a zero offset; it is shared with every tuner and keeps
 * any offset written during tuning. Each PerformTuningAsync builds fresh RollTuningParameters and
 * a new RollTuner for the given device, waits for its initialization and then runs the tuning.
 * RestoreDefaultRollTuningParameters only asks the device to restore its operating conditions.
 */
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Devices.Properties;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Holds the latest tuner between its initialization and its tuning run.
    /// </summary>
    public class SelfTuning : IPerformSelfTuning
    {
        private RollTuner m_tuner;

        public SelfTuning()
        {
            this.RollCalibrator = new RollCalibrator();
            // Starts at zero. Tuner initialization later overwrites it with the gain balancing
            // result.
            this.RollCalibrator.DifferenceElectronicOffset = 0.0;
            this.RollCalibrator.RollScale = Settings.Default.RollScale;
            this.RollCalibrator.SumGradient = Settings.Default.SumGradient;
            this.RollCalibrator.SumOffset = Settings.Default.SumOffset;
        }

        /// <summary>
        /// Exposed so callers can read the calibration left on it after tuning.
        /// </summary>
        public RollCalibrator RollCalibrator { get; private set; }

        /// <summary>
        /// Performs roll tuning procedures asynchronously.
        /// </summary>
        /// <param name="device">The <see cref="IXM60RollProxy"/> device to perform roll tuning on.</param>
        /// <param name="token">Used to cancel the operation.</param>
        public async Task PerformTuningAsync(IXM60RollProxy device, CancellationToken token)
        {
            // Checked here because the tuner is created only inside Initialize.
            Guard.ArgumentNotNull(device, nameof(device));

            // Initialization must finish first; each call replaces m_tuner with a new instance.
            await this.Initialize(device, token);
            await m_tuner.PerformTuningAsync(token);
        }

        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "token")]
        private Task Initialize(IXM60RollProxy device, CancellationToken token)
        {
            // Construct a new RollTuningParameters from settings
            var parameters = new RollTuningParameters()
            {
                MaxStepServoLevel = Settings.Default.MaxStepServoLevel,

                MinStepServoLevel = Settings.Default.MinStepServoLevel,

                DeoNumberOfSamples = Settings.Default.DEONumberOfSamples,

                GainBalancingAveragingWindowSize = Settings.Default.GainBalancingNumberOfAveragingSamples,

                ZeroPointAveragingWindowSize = Settings.Default.ZeroPointNullNumberOfAveragingSamples,

                MaximumSaturation = Settings.Default.UpperDifferenceSaturation,

                MinimumSaturation = Settings.Default.LowerDifferenceSaturation,

                NominalGainA = Settings.Default.DefaultGainA,

                NominalGainB = Settings.Default.DefaultGainB,

                MinGain = Settings.Default.MinGain1,

                MaxGain = Settings.Default.MaxGain1,

                NoisePeakToPeakStandardDeviationRatio = Settings.Default.NoisePkPktoSTDRatio,

                ZeroPointNullMaxIterations = Settings.Default.ZeroPointNullMaxNumberOfIterations,

                GainBalancingMaxIterations = Settings.Default.GainBalancingProcedureMaxIterations
            };

            // Passes the shared calibrator, so the tuner's results land on this instance's
            // RollCalibrator.
            m_tuner = new RollTuner(device, this.RollCalibrator, parameters);
            // The token is passed on to the tuner's initialization.
            return m_tuner.InitializeTuningAsync(token);
        }

        /// <summary>
        /// Restores the device's operating conditions to that of the static default values.
        /// </summary>
        /// <param name="device">The <see cref="IXM60RollProxy"/> device to perform roll tuning on.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void RestoreDefaultRollTuningParameters(IXM60RollProxy device)
        {
            Guard.ArgumentNotNull(device, nameof(device));
            // Does not use the tuner; it acts on the device directly.
            device.RestoreOperatingConditions();
        }
    }
}
