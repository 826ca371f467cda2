namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Identifies a view model that is capable of being a module of a larger
    /// user interface
    /// </summary>
    public interface IViewModel
    {
        /// <summary>
        /// Gets the name given to the view by its view model
        /// </summary>
        string ViewName { get; }
        
        /// <summary>
        /// Order of the view among its siblings.
        /// </summary>
        int ViewRank { get; }
    }
}
