/*
 * Mutable settings bag for a calibration part program, where the constructor fills defaults and
 * every property stays freely settable afterwards with no validation.
 */
namespace Meltazo.Calibration.Tamhini.Model
{
    using System.Collections.Generic;

    public class PartProgramInput
    {
        /// <summary>
        /// Sets defaults such as feedrate 1000, millimetres, the XL80 device and sign detection
        /// moves of 0.15; AxisUnderTest and PartProgramId stay null, while NumberOfRuns, Dwell and
        /// Overrun stay zero.
        /// </summary>
        public PartProgramInput()
        {
            this.MotionType = MotionType.Linear;
            this.FeedrateUnit = FeedrateUnit.UnitsPerMinute;
            this.MovementType = MovementType.Absolute;
            this.TargetPositions = new List<double>();
            this.Feedrate = 1000;
            this.ShowLineNumbers = false;
            this.PartProgramUnit = TargetUnit.Millimetres;
            this.DeviceModel = KnownDevices.XL80;
            SignDetectionMovesAmount = 0.15;
            this.SignDetectionAxes = new List<string> { };
        }

        public double SignDetectionMovesAmount { get; set; }
        public string AxisUnderTest { get; set; }
        public double Dwell { get; set; }
        public int Feedrate { get; set; }
        public FeedrateUnit FeedrateUnit { get; set; }
        public bool IsBidirectional { get; set; }
        public int? LineNumberIncrement { get; set; }
        public int? LineNumberStart { get; set; }
        public MotionType MotionType { get; set; }
        /// <summary>
        /// Plain string meant to hold a TargetUnit constant, though nothing here stops other text.
        /// </summary>
        public string PartProgramUnit { get; set; }
        public MovementType MovementType { get; set; }
        public int NumberOfRuns { get; set; }
        public double Overrun { get; set; }
        public string PartProgramId { get; set; }
        /// <summary>
        /// Nullable, yet the constructor sets false, so null appears only if a caller assigns it.
        /// </summary>
        public bool? ShowLineNumbers { get; set; }
        public string DeviceModel { get; set; }
        public List<double> TargetPositions { get; set; }
        public TargetSequenceKind TargetSequenceKind { get; set; }
        public bool IncludeAutomaticSignDetection { get; set; }
        public bool IncludeWarningText { get; set; }
        public List<string> SignDetectionAxes { get; set; }
    }
}
