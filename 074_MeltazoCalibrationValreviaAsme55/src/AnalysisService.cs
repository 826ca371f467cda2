/*
 * Sets the inherited ISO 230-2 analysis service's Name and Year to ASME B5.54 and 2005, leaving
 * Version and Organization empty.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis;

namespace Meltazo.Calibration.Valrevia.Asme554.V2005.Analysis
{
    public class AnalysisService : Iso230.Part2.Analysis.AnalysisService
    {
        public AnalysisService(IStringService stringService)
            : base(stringService)
        {

            Name = "ASME B5.54";
            Year = 2005;
            Version = "";
            Organization = "";

        }
    }
}
