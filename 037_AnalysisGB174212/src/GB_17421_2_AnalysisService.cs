/*
 * Reuses the base analysis unchanged, only setting its identifying name and year to GB 17421.2 of
 * 2000 and leaving version and organization empty.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis;

namespace Analysis.GB17421_2
{
    public class GB_17421_2_AnalysisService : AnalysisService
    {
        #region Constructors

        public GB_17421_2_AnalysisService(IStringService stringService)
            : base(stringService)
        {
            Name = "GB 17421.2 Analysis";
            Year = 2000;
            Version = "";
            Organization = "";
        }
        #endregion Constructors
    }
}
