namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>
    /// Represents a target template.
    /// </summary>
    /// <remarks>
    /// A target template can be used to re-generate targets.
    /// It is a record of the user's input for first target, last target, interval, etc.
    /// </remarks>
    public class TargetTemplate {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="TargetTemplate"/> class.
        /// </summary>
        public TargetTemplate() {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="TargetTemplate"/> class.
        /// </summary>
        /// <param name="targetTemplate">The target template to copy.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TargetTemplate(TargetTemplate targetTemplate) {
            Guard.ArgumentNotNull(targetTemplate, "targetTemplate");
            // This copies all four template values, so a copy can regenerate the same target set.
            this.FirstTarget = targetTemplate.FirstTarget;
            this.LastTarget = targetTemplate.LastTarget;
            this.TargetInterval = targetTemplate.TargetInterval;
            this.TargetResolution = targetTemplate.TargetResolution;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the first target.
        /// </summary>
        public double FirstTarget { get; set; }

        /// <summary>
        /// Gets or sets the last target.
        /// </summary>
        public double LastTarget { get; set; }

        /// <summary>
        /// Gets or sets the interval used to generate the sub-set of targets.
        /// </summary>
        public double TargetInterval { get; set; }

        /// <summary>
        /// Gets or sets the target device resolution used to generate the sub-set of targets.
        /// </summary>
        public double TargetResolution { get; set; }
        #endregion
    }
}
