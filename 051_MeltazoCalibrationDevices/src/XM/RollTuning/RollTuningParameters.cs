using System;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Type for holding parameters for tuning.
    /// </summary>
    public class RollTuningParameters
    {
        /// <summary>
        /// Gets or sets the maximum step servo level to tune to.
        /// </summary>
        public int MaxStepServoLevel { get; set; }

        /// <summary>
        /// Gets or sets the minimum step servo level.
        /// </summary>
        public int MinStepServoLevel { get; set; }

        /// <summary>
        /// Gets or sets the deo number of samples.
        /// </summary>
        public int DeoNumberOfSamples { get; set; }

        /// <summary>
        /// Size of the gain balancing averaging window.
        /// </summary>
        public int GainBalancingAveragingWindowSize { get; set; }

        /// <summary>
        /// Size of the zero point averaging window.
        /// </summary>
        public int ZeroPointAveragingWindowSize { get; set; }

        /// <summary>
        /// Gets or sets the maximum saturation.
        /// </summary>
        public int MaximumSaturation { get; set; }

        /// <summary>
        /// Gets or sets the minimum saturation.
        /// </summary>
        public int MinimumSaturation { get; set; }

        /// <summary>
        /// Gets or sets the nominal gain A.
        /// </summary>
        public int NominalGainA { get; set; }

        /// <summary>
        /// Gets or sets the nominal gain B.
        /// </summary>
        public int NominalGainB { get; set; }

        /// <summary>
        /// Gets or sets the minimum gain.
        /// </summary>
        public int MinGain { get; set; }

        /// <summary>
        /// Gets or sets the maximum gain.
        /// </summary>
        public int MaxGain { get; set; }

        /// <summary>
        /// Gets or sets the noise peak to peak standard deviation ratio.
        /// </summary>
        public double NoisePeakToPeakStandardDeviationRatio { get; set; }

        /// <summary>
        /// Gets or sets the zero point null maximum iterations.
        /// </summary>
        public int ZeroPointNullMaxIterations { get; set; }

        /// <summary>
        /// Gets or sets the gain balancing maximum iterations.
        /// </summary>
        public int GainBalancingMaxIterations { get; set; }
    }
}
