#region using

using System.Windows.Threading;

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Extends IView to allow the progress update to be taken on
    /// a worker thread through updating the dispatcher for the view
    /// that in turn can update the UI thread.
    /// </summary>
    public interface IProgressView : IView
    {
        /// <summary>
        /// Dispatcher of the view. Worker threads must marshal Status updates through it, because
        /// WPF elements can only be touched on their own thread.
        /// </summary>
        Dispatcher DispatcherObject { get; }

        /// <summary>
        /// Status text shown in the progress view.
        /// </summary>
        string Status { get; set; }
    }
}
