using System;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Performs Zero Point Nulling to adjust servo step level and gain B.
    /// </summary>
    public class ZeroPointNullingProcedure : RootFindingProcedure
    {
        private IXM60RollProxy m_xm60;

        private RollCalibrator m_rollCalibrator;

        private double m_deoSettingOne;
        private double m_deoSettingTwo;

        /// <summary>
        /// Gets or sets the nominal gain of diode one.
        /// </summary>
        public int NominalGainA { get; set; }

        /// <summary>
        /// Gets or sets the nominal gain of diode 2.
        /// </summary>
        public int NominalGainB { get; set; }

        /// <summary>
        /// Gets or sets the minimum gain of the laser.
        /// </summary>
        public int MinGain { get; set; }

        /// <summary>
        /// Gets or sets the number of measurements taken during DEO.
        /// </summary>
        public int DeoNumberOfSamples { get; set; }

        /// <summary>
        /// Gets or sets the roll difference reading above which is considered saturated.
        /// </summary>
        public int MaximumSaturation { get; set; }

        /// <summary>
        /// Gets or sets the roll difference reading below which is considered saturated.
        /// </summary>
        public int MinimumSaturation { get; set; }

        /// <summary>
        /// Gets or sets the size of the averaging window.
        /// </summary>
        public int AveragingWindowSize { get; set; }

        /// <summary>
        /// Initializes new a instance of the <see cref="ZeroPointNullingProcedure"/>
        /// </summary>
        /// <param name="proxy">IXM60RollProxy used to communicate with the laser.</param>
        /// <param name="rollCalibrator">RollCalibrator used to determing calibrated roll.</param>
        public ZeroPointNullingProcedure(IXM60RollProxy proxy, RollCalibrator rollCalibrator)
        {
            Guard.ArgumentNotNull(proxy, nameof(proxy));
            Guard.ArgumentNotNull(rollCalibrator, nameof(rollCalibrator));

            m_xm60 = proxy;
            m_rollCalibrator = rollCalibrator;
        }

        /// <summary>
        /// Initializes the operating values of the XL-80 and performs any required logic for zero
        /// point nulling procedure.
        /// </summary>
        /// <returns>Tells when the method has finished executing asynchronously.</returns>
        public async Task InitializeOperatingValues(CancellationToken token)
        {
            try
            {
                Trace.WriteLine("Zero point nulling - initialize operating values");

                // Each offset is measured with one diode at nominal gain and the other at MinGain,
                // matching the two gain settings used later in CalculateValue.
                m_xm60.SetDiodeMode(DiodeSelection.Diode1, ModulationSelection.Diode1, false);
                m_xm60.SetGainA(NominalGainA);
                m_xm60.SetGainB(MinGain);

                DifferenceElectronicOffsetProcedure deoProcedure = new DifferenceElectronicOffsetProcedure(m_xm60, m_rollCalibrator);

                m_deoSettingOne = await deoProcedure.PerformDifferenceElectronicOffsetAsync(DeoNumberOfSamples, AveragingWindowSize, token).ConfigureAwaitWithDefault();
                double settingOneNoise = deoProcedure.RollNoiseLevel;

                m_xm60.SetGainA(MinGain);
                m_xm60.SetGainB(NominalGainB);

                m_deoSettingTwo = await deoProcedure.PerformDifferenceElectronicOffsetAsync(DeoNumberOfSamples, AveragingWindowSize, token).ConfigureAwaitWithDefault();
                double settingTwoNoise = deoProcedure.RollNoiseLevel;

                // The two noise levels combine as a root sum of squares. Example: 3 and 4 give 5.
                double rollNoiseLevel = Math.Sqrt(Math.Pow(settingOneNoise, 2) + Math.Pow(settingTwoNoise, 2));

                // Half the expected peak-to-peak noise of the difference. Example: ratio 6 and
                // noise 5 give a range of 15.
                ConvergenceRange = (NoisePeakToPeakStandardDeviationRatio * rollNoiseLevel / 2);
                Trace.WriteLine("Zero point nulling DEOs\nDEO1 = " + m_deoSettingOne + "\nDEO2 = " + m_deoSettingTwo);

                m_xm60.SetDiodeMode(DiodeSelection.Normal, ModulationSelection.Diode1, false);
            }
            finally
            {
                // Runs even after a failure, so the device never stays in the temporary diode mode
                // or gains.
                m_xm60.RestoreOperatingConditions();
            }
        }

        /// <summary>
        /// Calculates the difference of the calibrated roll of diode one and two to determine the error.
        /// </summary>
        /// <param name="stepLevel">The current step level being used to calculate the error for.</param>
        /// <returns>A System.Double value that represents the difference in the calibrated roll.</returns>
        [SuppressMessage("Microsoft.Naming", "CA1725:ParameterNamesShouldMatchBaseDeclaration", MessageId = "0#")]
        public override async Task<double> CalculateValue(int stepLevel, CancellationToken token)
        {
            m_xm60.SetDiodeMode(DiodeSelection.Normal, ModulationSelection.Diode1, false);
            // The step is set before either reading, so both diode settings are measured at the
            // same servo step.
            m_xm60.SetServoStep(stepLevel);

            m_xm60.SetGainA(NominalGainA);
            m_xm60.SetGainB(MinGain);

            RollSample[] samples = await ReadReceiverStream(token).ConfigureAwaitWithDefault();

            double calibratedRollOne = CalculateCalibratedRollAverage(samples, m_deoSettingOne);
            double averageRollDifferenceOne = CalculateAverageRollDifference(samples);

            m_xm60.SetGainA(MinGain);
            m_xm60.SetGainB(NominalGainB);

            samples = await ReadReceiverStream(token).ConfigureAwaitWithDefault();

            double calibratedRollTwo = CalculateCalibratedRollAverage(samples, m_deoSettingTwo);
            double averageRollDifferenceTwo = CalculateAverageRollDifference(samples);

            // Saturated only when both readings are past the same limit; one saturated reading
            // alone does not throw.
            if (IsRollSaturated(averageRollDifferenceOne, averageRollDifferenceTwo))
            {
                throw new RollTuningException("Roll is saturated");
            }

            // Zero when both diode settings give equal calibrated roll, and that point is the root
            // being searched for.
            return calibratedRollOne - calibratedRollTwo;
        }

        /// <summary>
        /// When the bracket narrows to adjacent steps, the closer bound is returned instead of
        /// failing the tuning. Other exceptions still propagate.
        /// </summary>
        public async override Task<int> FindRoot(CancellationToken token)
        {
            try
            {
                return await base.FindRoot(token).ConfigureAwaitWithDefault();
            }
            catch (ControlGranularityTooLowException)
            {
                // zpn's best estimate for finding root should be used.
                Trace.WriteLine("ControlGranularityTooLow using best estimate");
            }

            return InputToFunction;
        }

        private double CalculateAverageRollDifference(RollSample[] packets)
        {
            double averageRollDifference = 0.0;
            foreach (RollSample sample in packets)
            {
                averageRollDifference += sample.RollDifference;
            }

            // Divides by AveragingWindowSize rather than the number of packets, so extra packets
            // inflate the average.
            return averageRollDifference / AveragingWindowSize;
        }

        private double CalculateCalibratedRollAverage(RollSample[] packets, double differenceElectronicOffset)
        {
            double calibratedRollSum = 0.0;

            foreach (RollSample sample in packets)
            {
                calibratedRollSum += m_rollCalibrator.CalculateCalibratedRoll(sample, differenceElectronicOffset);
            }

            Trace.WriteLine("Average calibrated roll = " + (calibratedRollSum / AveragingWindowSize));
            return calibratedRollSum / AveragingWindowSize;
        }

        private bool IsRollSaturated(double rollDifferenceOne, double rollDifferenceTwo)
        {
            bool isMinimumSaturated = (rollDifferenceOne <= MinimumSaturation && rollDifferenceTwo <= MinimumSaturation);
            bool isMaximumSaturated = (rollDifferenceOne >= MaximumSaturation && rollDifferenceTwo >= MaximumSaturation);

            return isMinimumSaturated || isMaximumSaturated;
        }

        private async Task<RollSample[]> ReadReceiverStream(CancellationToken token)
        {
            // Restarting first ensures the samples reflect the gains and step just set.
            await m_xm60.RestartStream(token).ConfigureAwaitWithDefault();
            RollSample[] samples = await m_xm60.ReadReceiverStreamAsync(AveragingWindowSize, token).ConfigureAwaitWithDefault();
            if (samples.Length < AveragingWindowSize)
            {
                throw new RollTuningException("Unable to read required number of packets from stream");
            }

            return samples;
        }
    }
}
