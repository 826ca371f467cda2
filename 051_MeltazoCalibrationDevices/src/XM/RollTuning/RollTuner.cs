/*
 * Tunes a roll device in two stages that share one proxy and one RollCalibrator: gain balancing
 * searches for a gain, then zero point nulling searches for a servo step level.
 * InitializeTuningAsync must run first. It marks the proxy as tuning and lets each procedure set
 * up its operating values, copying gain balancing's offset into the shared calibrator before zero
 * point nulling starts. PerformTuningAsync then finds the gain root and passes it to both the
 * device's OperatingConditions and zero point nulling. It then finds the servo step root, writes
 * it back and restarts the stream. The tuning flag stays set until PerformTuningAsync ends,
 * whether it succeeds or throws.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Performs roll tuning to assist with defining the operating point of the XL-80 laser.
    /// </summary>
    public class RollTuner : IRollTune
    {
        /// <summary>
        /// Device proxy shared with both procedures; its OperatingConditions receive the tuned
        /// values.
        /// </summary>
        private IXM60RollProxy m_xm60;

        /// <summary>
        /// Calibrator shared with both procedures, so the offset written to it during
        /// initialization is visible to zero point nulling.
        /// </summary>
        private RollCalibrator m_rollCalibrator;

        /// <summary>
        /// Root finder over gain, bounded by MinGain and MaxGain.
        /// </summary>
        private GainBalancingProcedure m_gainBalancing;

        /// <summary>
        /// Root finder over servo step level, bounded by the step servo levels.
        /// </summary>
        private ZeroPointNullingProcedure m_zeroPointNulling;

        /// <summary>
        /// Same value that is handed to both procedures.
        /// </summary>
        public int DeoNumberOfSamples { get; private set; }

        /// <summary>
        /// Gets result of gain balancing.
        /// </summary>
        public int GainBalancingResult { get; private set; }

        /// <summary>
        /// Gets result of zero point nulling.
        /// </summary>
        public int ZeroPointNullingResult { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="RollTuner"/> class.
        /// </summary>
        /// <param name="proxy">The <see cref="IXM60RollProxy"/> object to communicate with the XM-60 laser.</param>
        /// <param name="parameters">The <see cref="RollTuningParameters"/> object that contains the roll tuning parameters.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        public RollTuner(IXM60RollProxy proxy, RollCalibrator rollCalibrator, RollTuningParameters parameters)
        {
            // Rejects null arguments before any procedure is built from them.
            Guard.ArgumentNotNull(proxy, nameof(proxy));
            Guard.ArgumentNotNull(rollCalibrator, nameof(rollCalibrator));
            Guard.ArgumentNotNull(parameters, nameof(parameters));

            m_xm60 = proxy;
            m_rollCalibrator = rollCalibrator;

            // Gain balancing searches gain between MinGain and MaxGain, starting at their
            // midpoint. Example: MinGain 100 and MaxGain 900 start it at 500.
            m_gainBalancing = new GainBalancingProcedure(m_xm60, m_rollCalibrator)
            {
                MaxStepServoLevel = parameters.MaxStepServoLevel,
                MinStepServoLevel = parameters.MinStepServoLevel,
                DeoNumberOfSamples = parameters.DeoNumberOfSamples,
                AveragingWindowSize = parameters.GainBalancingAveragingWindowSize,
                NoisePeakToPeakStandardDeviationRatio = parameters.NoisePeakToPeakStandardDeviationRatio,
                MaximumIterations = parameters.GainBalancingMaxIterations,
                MinBoundary = parameters.MinGain,
                MaxBoundary = parameters.MaxGain,
                InputToFunction = (int)((parameters.MaxGain + parameters.MinGain) / 2.0),
            };

            // Servo step search starts at 0. Its NominalGainA is later overwritten with the gain
            // balancing result.
            m_zeroPointNulling = new ZeroPointNullingProcedure(m_xm60, m_rollCalibrator)
            {
                NominalGainA = parameters.NominalGainA,
                NominalGainB = parameters.NominalGainB,
                MinGain = parameters.MinGain,
                DeoNumberOfSamples = parameters.DeoNumberOfSamples,
                MaximumSaturation = parameters.MaximumSaturation,
                MinimumSaturation = parameters.MinimumSaturation,
                AveragingWindowSize = parameters.ZeroPointAveragingWindowSize,
                NoisePeakToPeakStandardDeviationRatio = parameters.NoisePeakToPeakStandardDeviationRatio,
                MaximumIterations = parameters.ZeroPointNullMaxIterations,
                MinBoundary = parameters.MinStepServoLevel,
                MaxBoundary = parameters.MaxStepServoLevel,
                InputToFunction = 0,
            };

            DeoNumberOfSamples = parameters.DeoNumberOfSamples;
        }

        /// <summary>
        /// Must complete before PerformTuningAsync, because it sets each procedure's operating
        /// values and the calibrator offset.
        /// </summary>
        public Task InitializeTuningAsync(CancellationToken token)
        {
            // Stays true until PerformTuningAsync's finally block clears it.
            m_xm60.IsPerformingTuning = true;
            Trace.WriteLine("INITIALIZE TUNING");
            return UpdateOperationValues(token);
        }

        public async Task PerformTuningAsync(CancellationToken token)
        {
            Trace.WriteLine("APPLY TUNING");

            try
            {
                // Resets the device to its stored OperatingConditions, so gain balancing starts
                // from a known state.
                m_xm60.RestoreOperatingConditions();

                Trace.WriteLine("Performing gain balancing now.");

                int gainBalanceResult = await m_gainBalancing.FindRoot(token).ConfigureAwaitWithDefault();
                GainBalancingResult = gainBalanceResult;

                // Stores the gain both on the device and in zero point nulling, so the next search
                // measures with the balanced gain A.
                m_xm60.OperatingConditions.GainA = GainBalancingResult;
                m_zeroPointNulling.NominalGainA = GainBalancingResult;

                // Reapplies OperatingConditions so the new GainA takes effect before the servo
                // step search.
                m_xm60.RestoreOperatingConditions();

                Trace.WriteLine("Gain balancing completed.\nPerforming zero point nulling now.");

                int servoStepLevel = await m_zeroPointNulling.FindRoot(token).ConfigureAwaitWithDefault();
                ZeroPointNullingResult = servoStepLevel;

                m_xm60.OperatingConditions.ServoStep = ZeroPointNullingResult;

                // Applies the new ServoStep; the stream is then restarted so later readings
                // reflect the tuned settings.
                m_xm60.RestoreOperatingConditions();
                await m_xm60.RestartStream(token).ConfigureAwaitWithDefault();
            }
            catch (Exception e)
            {
                Trace.WriteLine(e.Message);

                // Restoring is best effort: a second failure here is swallowed so that the
                // original exception is the one rethrown.
                try
                {
                    m_xm60.RestoreOperatingConditions();
                }
                catch
                {
                    // no-op
                }

                // A bare throw keeps the original stack trace.
                throw;
            }
            finally
            {
                m_xm60.IsPerformingTuning = false;
            }
        }

        /// <summary>
        /// Order matters: gain balancing initializes first, so its DifferenceElectronicOffset is on
        /// the shared calibrator before zero point nulling initializes with that same calibrator.
        /// </summary>
        private async Task UpdateOperationValues(CancellationToken token)
        {
            m_xm60.RestoreOperatingConditions();

            await m_gainBalancing.InitializeOperatingValues(token).ConfigureAwaitWithDefault();

            m_rollCalibrator.DifferenceElectronicOffset = m_gainBalancing.DifferenceElectronicOffset;

            await m_zeroPointNulling.InitializeOperatingValues(token).ConfigureAwaitWithDefault();
        }
    }
}
