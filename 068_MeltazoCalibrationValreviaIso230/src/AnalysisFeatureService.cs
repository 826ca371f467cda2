/*
 * Turns the ISO 230-2 analysis results of one channel into display rows for the feature tables.
 * UpdateFeatures reads the measurement unit, decimal places and culture from SettingsManager. It
 * formats positioning error, repeatability and systematic positioning error for each approach
 * direction, then appends them to the full feature list and to the first set. For bidirectional
 * tests it then calls SetFeatureForBidirectional, which appends three bidirectional-only rows to
 * the full list and to the second set. Results are looked up by fixed string keys, so the results
 * dictionary must hold each key for every column that gets filled.
 */
using System.Collections;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Iso230_2_2014
{
    public static class AnalysisFeatureService
    {
        #region Public Methods

        /// <summary>
        /// Fills featureList with every row and splits the rows between featSet1 and featSet2. The
        /// lists are only appended to, so any rows already in them stay ahead of the new ones.
        /// </summary>
        public static void UpdateFeatures(ITestDocument test, IStringService stringService, IDictionary<string, IAnalysisFeature> results, string channelName, ArrayList featureList, ref ArrayList featSet1, ref ArrayList featSet2)
        {
            // Filled by GetMeasurementUnit and then used as the precision for every value
            // formatted below.
            int decimalPlaces;

            // get data for the view that are generic for iso 2
            var unit = SettingsManager.Instance.GetMeasurementUnit(test.Channels[channelName], out decimalPlaces);
            var culture = SettingsManager.Instance.GetCurrentCulture();
            
            // The bidirectional column is filled when the test method says so. The forward and
            // reverse columns depend on how many runs in each direction the result actually holds.
            // runs is the configured run count and only decides the single-run blanking below.
            bool isBiDirectional = test.Method.TargetInfo.IsBidirectional;
            var runs = test.Method.TargetInfo.NumberOfRuns;
            var forwardRuns = test.Result.GetRuns(ApproachDirectionKind.Forward).Count;
            var reverseRuns = test.Result.GetRuns(ApproachDirectionKind.Reverse).Count;

            var positioningError = new FeatureViewModel { Name = stringService.GetSettingsCultureString("PositioningError")};
            var positioningRepeatability = new FeatureViewModel { Name = stringService.GetSettingsCultureString("PositioningRepeatability")};
            var systematicPositioningError = new FeatureViewModel { Name = stringService.GetSettingsCultureString("SystematicPositioningError")};
            if (forwardRuns > 0)
            {
                // A missing key throws from the dictionary indexer, so a forward run without the
                // "+" results stops the whole update. Each value is converted to the display unit
                // before it is formatted.
                positioningError.ForwardValue = results["OverallAccuracy +"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
                positioningRepeatability.ForwardValue = results["RepeatabilityR +"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
                systematicPositioningError.ForwardValue = results["SysDevE +"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
            }

            if (reverseRuns > 0)
            {
                positioningError.ReverseValue = results["OverallAccuracy -"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
                positioningRepeatability.ReverseValue = results["RepeatabilityR -"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
                systematicPositioningError.ReverseValue = results["SysDevE -"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
            }

            if (isBiDirectional)
            {
                positioningError.BidirectionalValue = results["OverallAccuracy"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
                positioningRepeatability.BidirectionalValue = results["RepeatabilityR"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
                systematicPositioningError.BidirectionalValue = results["SysDevE"].Value.ToUnit(unit).ToString(decimalPlaces, culture);
            }

            // Rows go in as positioning error, repeatability, then systematic error, and the full
            // list receives them in the same order as the first set.
            featureList.Add(positioningError);
            featSet1.Add(positioningError);
            featureList.Add(positioningRepeatability);
            featSet1.Add(positioningRepeatability);
            featureList.Add(systematicPositioningError);
            featSet1.Add(systematicPositioningError);

            // single run test different settings for features : Repeatability (R) should not be presented for single runs because is 
            // not relevant and Accuracy (A) would have no meaning
            if (runs == 1)
            {
                // With one configured run, positioning error and repeatability end up blank in all
                // three columns even when results were formatted above. Systematic positioning
                // error keeps its values.
                positioningError.ForwardValue = "";
                positioningError.ReverseValue = "";
                positioningError.BidirectionalValue = "";

                positioningRepeatability.ForwardValue = "";
                positioningRepeatability.ReverseValue = "";
                positioningRepeatability.BidirectionalValue = "";
            }
            // The bidirectional rows are appended after the three common rows, so in featureList
            // they always follow them.
            if (isBiDirectional)
            {
                // set features for bidirectional
                SetFeatureForBidirectional(test, featureList, stringService, results, channelName, featSet2);
            }
        }
        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Builds the reversal, mean reversal and range-of-mean rows and adds each to featureList
        /// and featSet2 in that order. Each row shows a value only in the bidirectional column,
        /// with forward and reverse set to empty text. Unit, decimal places and culture are read
        /// again from SettingsManager rather than passed in.
        /// </summary>
        private static void SetFeatureForBidirectional(ITestDocument test,ArrayList featureList, IStringService stringService, IDictionary<string, IAnalysisFeature> results, string channelName, ArrayList featSet2)
        {
            int decimalPlaces;

            // get data for the view that are generic for iso 2
            var unit = SettingsManager.Instance.GetMeasurementUnit(test.Channels[channelName], out decimalPlaces);
            var culture = SettingsManager.Instance.GetCurrentCulture();

            // positioning reversal backslashe
            var reversalError = new FeatureViewModel
            {
                Name = stringService.GetSettingsCultureString("LblReversal") + " (B)",
                ForwardValue   = "",
                ReverseValue   = "",
                BidirectionalValue = results["LblReversal"].Value.ToUnit(unit).ToString(decimalPlaces, culture)
            };
            featureList.Add(reversalError);
            featSet2.Add(reversalError);


            // mean reversal backslashe, M
            var meanReversalError = new FeatureViewModel
            {
                Name = stringService.GetSettingsCultureString("MeanReversal"),
                ForwardValue   = "",
                ReverseValue   = "",
                BidirectionalValue = results["MeanReversal"].Value.ToUnit(unit).ToString(decimalPlaces, culture)
            };
            featureList.Add(meanReversalError);
            featSet2.Add(meanReversalError);


            // range of mean bidirectional positioning error
            var meanError = new FeatureViewModel
            {
                Name = stringService.GetSettingsCultureString(AnalysisFeatures2014.MeanError),
                ForwardValue = "",
                ReverseValue = "",
                BidirectionalValue = results["MeanDeviation"].Value.ToUnit(unit).ToString(decimalPlaces, culture)
            };
            featureList.Add(meanError);
            featSet2.Add(meanError);
        }

        #endregion Private Methods
    }
}
