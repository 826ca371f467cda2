/*
 * Overrides the PreprocessInput hook of MeltazoLinearAndAngularAnalysis so that straightness data
 * is detrended first. The given characteristic is fitted by least squares, run by run, with the
 * default slope unit from SettingsManager, and the detrended copy is returned in place of the
 * input test.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    /// <summary>
    /// Class to calculate straightness statistics for straightness test.
    /// </summary>
    public class MeltazoStraightnessAnalysisService : MeltazoLinearAndAngularAnalysis
    {
        public MeltazoStraightnessAnalysisService(IStringService stringService) : base(stringService)
        {
        }

        protected override AnalysisTestDocument PreprocessInput(AnalysisTestDocument test, string characteristic)
        {
            TrendAvgCalcType calcType = TrendAvgCalcType.RunByRun;
            var unit = SettingsManager.Instance.GetDefaultSlopeUnit();

            // Detrending is applied to the object returned by Clone rather than to the passed
            // test. If Clone returned some other type, the as cast would give null and the Detrend
            // call would throw.
            AnalysisTestDocument detrendedData = test.Clone() as AnalysisTestDocument;

            // Firstly, detrend data
            detrendedData.Detrend(characteristic, DetrendMethod.LeastSquaresFit, calcType, unit);

            return detrendedData;
        }
    }
}
