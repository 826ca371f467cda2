#region using


#endregion

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    /// <summary>
    /// Provides a definition for a simple argument object that will be
    /// sufficient for the majority of use cases we envisage.
    /// </summary>
    public interface IPluginArguments
    {
        #region Properties

        /// <summary>
        /// Gets or sets the data
        /// </summary>
        object Data { get; set; }

        #endregion
    }
}
