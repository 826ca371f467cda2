namespace Meltazo.Calibration.Jalvifen.Services
{
    using System.Threading.Tasks;

    /// <summary>
    /// Provides a message box style method to show a busy indicator.
    /// </summary>
    public interface IShowBusy
    {
        /// <summary>
        /// Gets or sets the message to display.
        /// </summary>
        string Message { get; set; }

        /// <summary>
        /// Shows the busy indicator. The caller will need to dismiss the indicator.
        /// </summary>
        void Show();

        /// <summary>
        /// Shows the busy indicator until the task awaiting has completed.
        /// </summary>
        /// <param name="task">Task to wait for</param>
        void Show(Task task);

        /// <summary>
        /// Dismisses the busy indicator.
        /// </summary>
        void Close();
    }
}
