namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;

    /// <summary>TargetTemplate.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    public class TargetTemplate : Identifiable
    {
        /// <summary>Initializes a new instance of the <see cref="TargetTemplate" /> class.</summary>
        public TargetTemplate()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="TargetTemplate" /> class.</summary>
        /// <param name="targetTemplate">The target template.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TargetTemplate(TargetTemplate targetTemplate)
        {
            // Throws ArgumentNullException before any field is read, so a null source never yields
            // a half-filled copy.
            Guard.ArgumentNotNull(targetTemplate, "targetTemplate");
            // Only the four range values are copied; the identity from Identifiable is not, so the
            // copy is a new record.
            this.FirstTarget = targetTemplate.FirstTarget;
            this.LastTarget = targetTemplate.LastTarget;
            this.TargetInterval = targetTemplate.TargetInterval;
            this.TargetResolution = targetTemplate.TargetResolution;
        }

        /// <summary>Gets or sets the first target.</summary>
        /// <value>
        /// The first target.
        /// </value>
        public Double FirstTarget { get; set; }

        /// <summary>Gets or sets the last target.</summary>
        /// <value>
        /// The last target.
        /// </value>
        public Double LastTarget { get; set; }

        /// <summary>Gets or sets the target interval.</summary>
        /// <value>
        /// The target interval.
        /// </value>
        public Double TargetInterval { get; set; }

        /// <summary>Gets or sets the target resolution.</summary>
        /// <value>The target resolution.</value>
        public Double TargetResolution { get; set; }
    }
}
