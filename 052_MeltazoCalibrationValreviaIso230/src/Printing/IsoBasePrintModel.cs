#region

using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// Base class for printing results
    /// </summary>
    public class IsoBasePrintModel : BasePrintModel
    {
        /// <summary>
        /// Gets or sets the uncertainty notes.
        /// </summary>
        /// <value>
        /// The uncertainty notes.
        /// </value>
        public string UncertaintyNotes { get; set; }
    }
}
