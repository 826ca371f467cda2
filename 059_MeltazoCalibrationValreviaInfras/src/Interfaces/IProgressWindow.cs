#region using

using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Provides the interface for a powerful progress view
    /// that allows the enclosing process to be cancelled by the user.
    /// </summary>
    public interface IProgressWindow
    {
        /// <summary>
        /// View model that drives the progress display and cancellation.
        /// </summary>
        ProgressViewModel ViewModel { get; set; }
    }
}
