using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Defines that the service can be saved and loaded
    /// </summary>
    public interface ISupportSaveLoad
    {
        /// <summary>
        /// Called to save this instance
        /// </summary>
        void Save();

        /// <summary>
        /// Called to load 
        /// </summary>
        /// <returns>The new version of the service loaded</returns>
        DatabaseConfigurationService Load();
    }
}
