namespace Meltazo.Calibration.Jalvifen.Services
{
    using System;

    /// <summary>
    /// Describes this software
    /// </summary>
    public interface ISoftwareInformationService
    {
        /// <summary>
        /// Gets the name of this application.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the software's version.
        /// </summary>
        Version Version { get; }

        /// <summary>
        /// Gets the software publisher.
        /// </summary>
        string Publisher { get; }
    }
}
