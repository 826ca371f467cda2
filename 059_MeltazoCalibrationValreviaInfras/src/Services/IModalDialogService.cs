using System.Windows;
using System.Windows.Controls;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Defines the structure of a modal dialog service.
    /// </summary>
    public interface IModalDialogService
    {
        /// <summary>
        /// Displays a modal user control form that may be semi-transparent, allowing some of the underlying form to be
        /// visable (intended mainly for grid control based forms).
        /// </summary>
        /// <param name="view">The user control to show as a modal dialog.</param>
        /// <param name="isTransparent">Determines whether the form should use a transparent background.</param>
        /// <param name="title">An optional display title for the form (must be supplied for window controls
        /// that do not expose their own title).</param>
        void ShowDialog(UserControl view, bool isTransparent = false, string title = null);

        /// <summary>
        /// Displays a modal user control form that may be semi-transparent, allowing some of the underlying form to be
        /// visable (intended mainly for grid control based forms).
        /// </summary>
        /// <param name="view">The user control to show as a modal dialog.</param>
        /// <param name="isTransparent">Determines whether the form should use a transparent background.</param>
        /// <param name="title">An optional display title for the form (must be supplied for window controls
        /// that do not expose their own title).</param>
        /// <remarks>
        /// This is to enable Progress Views to be shown as modal dialogs.
        /// </remarks>
        void ShowDialog(IView view, bool isTransparent = false, string title = null);

        /// <summary>
        /// Shows a message with the title of "Message"
        /// </summary>
        MessageBoxResult ShowMessage(string msg, string caption);
        
        /// <summary>
        /// Shows a message with the image that is passed through.
        /// </summary>
        MessageBoxResult ShowMessage(string msg, string caption,MessageBoxImage img);

        /// <summary>
        /// Shows a message without returning the result of the user's choice.
        /// </summary>
        void ShowMsg(string msg, string caption, MessageBoxImage img);
    }
}
