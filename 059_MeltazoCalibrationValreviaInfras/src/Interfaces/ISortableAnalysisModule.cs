namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Generic property information for all the various analysis modules
    /// </summary>
    public interface ISortableAnalysisModule : IAnalysisModule
    {
        /// <summary>
        /// Order of the module in a sorted list.
        /// </summary>
        int PositionRank { get; set; }

        /// <summary>
        /// Whether the user has chosen the module.
        /// </summary>
        bool IsSelected { get; set; }
    }
}
