namespace Meltazo.Calibration.Jalvifen.Models.Navigation
{
    /// <summary>
    /// Defines an interface for a navigation service.
    /// </summary>
    public interface INavigate
    {
        /// <summary>
        /// Gets the current state.
        /// </summary>
        string CurrentState { get; }

        /// <summary>
        /// Updates the current state.
        /// </summary>
        /// <param name="stateName">The state to navigate to.</param>
        void NavigateTo(string stateName);
    }
}
