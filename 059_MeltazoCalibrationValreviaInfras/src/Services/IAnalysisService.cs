namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.UnitService.Interface;
    using System.Collections.Generic;

    /// <remarks>
    /// This interface has the sole purpose of acting as a shadow type
    /// for its namesake in the Meltazo.Calibration.Analysis dll, so
    /// the DLL need not reference those services. Since this interface
    /// will be only between the DLL and the dynamically-constructed
    /// analysis services, it will not require other code refactoring.
    /// </remarks>
    public interface IAnalysisService : IIdentifyable, IAnalysisInfo
    {
        /// <summary>
        /// Gets the last-generated set of analysis results.
        /// </summary>
        AnalysisDocument AnalysisResult { get; }

        /// <summary>
        /// Gets the last-used set of analysis series.
        /// </summary>
        IDictionary<string, MeasurementCollection> Series { get; }

        /// <summary>
        /// Analyse the supplied <see cref="AnalysisTestDocument"/> for the indicated <paramref name="characteristic"/>
        /// </summary>
        /// <param name="test">The test to analyse.</param>
        /// <param name="characteristic">The characteristic to analyse.</param>
        void Analyse(AnalysisTestDocument test, string characteristic);

        /// <summary>
        /// This will allow the units of the results to be changed, however this is not available for all Analysis
        /// </summary>
        /// <param name="newUnit">The unit the results should be expressed in.</param>
        void ChangeAnalysisUnits(IUnit newUnit);
    }
}
