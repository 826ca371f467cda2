/*
 * Contract for printing an analysis view of a test for one characteristic id; previewOnly defaults
 * to false.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    public interface IAnalysisPrintService
    {
        void Print(ITestDocument test, string charId, IAnalysisViewProvider analysisResult,bool previewOnly = false);
    }
}
