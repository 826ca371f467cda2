namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using System.Collections.Generic;

    /// <summary>
    /// Allows an IAnalysisService to analyse an arbitrary collection of IAnalysisInput's
    /// </summary>
    /// <remarks>
    /// ISO 230 Refactor Phase - this interface-based approach is required since we see a
    /// need to express something along the lines of:
    /// 
    /// foreach(var segment in selectedSegments)
    /// {
    ///    analyser.Analyse(somehow-select-all-the-analysis-data-for-segment);
    /// }
    /// 
    /// for the Yaw, Roll and Pitch analyses. C# doesn't allow us to pass the selectedSegments
    /// variable as the IList<AnalysisInput> argument.
    /// </remarks>
    public interface ISupportMultiInputAnalysis
    {
        /// <summary>
        /// Analyses every input together under the analysis selected by analysisKey.
        /// </summary>
        void Analyse(IList<AnalysisInput> inputs, string analysisKey);
    }
}
