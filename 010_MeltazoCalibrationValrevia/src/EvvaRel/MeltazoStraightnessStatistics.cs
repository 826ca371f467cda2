/*
 * Statistics variant whose PreprocessInput override returns a detrended copy of the test in place
 * of the input. The channel is fitted by least squares run by run, using the default slope unit
 * from SettingsManager.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    public class MeltazoStraightnessStatistics : MeltazoStatistics
    {
        private IStringService m_stringService;

        public MeltazoStraightnessStatistics(IStringService stringService)
            : base(stringService)
        {
            m_stringService = stringService;
        }

        protected override AnalysisTestDocument PreprocessInput(AnalysisTestDocument test, string channel)
        {
            TrendAvgCalcType calcType = TrendAvgCalcType.RunByRun;
            var unit = SettingsManager.Instance.GetDefaultSlopeUnit();

            // Detrend runs on the Clone result, not on the caller's test. A Clone result of
            // another type would make the as cast null and Detrend throw.
            AnalysisTestDocument detrendedData = test.Clone() as AnalysisTestDocument;

            // Firstly, detrend data
            detrendedData.Detrend(channel, DetrendMethod.LeastSquaresFit, calcType, unit);

            return detrendedData;
        }
    }
}
