namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using Models;
    using UnitService.Interface;

    /// <summary>
    /// Represents a target and a measurement that has been made at that target.
    /// </summary>
    public class TargetMeasurement
    {
        /// <summary>
        /// Gets or sets the measurement.
        /// </summary>
        /// <value>The measurement.</value>
        public Measurement Value { get; set; }

        /// <summary>
        /// Gets or sets the index of the run this measurement is in.
        /// </summary>
        /// <value>The index of the run.</value>
        public int RunIndex { get; set; }

        /// <summary>
        /// Gets or sets the index of the target being measured.
        /// </summary>
        /// <value>The index of the target.</value>
        public int TargetIndex { get; set; }

        /// <summary>
        /// Gets or sets the direction of approach in which the run is executed.
        /// </summary>
        /// <value>The approach direction.</value>
        public ApproachDirectionKind ApproachDirection { get; set; }
    }
}
