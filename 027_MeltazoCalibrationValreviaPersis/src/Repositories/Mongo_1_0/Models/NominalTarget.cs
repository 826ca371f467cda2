namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>
    /// Provides a target for device under test (DUT).
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class NominalTarget : Orderable {

        /// <summary>
        /// Initializes a new instance of <see cref="NominalTarget"/> class.
        /// </summary>
        public NominalTarget() {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="NominalTarget"/> class.
        /// </summary>
        /// <param name="target">
        /// Target to copy.
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public NominalTarget(NominalTarget target) {
            Guard.ArgumentNotNull(target, "target");
            // Only Value and Order are copied. NominalTarget has no run, index or direction,
            // unlike Target.
            this.Value = target.Value;
            this.Order = target.Order;
        }

        #region Properties

        /// <summary>
        /// Gets or sets the target value.
        /// </summary>
        public double Value { get; set; }
        #endregion
    }
}
