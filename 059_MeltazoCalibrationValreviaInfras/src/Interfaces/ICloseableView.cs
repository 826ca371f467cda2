#region using


#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Mandates a Title that a modal dialog service might
    /// use to set the window title.
    /// </summary>
    public interface ICloseableView
    {
        /// <summary>
        /// Gets the title of the view.
        /// </summary>
        string Title { get; }

        /// <summary>
        /// Gets or sets a value indicating whether the view should close.
        /// </summary>
        bool RequestViewClose { get; set; }
    }
}
