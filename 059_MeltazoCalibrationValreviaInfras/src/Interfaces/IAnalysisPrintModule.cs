namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using Meltazo.Calibration.Valrevia.Model.Test;
    using System.Collections.Generic;

    /// <summary>
    /// Prints analysed test segments. ShortName must match the name the analysis is known by, so
    /// that the print module can be paired with its analysis.
    /// </summary>
    public interface IAnalysisPrintModule
    {
        /// <summary>
        /// Gets the short name of the analysis - the
        /// name that Cartographer shoould know it by...
        /// </summary>
        string ShortName { get; }

        /// <summary>
        /// Gets a dictionary holding the printable reports lushed 
        /// with the bool telling wether they should be selectes or not
        /// </summary>
        /// <param name="test">
        /// The analysed test to be printed
        /// </param>
        Dictionary<string, bool> GetPrintableReportNames(AnalysisTestDocument test);

        /// <summary>
        /// Prints the analysis associated with the segment of the test nominated
        /// by <paramref name="channelName"/> to the <paramref name="modulePrintPath"/>
        /// </summary>
        /// <param name="test">
        /// The analysed test to be printed
        /// </param>
        /// <param name="channelName">
        /// The name of the analysed segment
        /// </param>
        /// <param name="modulePrintPath">
        /// The full path to where the analysis should be printed - the implementation
        /// should not modify this path in any way - any required tweaks should be undertaken
        /// by the caller.
        /// </param>
        /// <param name="selectedPrintableReportNames"> int - "The page no in the report printing sequence"
        /// string - "Name of Selected Report"        
        /// </param>
        void Print(AnalysisTestDocument test, string channelName, string modulePrintPath,Dictionary<string,int> selectedPrintableReportNames);
    }
}
