namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>
    /// Provides a target for device under test (DUT).
    /// </summary>
    public class Target : Orderable {

        /// <summary>
        /// Initializes a new instance of <see cref="Target"/> class.
        /// </summary>
        public Target() {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="Target"/> class.
        /// </summary>
        /// <param name="target">
        /// Target to copy.
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public Target(Target target) {
            // The copy includes Order and ApproachDirection, so a copied target keeps its place
            // and direction in a generated sequence.
            Guard.ArgumentNotNull(target, "target");
            this.Value = target.Value;
            this.RunIndex = target.RunIndex;
            this.TargetIndex = target.TargetIndex;
            this.ApproachDirection = target.ApproachDirection;
            this.Order = target.Order;
        }

        #region Properties
        /// <summary>
        /// Gets or sets whether an up- or down-facing stylus is being used (for vertical axes only).
        /// </summary>
        public ApproachDirectionKind ApproachDirection { get; set; }
        
        /// <summary>
        /// Gets or sets the run index (or 0 for One Shot).
        /// </summary>
        public int RunIndex { get; set; }

        /// <summary>
        /// Gets or sets the target index.
        /// </summary>
        public int TargetIndex { get; set; }

        /// <summary>
        /// Gets or sets the target value (or zero for datum targets).
        /// </summary>
        public double Value { get; set; }
        #endregion
    }
}
