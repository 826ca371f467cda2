#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows.Data;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    /// <summary>
    /// Base view model for plot and statistics analyses
    /// </summary>
    public class ViewModelBase : BindableBase
    {
        #region Readonly & Static Fields

        private readonly IStringService m_stringService;

        #endregion

        #region Fields

        private ListCollectionView m_analysisFeatures;
        private ListCollectionView m_analysisFeatSet2;
        private string m_analysisFeatSet2Heading;
        private string m_analysisFeatSet1PositiveHeading;
        private string m_analysisFeatSet1NegativeHeading;
        private string m_analysisFeatureSet1BidirectionalHeading;
        private string m_dataColumnHeaderName;

        #endregion

        #region Public Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ViewModelBase"/> class.
        /// </summary>
        /// <param name="test">The test.</param>
        /// <param name="channelName">The channel name.</param>
        /// <param name="isoPlot">The iso plot.</param>
        /// <param name="stringService">The string service object.</param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public ViewModelBase(ITestDocument test, string channelName, IAnalysisService isoPlot, IStringService stringService)
        {
            // The constructor rejects a null test, service or string service, but channelName is
            // not checked here; a name missing from test.Channels fails at the indexer below.
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(isoPlot, "isoPlot");
            Guard.ArgumentNotNull(stringService, "stringService");

            // These assignments must precede PopulateIsoResults, which reads Test, ChannelName,
            // AnalysisService and the string service through its helpers.
            Test = test;
            AnalysisService = isoPlot;
            ChannelName = channelName;

            this.m_stringService = stringService;
            // Counts are captured once at construction; UpdateFeatures re-reads the run counts
            // itself instead of using these.
            NumberOfTargets = Test.Method.TargetInfo.NumberOfTargets;
            ForwardRunCount = Test.Result.GetRuns(ApproachDirectionKind.Forward).Count;
            ReverseRunCount = Test.Result.GetRuns(ApproachDirectionKind.Reverse).Count;
            // Every value shown is formatted with this culture, so decimal separators follow the
            // user's settings rather than the thread culture.
            CurCulture = SettingsManager.Instance.GetCurrentCulture();

            Channel = test.Channels[channelName];

            // This is the virtual UpdateFeatures call path that the CA2214 suppression covers; an
            // override runs before the derived constructor body, so it must not rely on derived
            // fields set there.
            PopulateIsoResults();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the analysis features.
        /// </summary>
        /// <value>
        /// The analysis features.
        /// </value>
        public ICollectionView AnalysisFeatures
        {
            get
            {
                return m_analysisFeatures;
            }

            protected set
            {
                // A view that is not a ListCollectionView is stored as null, because the "as" cast
                // yields null for any other ICollectionView.
                m_analysisFeatures = value as ListCollectionView;
                OnPropertyChanged(() => AnalysisFeatures);
            }
        }

        /// <summary>
        /// Gets second analysis features set
        /// </summary>
        /// <value>
        /// The analysis features.
        /// </value>
        public ICollectionView AnalysisFeatureSet2
        {
            get
            {
                return m_analysisFeatSet2;
            }

            protected set
            {
                m_analysisFeatSet2 = value as ListCollectionView;
                OnPropertyChanged(() => AnalysisFeatureSet2);
            }
        }

        /// <summary>
        /// Gets the heading of the second analysis features set
        /// </summary>
        /// <value>
        /// The heading of the analysis features.
        /// </value>
        public string AnalysisFeatureSet2Heading
        {
            get
            {
                return m_analysisFeatSet2Heading;
            }

            set
            {
                m_analysisFeatSet2Heading = value;
                OnPropertyChanged(() => AnalysisFeatureSet2Heading);
            }
        }

        /// <summary>
        /// Gets the heading of the data column header.
        /// </summary>
        /// <value>
        /// The heading of the data column header.
        /// </value>
        public string DataColumnHeaderName
        {
            get
            {
                return m_dataColumnHeaderName;
            }

            set
            {
                m_dataColumnHeaderName = value;
                OnPropertyChanged(() => DataColumnHeaderName);
            }
        }

        /// <summary>
        /// Gets the analysis feature set1 positive heading.
        /// </summary>
        /// <value>
        /// The analysis feature set1 positive heading.
        /// </value>
        public string AnalysisFeatureSet1PositiveHeading
        {
            get
            {
                return m_analysisFeatSet1PositiveHeading;
            }

            set
            {
                m_analysisFeatSet1PositiveHeading = value;
                OnPropertyChanged(() => AnalysisFeatureSet1PositiveHeading);
            }
        }

        /// <summary>
        /// Gets the analysis feature set1 negative heading.
        /// </summary>
        /// <value>
        /// The analysis feature set1 negative heading.
        /// </value>
        public string AnalysisFeatureSet1NegativeHeading
        {
            get
            {
                return m_analysisFeatSet1NegativeHeading;
            }

            set
            {
                m_analysisFeatSet1NegativeHeading = value;
                OnPropertyChanged(() => AnalysisFeatureSet1NegativeHeading);
            }
        }

        /// <summary>
        /// Gets the analysis feature set1 bidirectional heading.
        /// </summary>
        /// <value>
        /// The analysis feature set1 bidirectional heading.
        /// </value>
        public string AnalysisFeatureSet1BidirectionalHeading
        {
            get
            {
                return m_analysisFeatureSet1BidirectionalHeading;
            }

            set
            {
                m_analysisFeatureSet1BidirectionalHeading = value;
                OnPropertyChanged(() => AnalysisFeatureSet1BidirectionalHeading);
            }
        }

        #endregion

        #region Protected Properties

        /// <summary>
        /// Gets or sets the test.
        /// </summary>
        /// <value>
        /// The test object.
        /// </value>
        protected ITestDocument Test { get; set; }

        /// <summary>
        /// Gets or sets the channel unit object.
        /// </summary>
        /// <value>
        /// The channel unit.
        /// </value>
        protected IUnit ChannelUnit { get; set; }

        /// <summary>
        /// Gets or sets the target unit object.
        /// </summary>
        /// <value>
        /// The target unit.
        /// </value>
        protected IUnit TargetUnit { get; set; }

        /// <summary>
        /// Gets or sets the name of the channel.
        /// </summary>
        /// <value>
        /// The name of the channel.
        /// </value>
        protected string ChannelName { get; set; }

        /// <summary>
        /// Gets or sets the channel object.
        /// </summary>
        /// <value>
        /// The channel object.
        /// </value>
        protected ChannelInfo Channel { get; set; }

        /// <summary>
        /// Gets or sets the feature list object.
        /// </summary>
        /// <value>
        /// The feature list.
        /// </value>
        protected ArrayList FeatureList { get; set; }

        /// <summary>
        /// Gets or sets the analysis service.
        /// </summary>
        /// <value>
        /// The analysis service.
        /// </value>
        protected IAnalysisService AnalysisService { get; set; }

        /// <summary>
        /// Gets or sets the measurement resolution.
        /// </summary>
        /// <value>
        /// The measurement resolution.
        /// </value>
        protected int MeasurementResolution { get; set; }

        /// <summary>
        /// Gets or sets the target resolution.
        /// </summary>
        /// <value>
        /// The target resolution.
        /// </value>
        protected int TargetResolution { get; set; }

        /// <summary>
        /// Gets or sets the number of targets.
        /// </summary>
        /// <value>
        /// The number of targets.
        /// </value>
        protected int NumberOfTargets { get; set; }

        /// <summary>
        /// Gets or sets the forward run count.
        /// </summary>
        /// <value>
        /// The forward run count.
        /// </value>
        protected int ForwardRunCount { get; set; }

        /// <summary>
        /// Gets or sets the reverse run count.
        /// </summary>
        /// <value>
        /// The reverse run count.
        /// </value>
        protected int ReverseRunCount { get; set; }

        /// <summary>
        /// Gets or sets the culture information.
        /// </summary>
        /// <value>
        /// The culture information.
        /// </value>
        protected CultureInfo CurCulture { get; set; }

        /// <summary>
        /// Gets or sets the results.
        /// </summary>
        /// <value>
        /// The results.
        /// </value>
        protected IDictionary<string, IAnalysisFeature> Results { get; set; }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the StringService instance from the Common Assembly
        /// </summary>
        public IStringService StringService
        {
            get
            {
                return this.m_stringService;
            }
        }

        #endregion

        /// <summary>
        /// Populates the iso results.
        /// </summary>
        protected void PopulateIsoResults()
        {
            // Units must load first: SetStaticText puts ChannelUnit.Symbol into every heading and
            // UpdateFeatures converts every value to ChannelUnit.
            LoadCurrentUnits();

            SetStaticText();

            // Results must be assigned before UpdateFeatures, which indexes it by key.
            Results = AnalysisService.AnalysisResult.Results;

            // UpdateFeatures replaces both collection views and raises change notifications for
            // them.
            UpdateFeatures();
        }

        /// <summary>
        /// Sets UI and print static text.
        /// </summary>
        void SetStaticText()
        {
            DataColumnHeaderName = this.m_stringService.GetSettingsCultureString("LblName");
            // Each heading ends with the unit symbol in brackets; for a unit whose symbol is "mm"
            // the positive heading reads "(+) [mm]".
            AnalysisFeatureSet2Heading = this.m_stringService.GetSettingsCultureString("LblValue") + " [" + ChannelUnit.Symbol + "]";
            AnalysisFeatureSet1PositiveHeading = "(+)" + " [" + ChannelUnit.Symbol + "]";
            AnalysisFeatureSet1NegativeHeading = "(-)" + " [" + ChannelUnit.Symbol + "]";
            AnalysisFeatureSet1BidirectionalHeading = this.m_stringService.GetSettingsCultureString("LblBidirectional") + " [" + ChannelUnit.Symbol + "]";
        }

        /// <summary>
        /// Loads the current units.
        /// </summary>
        void LoadCurrentUnits()
        {
            int measurementResolution;
            // The out value is the number of decimal places passed to ToString for every value
            // shown by this view model.
            ChannelUnit = SettingsManager.Instance.GetMeasurementUnit(Test.Channels[ChannelName], out measurementResolution);
            MeasurementResolution = measurementResolution;

            int targetResolution;
            TargetUnit = SettingsManager.Instance.GetLocalTargetUnit(Test, out targetResolution);
            TargetResolution = targetResolution;
        }

        /// <summary>
        /// Updates the features.
        /// </summary>
        protected virtual void UpdateFeatures()
        {
            // The results dictionary is keyed by feature name plus " +" or " -" for one direction,
            // and by the bare name for the bidirectional value.
            bool isBidirectional = Test.Method.TargetInfo.IsBidirectional;
            int numRuns = Test.Method.TargetInfo.NumberOfRuns;
            int forwardCount = Test.Result.GetRuns(ApproachDirectionKind.Forward).Count;
            int reverseCount = Test.Result.GetRuns(ApproachDirectionKind.Reverse).Count;

            FeatureList = new ArrayList();
            ArrayList analysisFeatSet1 = new ArrayList();
            ArrayList analysisFeatSet2 = new ArrayList();
            FeatureViewModel fOverallAccuracy = new FeatureViewModel { Name = this.m_stringService.GetSettingsCultureString("OverallAccuracy") };
            FeatureViewModel fResPosErrors = new FeatureViewModel { Name = this.m_stringService.GetSettingsCultureString("RepeatabilityR") };
            FeatureViewModel fMaxReversal = new FeatureViewModel { Name = this.m_stringService.GetSettingsCultureString("SysDevE") };

            // A direction's keys are read only when that direction has runs, so its values stay
            // null when it has none.
            if (forwardCount > 0)
            {
                // Every value goes through the same chain: convert to the channel unit, then
                // format with MeasurementResolution decimals in CurCulture.
                fOverallAccuracy.ForwardValue = Results["OverallAccuracy +"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                fResPosErrors.ForwardValue = Results["RepeatabilityR +"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                fMaxReversal.ForwardValue = Results["SysDevE +"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            }

            if (reverseCount > 0)
            {
                fOverallAccuracy.ReverseValue = Results["OverallAccuracy -"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                fResPosErrors.ReverseValue = Results["RepeatabilityR -"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                fMaxReversal.ReverseValue = Results["SysDevE -"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            }

            // Bidirectional values are read only when the method is bidirectional; otherwise that
            // column stays null.
            if (isBidirectional)
            {
                fOverallAccuracy.BidirectionalValue = Results["OverallAccuracy"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                fResPosErrors.BidirectionalValue = Results["RepeatabilityR"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                fMaxReversal.BidirectionalValue = Results["SysDevE"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            }

            // The three rows always appear in this order in both the print list and the first
            // table, even when all their values are empty.
            FeatureList.Add(fOverallAccuracy);
            analysisFeatSet1.Add(fOverallAccuracy);
            FeatureList.Add(fResPosErrors);
            analysisFeatSet1.Add(fResPosErrors);
            FeatureList.Add(fMaxReversal);
            analysisFeatSet1.Add(fMaxReversal);
            // With a single run, accuracy and repeatability are blanked in every column after they
            // were filled; the systematic deviation row keeps its values.
            if (numRuns == 1)
            {
                fOverallAccuracy.ForwardValue = string.Empty;
                fOverallAccuracy.ReverseValue = string.Empty;
                fOverallAccuracy.BidirectionalValue = string.Empty;

                fResPosErrors.ForwardValue = string.Empty;
                fResPosErrors.ReverseValue = string.Empty;
                fResPosErrors.BidirectionalValue = string.Empty;
            }

            // This must run after the three shared rows, so that FeatureList holds the
            // bidirectional-only rows after them.
            AddingFeatureSetWhenModeIsBiDirectional(isBidirectional, analysisFeatSet2);

            AnalysisFeatureEventHandlers(analysisFeatSet1, analysisFeatSet2);
        }

        /// <summary>
        /// Analysis feature event handlers.
        /// </summary>
        /// <param name="featSet1">The feat set1.</param>
        /// <param name="featSet2">The feat set2.</param>
        private void AnalysisFeatureEventHandlers(ArrayList featSet1, ArrayList featSet2)
        {
            // The fields are set directly instead of through the protected setters, so the
            // notifications are raised once at the end, after selection is cleared.
            this.m_analysisFeatures = new ListCollectionView(featSet1);
            this.m_analysisFeatSet2 = new ListCollectionView(featSet2);

            // Both views share one handler so that selecting a row in one table clears the
            // selection in the other.
            this.m_analysisFeatures.CurrentChanged += this.m_analysisFeatures_CurrentChanged;
            this.m_analysisFeatSet2.CurrentChanged += this.m_analysisFeatures_CurrentChanged;

            // Instructing ListView to remove focus of the controls by making invalid selected item.
            this.m_analysisFeatures.MoveCurrentToPosition(-1);
            // Position -1 leaves no current item, so neither table starts with a row selected.
            this.m_analysisFeatSet2.MoveCurrentToPosition(-1);

            OnPropertyChanged(() => AnalysisFeatureSet2);
            OnPropertyChanged(() => AnalysisFeatures);
        }

        /// <summary>
        /// Adding feature set when mode is bi directional.
        /// </summary>
        /// <param name="isBidir">if set to <c>true</c> [is bidir].</param>
        /// <param name="featSet2">The feat set2.</param>
        private void AddingFeatureSetWhenModeIsBiDirectional(bool isBidir, ArrayList featSet2)
        {
            // The reversal, mean reversal and mean deviation rows exist only for bidirectional
            // tests; otherwise the second set stays empty.
            if (isBidir)
            {
                // Only the bidirectional column is filled for these rows, and the forward and
                // reverse columns are empty strings rather than null.
                FeatureViewModel fReversal = new FeatureViewModel
                {
                    Name = this.m_stringService.GetSettingsCultureString("LblReversal") + " (B)",
                    ForwardValue = string.Empty,
                    ReverseValue = string.Empty,
                    BidirectionalValue =
                        Results["LblReversal"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution,
                            CurCulture)
                };

                FeatureList.Add(fReversal);
                featSet2.Add(fReversal);

                FeatureViewModel fMeanReversal = new FeatureViewModel
                {
                    Name = this.m_stringService.GetSettingsCultureString("MeanReversal"),
                    ForwardValue = string.Empty,
                    ReverseValue = string.Empty,
                    BidirectionalValue =
                        Results["MeanReversal"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture)
                };

                FeatureList.Add(fMeanReversal);
                featSet2.Add(fMeanReversal);

                FeatureViewModel fMeanDeviation = new FeatureViewModel
                {
                    Name = this.m_stringService.GetSettingsCultureString("MeanDeviation"),
                    ForwardValue = string.Empty,
                    ReverseValue = string.Empty,
                    BidirectionalValue =
                        Results["MeanDeviation"].Value.ToUnit(ChannelUnit).ToString(MeasurementResolution,
                            CurCulture)
                };

                FeatureList.Add(fMeanDeviation);
                featSet2.Add(fMeanDeviation);
            }
        }

        /// <summary>
        /// Handles the CurrentChanged event of the m_analysisFeatures control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void m_analysisFeatures_CurrentChanged(object sender, EventArgs e)
        {
            // Moving the other view to -1 raises CurrentChanged on it as well; the handler then
            // moves this view to -1, and because its position does not change, the exchange stops
            // after one round.
            if (sender == this.m_analysisFeatures)
            {
                this.m_analysisFeatSet2.MoveCurrentToPosition(-1);
            }
            else if (sender == this.m_analysisFeatSet2)
            {
                this.m_analysisFeatures.MoveCurrentToPosition(-1);
            }
        }

        /// <summary>
        /// Modify printing model - Can be overridden in derived classes
        /// </summary>
        /// <param name="printModel">IsoBasePrintModel type</param>
        protected virtual void ModifyPrintModel(IsoBasePrintModel printModel)
        {
            // Do Nothing
        }
    }
}
