/*
 * Reuses the ISO 230-2 analysis service unchanged and only relabels its results with the JIS B
 * 6190-2 name, year 2008 and JSA as organization.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Jis6190.Part2.V2008
{
    public class AnalysisService : Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis.AnalysisService
    {
        #region Constructors (1)

        public AnalysisService(IStringService stringService)
            : base(stringService)
        {
            Name = "JIS B 6190-2 ";
            Year = 2008;
            Version = "";
            Organization = "JSA";
        }

        #endregion Constructors
    }
}
