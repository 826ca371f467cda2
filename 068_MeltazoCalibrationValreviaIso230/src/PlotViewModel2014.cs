/*
 * Specializes the 2006 plot view model for the 2014 edition. Two factories build an instance and
 * initialize it without or with the triplet plot, disposing it and rethrowing if initialization
 * fails. The overridden UpdateFeatures hands the test, results and channel to
 * AnalysisFeatureService. It then wraps the two returned feature sets in collection views whose
 * selections are kept apart and raises property change for both.
 */
using System;
using System.Collections;
using System.Linq.Expressions;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Iso230V2006ViewModels = Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels;

namespace Meltazo.Calibration.Valrevia.Iso230_2_2014
{
    public class PlotViewModel2014 : Iso230V2006ViewModels.PlotViewModel
    {
        #region Public Constructors

        public PlotViewModel2014(ITestDocument test, string channelName, IAnalysisService isoPlot, IEventAggregator eventAggregator, string id, IStringService stringService)
            : base(test, channelName, isoPlot, eventAggregator, id ,stringService)
        {
        }

        #endregion Public Constructors

        #region Public Methods and Operators


        /// <summary>
        /// factory method.
        /// </summary>
        /// <param name="test">test param</param>
        /// <param name="channelName">channel name param</param>
        /// <param name="isoPlot">iso plot param</param>
        /// <param name="eventAggregator">event aggregator param</param>
        /// <param name="id">id param</param>
        /// <returns>returns a plotview model instance</returns>
        public static PlotViewModel2014 CreateDefault(ITestDocument test, string channelName, IAnalysisService isoPlot, IEventAggregator eventAggregator, string id, IStringService stringService)
        {
            // Initialize(false) gives the plain graph; CreateWithTripletPlot differs only by
            // passing true.
            var instance = new PlotViewModel2014(test, channelName, isoPlot, eventAggregator, id, stringService);
            try
            {
                instance.Initialize(false);
                return instance;
            }
            catch (Exception)
            {
                // The half-built instance is disposed before the original exception is rethrown
                // with its stack trace intact, so callers never receive it.
                instance.Dispose(true);
                throw;
            }
        }

        /// <summary>
        /// factory method.
        /// </summary>
        /// <param name="test">test param</param>
        /// <param name="channelName">channel name param</param>
        /// <param name="isoPlot">iso plot param</param>
        /// <param name="eventAggregator">event aggregator param</param>
        /// <param name="id">id param</param>
        /// <returns>returns a plotview model instance loaded with triplet plot </returns>
        public static Iso230V2006ViewModels.PlotViewModel CreateWithTripletPlot(ITestDocument test, string channelName, IAnalysisService isoPlot, IEventAggregator eventAggregator, string id, IStringService stringService)
        {
            var instance = new PlotViewModel2014(test, channelName, isoPlot, eventAggregator, id, stringService);
            try
            {
                instance.Initialize(true);
                return instance;
            }
            catch (Exception)
            {
                instance.Dispose(true);
                throw;
            }
        }
        #endregion Public Methods and Operators

        #region Methods

        /// <summary>
        /// Replaces FeatureList and builds two new sets on every call, so rows from a previous
        /// update are not kept. AnalysisFeatures takes the common rows and AnalysisFeatureSet2 the
        /// bidirectional ones.
        /// </summary>
        protected override void UpdateFeatures()
        {
            // create feature set one
            FeatureList = new ArrayList();
            var featSet1 = new ArrayList();
            var featSet2 = new ArrayList();
            AnalysisFeatureService.UpdateFeatures(Test, StringService, Results, ChannelName, FeatureList, ref featSet1, ref featSet2);
            SetAnalysisFeaturesDetails(featSet1, featSet2);
        }

        private void SetAnalysisFeaturesDetails(ArrayList featSet1, ArrayList featSet2)
        {
            // Each view wraps the ArrayList directly, so rows are shown in the order
            // AnalysisFeatureService added them.
            AnalysisFeatures = new System.Windows.Data.ListCollectionView(featSet1);
            AnalysisFeatureSet2 = new System.Windows.Data.ListCollectionView(featSet2);
            AnalysisFeatures.CurrentChanged += AnalysisFeatures_CurrentChanged;
            AnalysisFeatureSet2.CurrentChanged += AnalysisFeatures_CurrentChanged;
            // A ListCollectionView starts with its first item current, and moving to -1 leaves
            // both tables with nothing selected. The handlers are attached before this, so these
            // moves also pass through AnalysisFeatures_CurrentChanged.
            AnalysisFeatures.MoveCurrentToPosition(-1);
            AnalysisFeatureSet2.MoveCurrentToPosition(-1);

            // specify the properties that have changed
            OnPropertyChanged(() => AnalysisFeatureSet2);
            OnPropertyChanged(() => AnalysisFeatures);
        }

        /// <summary>
        /// A new current item in one view moves the other view to position -1, so normally only one
        /// table shows a selection. Senders other than the two views are ignored.
        /// </summary>
        private void AnalysisFeatures_CurrentChanged(object sender, EventArgs e)
        {
            if (sender == AnalysisFeatures)
            {
                AnalysisFeatureSet2.MoveCurrentToPosition(-1);
                return;
            }
            if (sender == AnalysisFeatureSet2)
            {
                AnalysisFeatures.MoveCurrentToPosition(-1);
                return;
            }
        }
        #endregion Methods
    }
}
