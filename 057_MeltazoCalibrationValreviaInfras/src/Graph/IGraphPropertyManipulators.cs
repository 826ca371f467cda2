using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Interface for graphic View Model manipulations
    /// </summary>
    public interface IGraphPropertyManipulators
    {
        /// <summary>
        /// Gets the style key.
        /// </summary>
        string StyleKey { get; }

        /// <summary>
        /// Apply Style change to View Model
        /// </summary>
        /// <param name="graphControlVm">GraphControl view model</param>
        void ApplyStyleChanges(GraphControlViewModel graphControlVm);
    }
}
