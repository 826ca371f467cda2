using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Represents a single metrology target.
    /// </summary>
    public class Target : Orderable
    {
        /// <summary>
        /// The target value in user units.
        /// </summary>
        public double Value { get; set; }
        /// <summary>
        /// The index of the run in which this target will be measured.
        /// </summary>
        public int RunIndex { get; set; }

        /// <summary>
        /// Index of this target within the test method.
        /// </summary>
        public int TargetIndex { get; set; }

        /// <summary>
        /// Direction of the machine movement to reach the target
        /// </summary>
        public ApproachDirectionKind ApproachDirection { get; set; }

        /// <summary>
        /// Creates a new instance of the Target class. 
        /// </summary>
        /// <remarks>Parameterless constructor required for Unity and MongoDb.</remarks>
        public Target()
        {
        }

        /// <summary>
        /// Creates a new Instance of the target class by copying another target.
        /// </summary>
        /// <param name="target">The target to copy from</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public Target(Target target)
        {
            // Copies all fields including Order, so the copy sorts in the same place as the
            // source.
            Guard.ArgumentNotNull(target, "target");
            Value = target.Value;
            RunIndex = target.RunIndex;
            TargetIndex = target.TargetIndex;
            ApproachDirection = target.ApproachDirection;
            Order = target.Order;
        }
    }
}
