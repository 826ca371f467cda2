using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.IO;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Fixes two counter phase signals to be of the same magnitude. After execution of the procedures denominator of the roll calibration equation should be equal to zero.
    /// The gain balancing procedure writes dynamic gain values to the XM-60.
    /// </summary>
    public class GainBalancingProcedure : RootFindingProcedure
    {
        /// <summary>
        /// Gains and servo step written here stay on the device until RestoreOperatingConditions is
        /// called.
        /// </summary>
        IXM60RollProxy m_xm60;
        RollCalibrator m_rollCalibrator;

        /// <summary>
        /// Gets the maximum step servo level.
        /// </summary>
        public int MaxStepServoLevel { get; set; }

        /// <summary>
        /// Gets the minimum step servo level.
        /// </summary>
        public int MinStepServoLevel { get; set; }

        /// <summary>
        /// Gets the deo number of samples.
        /// </summary>
        public int DeoNumberOfSamples { get; set; }

        /// <summary>
        /// Gets the averaging window size.
        /// </summary>
        public int AveragingWindowSize { get; set; }

        /// <summary>
        /// Gets the difference electronic offset.
        /// </summary>
        public double DifferenceElectronicOffset { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="GainBalancingProcedure"/> class.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        /// <param name="rollCalibrator">The roll calibrator.</param>
        public GainBalancingProcedure(IXM60RollProxy proxy, RollCalibrator rollCalibrator)
        {
            Guard.ArgumentNotNull(proxy, "proxy");
            Guard.ArgumentNotNull(rollCalibrator, "rollCalibrator");

            m_xm60 = proxy;
            m_rollCalibrator = rollCalibrator;
        }

        /// <summary>
        /// Initializes the operating values.
        /// </summary>
        /// <param name="token">The token.</param>
        /// <returns></returns>
        public async Task InitializeOperatingValues(CancellationToken token)
        {
            DifferenceElectronicOffsetProcedure deo = new DifferenceElectronicOffsetProcedure(m_xm60, m_rollCalibrator);
            // The offset is measured with Diode1 selected for both diode and modulation, then
            // normal diode selection is restored.
            m_xm60.SetDiodeMode(DiodeSelection.Diode1, ModulationSelection.Diode1, false);
            try
            {
                DifferenceElectronicOffset = await TaskExtensions.ConfigureAwaitWithDefault(deo.PerformDifferenceElectronicOffsetAsync(DeoNumberOfSamples, AveragingWindowSize, token));
            }
            finally
            {
                m_xm60.SetDiodeMode(DiodeSelection.Normal, ModulationSelection.Diode1, false);
            }
            Trace.WriteLine("Base DEO = " + DifferenceElectronicOffset);
            Trace.WriteLine("Gain balancing - initialise operating values");            

            // Half the expected peak-to-peak noise, e.g. ratio 6 and noise 0.2 give a range of
            // 0.6.
            ConvergenceRange = NoisePeakToPeakStandardDeviationRatio*deo.RollNoiseLevel/2;
        }

        /// <summary>
        /// Calculates the value of the function supplied. This is the difference between the maximum and minimum output.
        /// </summary>
        /// <param name="gain">The gain which this gain imbalance will be calculated for.</param>
        /// <param name="token">The token.</param>
        /// <returns>The y value for the x value supplied.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        public override async Task<double> CalculateValue(int gain, CancellationToken token)
        {
            Trace.WriteLine("Gain balancing procedure calculate value");
            
            // Only gain A is varied; gain B stays at whatever the device currently has.
            m_xm60.SetGainA(gain); // Gain A is the specified dynamic gain value
            m_xm60.SetServoStep(MaxStepServoLevel);
                                             
            Trace.WriteLine("Servo step set to max level");
            // Averaged roll at maximum servo step; each fetch restarts the stream so the new gain
            // and step apply.
            var calibratedRollMax = await TaskExtensions.ConfigureAwaitWithDefault(FetchAveragedCalibratedRoll(token));
            m_xm60.SetServoStep(MinStepServoLevel);
            Trace.WriteLine("Servo step set to min level");
            var calibratedRollMin = await TaskExtensions.ConfigureAwaitWithDefault(FetchAveragedCalibratedRoll(token));
            
            // Zero when the gains are balanced, because roll then stays the same across servo
            // steps; this is the value the root search drives to zero.
            return calibratedRollMax - calibratedRollMin;
        }

        /// <summary>
        /// Finds the value of x for which the calculated output yields a value to satisfy the desired convergence range for the specified sampling period.
        /// </summary>
        /// <returns>
        /// The value x where f(x) is within the convergence range for the sampling period.
        /// </returns>
        public override async Task<int> FindRoot(CancellationToken token)
        {
            try
            {
                // Coarse gain steps that cannot reach the convergence range are tolerated; the
                // best gain found so far is returned.
                await TaskExtensions.ConfigureAwaitWithDefault(base.FindRoot(token));
            }
            catch (ControlGranularityTooLowException)
            {
                Trace.WriteLine("ControlGranularityTooLow using best estimate");
                // Simply do nothing
            }
            return InputToFunction;
        }

        private async Task<double> FetchAveragedCalibratedRoll(CancellationToken token)
        {
            await TaskExtensions.ConfigureAwaitWithDefault(m_xm60.RestartStream(token));
            RollSample[] packets = await TaskExtensions.ConfigureAwaitWithDefault(m_xm60.ReadReceiverStreamAsync(AveragingWindowSize, token));
            // A read completes with exactly the requested count, so a shorter array is not
            // expected here.
            if (packets.Length < AveragingWindowSize)
            {
                throw new RollTuningException("Unable to read required number of packets from stream");
            }            

            double averageCalibratedRoll = 0;
            foreach (RollSample receiverPacket in packets)
            {
                averageCalibratedRoll += m_rollCalibrator.CalculateCalibratedRoll(receiverPacket);
            }
            // Divides by the window size, which the check above makes no larger than the number of
            // summed samples.
            return averageCalibratedRoll / AveragingWindowSize;
        }

    }
}
