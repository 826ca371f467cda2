#region using

#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Provides a common denominator for all of our view interfaces. As
    /// most of our controls are built with a pattern of user control
    /// plus view model as a data context, we provide the DataContext
    /// as an object.
    /// </summary>
    public interface IView
    {
        #region Properties

        /// <summary>
        /// View model bound to the view. Typed as object so any view model fits.
        /// </summary>
        object DataContext { get; set; }

        #endregion
    }
}
