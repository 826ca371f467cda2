/*
 * Holds the first and last target, the interval and the resolution as plain doubles, with no range
 * checks between them.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TargetTemplate
    {
        public TargetTemplate()
        {         
        }

        /// <summary>
        /// Copy constructor. Null is rejected through Guard, and the four doubles are copied by
        /// value, so later edits to either template do not affect the other.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public TargetTemplate(TargetTemplate targetTemplate)
        {
            Guard.ArgumentNotNull(targetTemplate, "targetTemplate");

            FirstTarget = targetTemplate.FirstTarget;
            LastTarget = targetTemplate.LastTarget;
            TargetInterval = targetTemplate.TargetInterval;
            TargetResolution = targetTemplate.TargetResolution;
        }

        public double FirstTarget { get; set; }
        public double LastTarget { get; set; }
        public double TargetInterval { get; set; }
        public double TargetResolution { get; set; }
    }
}
