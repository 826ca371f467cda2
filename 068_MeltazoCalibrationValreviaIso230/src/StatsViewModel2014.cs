using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Data;
using Microsoft.Practices.Prism.Mvvm;

namespace Meltazo.Calibration.Valrevia.Iso230_2_2014
{
    using Microsoft.Practices.Prism.PubSubEvents;

    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels;
    using Meltazo.Calibration.Valrevia.Model.Interface;

    /// <summary>
    /// View Model for displaying statistics for an ISO230-2 2014 test. The StatsViewModel is the view model object for the ISO230_2_2014Statistics.xsl.
    /// </summary>
    public class StatsViewModel2014 : StatsViewModel
    {
        #region Public Constructors

        /// <summary>
        /// id and stringService go straight to the base class; only the XSLT file name differs from
        /// the 2006 view model.
        /// </summary>
        public StatsViewModel2014(
            ITestDocument test,
            string channel,
            IAnalysisService analysis,
            IEventAggregator eventAggregator,
            string id,
            IStringService stringService)
            : base(test, channel, analysis, eventAggregator, id, stringService)
        {
            // Chooses the 2014 stylesheet. The headings built below have to match the columns this
            // file expects.
            this.XsltFile = "ISO230_2_2014Statistics.xsl";
        }
        #endregion

        #region Protected Methods

        /// <summary>
        /// Initialises the string representations of the data results that should appear as headings on the statistics table. 
        /// These results are the same for each dataset.
        /// </summary>
        protected override List<string> InitialiseStatisticsHeadings()
        {
            // Populate the headings with the string resource then append the necessary symbols
            var statsHeadings = new List<string>();

            // Add the heading for the X (control) Axis
            statsHeadings.Add(StringService.GetSettingsCultureString("Position") + " Pi (" + TargetUnit.Symbol + ")");

            // Add the heading for the Direction
            statsHeadings.Add(StringService.GetSettingsCultureString("LblDirection"));

            // Add the headings for the (Bi)Directional Positioning deviations
            for (int run = 0; run < Test.Method.TargetInfo.NumberOfRuns; run++)
            {
                // These get the index of the run i.e. run number 1 is index 0 so an offset must be added to account for this.
                statsHeadings.Add(StringService.GetSettingsCultureString("PositioningDeviations") + " j=" + (run + 1));
            }

            // Add the heading for the Unidirectional positioning deviations 
            statsHeadings.Add(StringService.GetSettingsCultureString("MeanUnidirectionalPositioningDeviation") + " Xi");

            // Add the heading for the Estimator of standard uncertainty
            statsHeadings.Add(StringService.GetSettingsCultureString("EstimatorOfStandardUncertainty") + " Si");

            // Add the heading for twice the estimator of standard uncertainty
            statsHeadings.Add("2Si");

            // Add the heading for the repeatability (Unidirectional repeatability = 4S)
            statsHeadings.Add(StringService.GetSettingsCultureString("UnidirectionalRepeatability") + " Ri = 4Si");

            // Add the heading for the M- and M+
            statsHeadings.Add("Xi - 2Si");
            // These two headings follow the Xi +/- 2Si formula. With Xi = 3 and Si = 0.5 they span
            // 2 to 4.
            statsHeadings.Add("Xi + 2Si");

            // Add the heading for the Reversal
            statsHeadings.Add(StringService.GetSettingsCultureString("LblReversal") + " Bi");

            // Add the heading for the Bidirectional reversal 
            statsHeadings.Add(StringService.GetSettingsCultureString("BidirectionalRepeatability") + " Ri");

            // Add the heading for the Mean Bidirectional positioning deviations 
            statsHeadings.Add(StringService.GetSettingsCultureString("MeanBidirectionalPositioningDeviation") + " Xi");

            // The number of headings is 10 + NumberOfRuns, so 5 runs give 15 columns. The order
            // must match the order of the result columns.
            return statsHeadings;
        }

        /// <summary>
        /// Updates the analysis features.
        /// </summary>
        protected override void UpdateFeatures()
        {
            // FeatureList is rebuilt on every update, because the service adds to the list passed
            // in and would otherwise add to the features from the last update.
            FeatureList = new ArrayList();

            // Create the two feature lists
            ArrayList featSet1 = new ArrayList();
            ArrayList featSet2 = new ArrayList();

            // Update features assigning features to each feature set
            AnalysisFeatureService.UpdateFeatures(
                Test,
                StringService,
                Results,
                ChannelName,
                FeatureList,
                ref featSet1,
                ref featSet2);

            // Set the AnalysisFeatures with the calculated values
            SetAnalysisFeaturesDetails(featSet1, featSet2);
        }

        /// <summary>
        /// Sets the analysis features details.
        /// </summary>
        /// <param name="featSet1">The feat set 1.</param>
        /// <param name="featSet2">The feat set 2.</param>
        private void SetAnalysisFeaturesDetails(ArrayList featSet1, ArrayList featSet2)
        {
            // Create the list views and set the current changed event
            AnalysisFeatures = new ListCollectionView(featSet1);
            AnalysisFeatureSet2 = new ListCollectionView(featSet2);

            // One handler serves both views and tells them apart by the sender, so it has to be
            // attached to both. Views made here replace the old ones, and these subscriptions are
            // never removed.
            AnalysisFeatures.CurrentChanged += AnalysisFeatures_CurrentChanged;
            AnalysisFeatureSet2.CurrentChanged += AnalysisFeatures_CurrentChanged;

            // Start both lists with no current item, so the table opens with no feature
            // highlighted. Both handlers are already attached, so each reset raises CurrentChanged
            // and clears the other list too; with nothing selected that second clear has no
            // visible effect.
            AnalysisFeatures.MoveCurrentToPosition(-1);
            AnalysisFeatureSet2.MoveCurrentToPosition(-1);

            // Notify that the features have changed
            OnPropertyChanged(() => AnalysisFeatureSet2);
            OnPropertyChanged(() => AnalysisFeatures);
        }

        /// <summary>
        /// Handles the CurrentChanged event of the AnalysisFeatures control.
        /// When the current feature changes this clears the selection in the other list collection.
        /// This is done by determining which list collection has been changed.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void AnalysisFeatures_CurrentChanged(object sender, EventArgs e)
        {
            // If the event has been triggered by feature 1 then clear the selection of feature 2
            if (sender == AnalysisFeatures)
            {
                // Clearing this list raises CurrentChanged again with AnalysisFeatureSet2 as the
                // sender, which clears the first list and would undo the pick just made. This
                // holds only if a move to a position the view already has (-1 here) raises no
                // event, because that stops the handlers calling each other.
                AnalysisFeatureSet2.MoveCurrentToPosition(-1);
                // Return so that a change in the first list never falls through to the second
                // check.
                return;
            }

            // If the event has been triggered by feature 2 then clear the selection of feature 1
            if (sender == AnalysisFeatureSet2)
            {
                // This is the mirror of the case above: picking in the second list clears the
                // first, so at most one feature across both lists is current.
                AnalysisFeatures.MoveCurrentToPosition(-1);
            }
        }

        #endregion
    }
}
