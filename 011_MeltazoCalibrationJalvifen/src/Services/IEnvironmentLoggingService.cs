using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Defines an interface for an environment logging service to perform advanced logging of device behaviour.
    /// </summary>
    public interface IEnvironmentLoggingService
    {
        /// <summary>
        /// Starts logging XM60 environment data at 25Hz. A csv file will be saved in all test data
        /// folders as a backup. If this fails, the file will instead  be stored in the MachinePerformanceTools
        /// folder only.
        /// </summary>
        /// <param name="document">The test document.</param>
        void StartLogging(TestDocument document);

        /// <summary>
        /// Stops the logging and saves the csv file to the backup folders.
        /// </summary>
        void StopLogging();
    }
}
