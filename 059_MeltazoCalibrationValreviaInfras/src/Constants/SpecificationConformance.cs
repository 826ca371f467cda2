using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    /// <summary>
    /// The result of the conformance assessment - the intent.
    /// </summary>
    public enum SpecificationConformance
    {
        /// <summary>
        /// The na conformance (not evaluated)
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "na")]
        NotApplicable = 1,

        /// <summary>
        /// The satisfied conformance.
        /// </summary>
        Satisfied = 0,

        /// <summary>
        /// The warning conformance.
        /// </summary>
        Warning = 2,

        /// <summary>
        /// The error conformance.
        /// </summary>
        Error,

        /// <summary>
        /// The unlicenced conformance.
        /// </summary>
        Unlicenced
    }
}
