/*
 * Holds string keys for the ISO 230-2 2014 analysis features, used as lookup keys for the string
 * service. AnalysisFeatureService uses MeanError to name the range-of-mean bidirectional
 * positioning error row.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Iso230_2_2014
{
    public class AnalysisFeatures2014
    {
        #region Public Fields

        public const string SystematicPositioningError = "SystematicPositioningError";
        /// <summary>
        /// The constant's name differs from its value; the value is the string passed to
        /// GetSettingsCultureString.
        /// </summary>
        public const string MeanError = "RangeOfMeanBidirectionalPositioningError";
        public const string PositioningError = "PositioningError";
        public const string EstimatorOfStandardUncertainty = "EstimatorOfStandardUncertainty";
        public const string MeanBidirectionalPositioningDeviation = "MeanBidirectionalPositioningDeviation";
        public const string MeanUnidirectionalPositioningDeviation = "MeanUnidirectionalPositioningDeviation";
        public const string PositioningDeviations = "PositioningDeviations";
        public const string PositioningRepeatability = "PositioningRepeatability";
        #endregion Public Fields
    }
}
