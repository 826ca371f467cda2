namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>Target.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Orderable" />
    public class Target : Orderable
    {
        /// <summary>Initializes a new instance of the <see cref="Target" /> class.</summary>
        public Target()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="Target" /> class.</summary>
        /// <param name="target">The target.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public Target(Target target)
        {
            // Throws ArgumentNullException on a null source before copying.
            Guard.ArgumentNotNull(target, "target");
            // Value, run, target index, direction and order are copied; the identity is not, so
            // the copy is a separate row.
            this.Value = target.Value;
            this.RunIndex = target.RunIndex;
            this.TargetIndex = target.TargetIndex;
            this.ApproachDirection = target.ApproachDirection;
            this.Order = target.Order;
        }

        /// <summary>Gets or sets the approach direction.</summary>
        /// <value>The approach direction.</value>
        public ApproachDirectionKind ApproachDirection { get; set; }

        /// <summary>Gets or sets the run index.</summary>
        /// <value>
        /// The run index.
        /// </value>
        public int RunIndex { get; set; }

        /// <summary>Gets or sets the index of the target.</summary>
        /// <value>The index of the target.</value>
        public int TargetIndex { get; set; }

        /// <summary>Gets or sets the value.</summary>
        /// <value>The value.</value>
        public double Value { get; set; }
    }
}
