/*
 * Sets the name "ISO 230-2", year 2006 and an empty version and organization on the base analysis
 * that AnalysisModule runs in Analyse and Print.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V2006
{
    public class AnalysisService : Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis.AnalysisService
    {
        public AnalysisService(IStringService stringService) : base(stringService)
        {
            this.Name = "ISO 230-2";
            this.Year = 2006;
            this.Version = "";
            this.Organization = "";
        }
    }
}
