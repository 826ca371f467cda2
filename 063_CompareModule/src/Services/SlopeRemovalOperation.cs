/*
 * Captures the detrend settings at construction and replays them later as a detrend call on one
 * channel of a test document, which lets the compare view re-apply the same dialog choice to
 * several documents.
 */
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace CompareModule.Services
{
    public class SlopeRemovalOperation : ICompareViewOperation
    {
        public SlopeRemovalOperation(DetrendMethod method, TrendAvgCalcType averagingType, IUnit slopeUnit)
        {
            AveragingType = averagingType;
            SlopeUnit = slopeUnit;
            Method = method;
        }

        public DetrendMethod Method { get; private set; }

        public TrendAvgCalcType AveragingType { get; private set; }

        public IUnit SlopeUnit { get; private set; }

        public void Apply(AnalysisTestDocument test, string channelName)
        {
            // Passes everything straight to the document's Detrend, and nothing in the class
            // changes the stored settings after construction, so repeated Apply calls use
            // identical values.
            test.Detrend(channelName, Method, AveragingType, SlopeUnit);
        }
    }
}
