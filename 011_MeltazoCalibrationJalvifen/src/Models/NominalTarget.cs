using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// A nominal target is a user-defined ideal target.
    /// </summary>
    public class NominalTarget : Orderable
    {
        /// <summary>
        /// Creates a new instance of the NominalTarget class.
        /// </summary>
        public NominalTarget()
        {
        }

        /// <summary>
        /// Creates a new instance of the NominalTarget class by copying the values from another nominal target.
        /// </summary>
        /// <param name="target">A nominal target to copy from.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public NominalTarget(NominalTarget target)
        {
            // Copies Value and Order only; there is nothing else to carry over.
            Guard.ArgumentNotNull(target, "target");
            Value = target.Value;
            Order = target.Order;
        }

        /// <summary>
        /// The value of the nominal target in real user units
        /// </summary>
        public double Value { get; set; }
    }
}
