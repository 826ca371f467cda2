using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    /// <summary>
    /// A column containing all core results from the statistics run e.g. Position, A, R, P, E.
    /// </summary>
    public class StatisticColumn
    {
        /// <summary>
        /// Both collections start empty but non-null, so callers can add forward and reverse
        /// readings straight away without checking for null.
        /// </summary>
        public StatisticColumn(string name, IUnit unit)
        {
            // Each direction gets its own list, so readings added to the forward values never show
            // up in the reverse values; both share the unit given here.
            ForwardValues = new MeasurementCollection(new List<double>(), unit);
            ReverseValues = new MeasurementCollection(new List<double>(), unit);
            Name = name;
        }

        /// <summary>
        /// The target number in the line so it can be supplied to the script
        /// </summary>
        public int TargetNumber { get; set; }

        /// <summary>
        /// The target the axis is moving to
        /// </summary>
        public Measurement Target { get; set; }

        /// <summary>
        /// This is used to construct the csv heading
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// This is derived from the statistics type selection
        /// e.g repeatability = 1 dp
        /// </summary>
        public int Resolution { get; set; }

        /// <summary>
        /// Container for the compiled measurements for each line of the report
        /// </summary>
        public MeasurementCollection ForwardValues { get; set; }

        /// <summary>
        /// Container for the compiled measurements for each line of the report
        /// </summary>
        public MeasurementCollection ReverseValues { get; set; }

        /// <summary>
        /// Used for some statistics to calculate the C column
        /// </summary>
        public Measurement ReversalBidirectional { get; set; }
    }
}
