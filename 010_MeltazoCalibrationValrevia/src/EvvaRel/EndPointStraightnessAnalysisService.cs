using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    /// <summary>
    /// The straightness analysis class for straightness analysis 
    /// </summary>
    public class EndPointStraightnessAnalysisService : StraightnessAnalysis
    {
        public EndPointStraightnessAnalysisService(IStringService stringService)
            : base(stringService)
        {
            this.Name = stringService.GetString("TripleplotEndPointFit");
        }

        public string Name { get; private set; }

        /// <summary>
        /// Preprocess for data, apply detrend method on data.
        /// </summary>
        /// <returns> a preprocessed clone of testDocument</returns>
        protected override AnalysisTestDocument PreprocessData(AnalysisTestDocument test, string channel)
        {
            TrendAvgCalcType trendType = TrendAvgCalcType.RunByRun;
            if (test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                trendType = TrendAvgCalcType.AveragingAll;
            }

            var unit = SettingsManager.Instance.GetDefaultSlopeUnit();

            AnalysisTestDocument docClone = test.Clone() as AnalysisTestDocument;
            docClone.Detrend(channel, DetrendMethod.EndPointFit, trendType, unit);

            return docClone;
        }
    }
}
