using System;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    /// <summary>
    /// This identifies the standard behind an analysis by its name, number, organisation, version
    /// and year, and carries an Id through IIdentifyable.
    /// </summary>
    public interface IAnalysisInfo :IIdentifyable
    {
        /// <summary>
        /// Gets the full name.
        /// </summary>
        /// <value>The full name of the analysis.</value>
        string Name { get; }

        /// <summary>
        /// Gets the number.
        /// </summary>
        /// <value>The number of the standard.</value>
        string Number { get; }

        /// <summary>
        /// Gets the organization.
        /// </summary>
        /// <value>The organization that created the standard.</value>
        string Organization { get; }

        /// <summary>
        /// Gets the short name.
        /// </summary>
        /// <value>The short name of the analysis.</value>
        string ShortName { get; }

        /// <summary>
        /// Gets the version.
        /// </summary>
        /// <value>The version of the standard.</value>
        string Version { get; }

        /// <summary>
        /// Gets the year.
        /// </summary>
        /// <value>The year of the standard.</value>
        int Year { get; }
    }
}
