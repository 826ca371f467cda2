/*
 * Builds the statistics page for one channel of a test, and rebuilds it at construction and
 * whenever a settings-change event arrives whose key contains "Units" or "Locale". Each rebuild,
 * in PopulateStatistics, refreshes the slope text, the labels, the test conditions and the
 * environment flag, reads the current units from the settings manager, runs the statistics
 * analysis again, and then rebuilds the feature list and the measurement tables from the fresh
 * results. The feature list and the tables depend on the units loaded earlier in that same pass.
 * Printing and the PDF view each create a new HTML print service over this view model, and Dispose
 * removes the event subscription.
 */
namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Data;
    using System.Windows.Input;
    using Infrastructure.Entities;
    using Infrastructure.Interfaces;
    using Infrastructure.Library.Events;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Model.Analysis;
    using Model.Constants;
    using Model.Interface;
    using Model.Test;
    using OxyPlot;
    using EvvaRel;
    using Services;
    using UnitService.Interface;

    /// <summary>
    /// The Meltazo Statistics Analysis ViewModel.
    /// </summary>
    public sealed class MeltazoStatisticsViewModel : EvvaRelViewModelBase, IViewModel, IDisposable, IPrintableView
    {
        /// <summary>
        /// Kept so that Dispose can unsubscribe from the same event it subscribed to.
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// The same object is exposed as Analyser, so after Analyse runs here UpdateFeatures reads
        /// its results through that property.
        /// </summary>
        private readonly MeltazoStatistics m_stats;
        private readonly SubscriptionToken m_subToken;
        /// <summary>
        /// Replaced with a new view on each rebuild rather than refilled.
        /// </summary>
        private ListCollectionView m_analysisFeatures;
        /// <summary>
        /// Read from the settings at construction and again on a units or locale change, and used
        /// to format the slope and the feature values.
        /// </summary>
        private CultureInfo m_curCulture;
        private string m_dataSlopeString = string.Empty;
        private DelegateCommand m_printCommand;
        private HtmlRenStatsPrintService m_printService;
        /// <summary>
        /// The base class keeps its own copy of this service in a private field, so this class
        /// stores it again for its own use.
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the MeltazoStatisticsViewModel class.
        /// </summary>
        /// <param name="test">The test document.</param>
        /// <param name="renStats">The Meltazo statistics object.</param>
        /// <param name="channelId">The channel Id.</param>
        /// <param name="evtAggregator">The event aggregator service.</param>
        /// <param name="stringService">The settings culture string service.</param>
        public MeltazoStatisticsViewModel(
            ITestDocument test,
            MeltazoStatistics renStats,
            string channelId,
            IEventAggregator evtAggregator,
            IStringService stringService)
            : base(channelId, test, stringService)
        {
            m_eventAggregator = evtAggregator;
            m_stats = renStats;
            m_stringService = stringService;
            // The subscription is made before the first population, so any settings change after
            // this point triggers a full rebuild.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            Analyser = renStats;
            // The culture has to be set before PopulateStatistics runs, because the slope text and
            // the features are formatted with it.
            m_curCulture = Infrastructure.Entities.SettingsManager.Instance.GetCurrentCulture();

            m_printCommand = new DelegateCommand(PrintTheDocument);
            ViewPdfCommand = new DelegateCommand(ViewPdfCommandHandler);

            PopulateStatistics();
        }

        /// <summary>
        /// Gets the analyser.
        /// </summary>
        public IAnalysisService Analyser
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the analysis features.
        /// </summary>
        public ICollectionView AnalysisFeatures
        {
            get
            {
                // Returns a different instance after each rebuild, so bound views only pick up the
                // new list through the change notification that UpdateFeatures raises.
                return m_analysisFeatures;
            }
        }

        /// <summary>
        /// Gets the description of the current characteristic.
        /// </summary>
        public ICharacteristicDescriptionProvider CharacteristicDescription
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets whether there is environment info in the test doc.
        /// </summary>
        public bool ContainsEnvironmentInfo
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the slope string.
        /// </summary>
        public string DataSlopeString
        {
            get
            {
                return m_dataSlopeString;
            }

            set
            {
                // GetSlopeString writes the backing field directly and raises this notification
                // itself, so it does not go through this setter.
                m_dataSlopeString = value;
                OnPropertyChanged(() => DataSlopeString);
            }
        }

        /// <summary>
        /// Gets the list of environmental measurements for the test
        /// </summary>
        public IList<TestEnvironmentDataModel> EnvironmentCondition
        {
            get
            {
                // Returns null until a rebuild has created the test conditions.
                if (TestConditions != null)
                {
                    return TestConditions.TestEnvironment;
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Gets or sets the graph model.
        /// </summary>
        public PlotModel GraphModel { get; set; }

        /// <summary>
        /// Gets the print command.
        /// </summary>
        public ICommand PrintCommand
        {
            get
            {
                return m_printCommand;
            }
        }

        /// <summary>
        /// Gets information about the run.
        /// </summary>
        public string RunInfo { get; private set; }

        /// <summary>
        /// Gets or sets the statistics tables.
        /// </summary>
        /// <value>
        /// The statistics tables.
        /// </value>
        public ObservableCollection<MeasurementTableViewModel> StatisticsTables { get; set; }

        /// <summary>
        /// Gets information about the test targets.
        /// </summary>
        public string Targets
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets test condition collection.
        /// </summary>
        public TestConditionsViewModel TestConditions
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the name for this particular view, ignoring any localization, to help architectural testing.
        /// </summary>
        public string ViewName
        {
            get
            {
                return "Meltazo anlaysis";
            }
        }

        /// <summary>
        /// Gets the view PDF command.
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Gets the rank of this analysis page with respect to the functions available on the toolbar.
        /// </summary>
        public int ViewRank
        {
            get
            {
                return 5;
            }
        }

        /// <summary>
        /// Disposes the object.
        /// </summary>
        public void Dispose()
        {
            m_printCommand = null;
            ViewPdfCommand = null;
            // Once unsubscribed, settings changes no longer call OnSettingsChanged on a disposed
            // instance.
            m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
        }

        /// <summary>
        /// Prints the active view document for the given information.
        /// </summary>
        /// <param name="path">Path to print the document to</param>
        public void Print(string path)
        {
            // Uses the print service's overload that takes an output path. The other two callers
            // pass the test, the channel and a flag instead.
            m_printService = new HtmlRenStatsPrintService(Test, Channel.Name, this, m_stringService);
            m_printService.Print(path);
        }

        /// <summary>
        /// Gets the straight-line removal string if the test is straight.
        /// </summary>
        private void GetSlopeString()
        {
            // Only straightness channels get slope text. For other channels the field keeps its
            // previous value, which is the empty string on the first pass.
            if (ChannelLibrary.IsStraightnessChannel(Channel.Name))
            {
                IUnit currentSlopeUnit = Infrastructure.Entities.SettingsManager.Instance.GetCurrentSlopeUnit();
                int currentSlopeUnitRes = Infrastructure.Entities.SettingsManager.Instance.SlopePrecision;

                // The channel's trend value is converted into the slope unit chosen in the
                // settings and formatted with the slope precision and the current culture. The
                // result is the localized label, a space, the number, another space and the unit
                // symbol.
                UnitService.Interface.Measurement openMeas = Test.Channels[Channel.Name].Trend.Value.ToUnit(currentSlopeUnit);
                m_dataSlopeString = m_stringService.GetSettingsCultureString("LblDataSlope") + " " + openMeas.ToString(currentSlopeUnitRes, m_curCulture) + " " + openMeas.Unit.Symbol;
                OnPropertyChanged(() => DataSlopeString);
            }
        }

        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            if (Test != null)
            {
                // This is a substring match, so any key that contains "Units" or "Locale" triggers
                // a rebuild. All other keys are ignored.
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    m_curCulture = Infrastructure.Entities.SettingsManager.Instance.GetCurrentCulture();
                    PopulateStatistics();
                }
            }
        }

        private void PopulateStatistics()
        {
            GetSlopeString();
            LoadStaticStrings();
            // The auto-property raises no notification by itself, so the next line raises it by
            // name.
            TestConditions = TestConditionsViewModel.CreateDefault(Test, (IEventAggregator)null);
            OnPropertyChanged("TestConditions");
            SetEnvrionmentalReadings();
            // This must run before UpdateFeatures and PopulateStatisticsTable, because both use
            // ErrorUnit, ErrorRes, TargetUnit and TargetRes. Setting AnalysisUnit here also
            // refreshes FeatureHeading.
            LoadCurrentUnits();

            // The analysis is run again on every rebuild, so changed settings reach the results
            // read just below.
            m_stats.Analyse(new AnalysisTestDocument() { TestDoc = Test as CalibrationTestDocument }, Channel.Name);

            UpdateFeatures(Analyser);
            PopulateStatisticsTable();
            OnPropertyChanged("StatisticsTables");
        }

        private void PopulateStatisticsTable()
        {
            // Clears and reuses the existing collection after the first pass, so views bound to
            // StatisticsTables keep the same instance.
            if (StatisticsTables != null)
            {
                StatisticsTables.Clear();
            }
            else
            {
                StatisticsTables = new ObservableCollection<MeasurementTableViewModel>();
            }

            string forwardLbl = string.Empty;
            string reverseLbl = string.Empty;
            forwardLbl = m_stringService.GetSettingsCultureString("ForwardDeviations");
            reverseLbl = m_stringService.GetSettingsCultureString("ReverseDeviations");
            // In a unidirectional test whose first run approaches in reverse, the first table
            // takes the reverse label even though it still shows ForwardStatistics. For example, a
            // reverse-only run yields a "ReverseDeviations (unit)" table followed by the summaries
            // table.
            if (Test.Method.TargetInfo.IsBidirectional == false)
            {
                if (Test.Result.Runs.First().ApproachDirection == ApproachDirectionKind.Reverse)
                {
                    forwardLbl = m_stringService.GetSettingsCultureString("ReverseDeviations");
                }
            }

            // Each table title is the localized label followed by the error unit name in
            // parentheses.
            MeasurementTableViewModel forwardStats = new MeasurementTableViewModel(string.Format("{0} ({1})", forwardLbl, ErrorUnit.Name), m_stats.ForwardStatistics, ErrorUnit, TargetUnit, ErrorRes, TargetRes);
            StatisticsTables.Add(forwardStats);

            // A reverse table is added only for bidirectional tests, so there are two tables in
            // total for unidirectional tests and three for bidirectional ones.
            if (Test.Method.TargetInfo.IsBidirectional)
            {
                MeasurementTableViewModel reverseStats = new MeasurementTableViewModel(string.Format("{0} ({1})", reverseLbl, ErrorUnit.Name), m_stats.ReverseStatistics, ErrorUnit, TargetUnit, ErrorRes, TargetRes);
                StatisticsTables.Add(reverseStats);
            }

            // The summaries table is always added last, whatever the direction.
            MeasurementTableViewModel summaries = new MeasurementTableViewModel(string.Format("{0} ({1})", m_stringService.GetSettingsCultureString("Summaries"), ErrorUnit.Name), m_stats.BidirStatistics, ErrorUnit, TargetUnit, ErrorRes, TargetRes);
            StatisticsTables.Add(summaries);
        }

        private void PrintTheDocument()
        {
            m_printService = new HtmlRenStatsPrintService(Test, Channel.Name, this, m_stringService);
            // Print passes false here, and the PDF handler passes true. That flag is the only
            // difference between the two calls.
            m_printService.Print(Test, Channel.Name, this, false);
        }

        private void SetEnvrionmentalReadings()
        {
            ContainsEnvironmentInfo = true;
            // The flag stays true whenever the environmental log has at least one entry.
            if (Test.Result.EnvironmentalLog.Count == 0)
            {
                ContainsEnvironmentInfo = false;
            }
        }

        private void UpdateFeatures(IAnalysisService analyser)
        {
            var arrayList = new ArrayList();

            // Each result is converted into the current error unit before its quantity is taken.
            // The result name serves both as the feature's key and as the key for its localized
            // display name.
            foreach (var kvp in analyser.AnalysisResult.Results)
            {
                var ms = kvp.Value.Value.ToUnit(ErrorUnit);
                arrayList.Add(
                    new AnalysisFeature(
                        kvp.Value.Name,
                        m_stringService.GetSettingsCultureString(kvp.Value.Name),
                        ErrorUnit,
                        ms.Quantity,
                        ErrorRes,
                        m_curCulture));
            }

            m_analysisFeatures = new ListCollectionView(arrayList);
            // Position -1 leaves the view with no current item, so no feature row starts out
            // selected.
            m_analysisFeatures.MoveCurrentToPosition(-1);
            OnPropertyChanged("AnalysisFeatures");
        }

        private void ViewPdfCommandHandler()
        {
            m_printService = new HtmlRenStatsPrintService(Test, Channel.Name, this, m_stringService);
            // Creates a fresh print service on each call, the same way Print and PrintTheDocument
            // do.
            m_printService.Print(Test, Channel.Name, this, true);
        }
    }
}
