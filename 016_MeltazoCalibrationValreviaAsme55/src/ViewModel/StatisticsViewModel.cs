/*
 * Builds the forward, reverse and summary statistics tables and the headline analysis features for
 * one channel of a test from an ASME 554 plot analysis that has already been run. It also turns
 * the same data into an HTML print model, which can be printed, previewed as PDF or saved to a
 * folder. The constructor validates the test, subscribes to settings changes and calls
 * PopulateAsmeStats, which loads the current units and resolutions, rebuilds the column lists and
 * then formats the feature values. A units or locale change reruns that same chain. The print row
 * builders read the column lists by fixed positions, so the layout in PopulateStatisticalTables
 * and the indexes in GetForwardStatsData, GetReverseStatsData and GetSummary must change together.
 * Dispose removes the settings subscription.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Prism.Mvvm;
using Meltazo.Calibration.Valrevia.Asme554.Analysis;
using Meltazo.Calibration.Valrevia.Asme554.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Asme554.ViewModel
{
    /// <summary>
    /// Contains statistical information of ASME 1 and ASME 2 test based on the plot performance reading.
    /// </summary>
    public class StatisticsViewModel : BindableBase, IDisposable, IPrintableView
    {
        #region Private members

        /// <summary>
        /// View over m_featureList that the UI binds to; UpdateFeatures replaces it with a new view
        /// rather than editing it.
        /// </summary>
        private ListCollectionView m_analysisFeatures;
        /// <summary>
        /// Forward table columns in a fixed order: targets at 0, one column per run at 1..N, then
        /// mean, standard deviation, mean+3s and mean-3s at N+1..N+4. GetForwardStatsData reads
        /// them by these positions.
        /// </summary>
        private List<MeasurementTableColumn> m_forwardStatistics;
        /// <summary>
        /// Same column layout as m_forwardStatistics but for the reverse direction; it stays empty
        /// when the test is unidirectional.
        /// </summary>
        private List<MeasurementTableColumn> m_reverseStatistics;
        /// <summary>
        /// Summary columns are targets and FwRep, then BwRep and BidiRep for bidirectional tests
        /// only, then FwMean, then BwMean and reversal for bidirectional tests only. That gives
        /// seven columns for a bidirectional test or three for a unidirectional one.
        /// </summary>
        private List<MeasurementTableColumn> m_summaryStatistics;

        /// <summary>
        /// Tables shown in the view, in the order forward, reverse (bidirectional only), summary;
        /// each rebuild assigns a new collection so bindings receive a property change.
        /// </summary>
        private ObservableCollection<MeasurementTableViewModel> m_statisticsTables;

        /// <summary>
        /// Supplies every statistic series and the analysis results; this class only reads them and
        /// never recomputes them.
        /// </summary>
        private Asme554PlotAnalysis m_asmeAnalyser;

        /// <summary>
        /// Channel looked up once in the constructor and used for the print titles; other methods
        /// look the channel up again by m_channelName.
        /// </summary>
        private ChannelInfo m_channel;

        private string m_channelName;

        /// <summary>
        /// Culture used to format every value in the tables, features and print rows; it is
        /// refreshed when a units or locale setting changes.
        /// </summary>
        private CultureInfo m_curCulture;

        /// <summary>
        /// Decimal resolution returned with the measurement unit; it formats deviations, run values
        /// and features.
        /// </summary>
        private int m_errorRes;

        /// <summary>
        /// Kept so Dispose can unsubscribe from the same SettingsChangedEvent that the constructor
        /// subscribed to.
        /// </summary>
        private IEventAggregator m_eventAggregator;

        /// <summary>
        /// Backing list of NameValuePair items for AnalysisFeatures, rebuilt on every call to
        /// UpdateFeatures.
        /// </summary>
        private ArrayList m_featureList;

        /// <summary>
        /// Subscription token for settings change subscription
        /// </summary>
        private SubscriptionToken m_subToken;

        /// <summary>
        /// Slope precision.
        /// </summary>
        private int m_slopePrecision;

        /// <summary>
        /// Slope unit.
        /// </summary>
        private IUnit m_slopeUnit;

        /// <summary>
        /// Target unit.
        /// </summary>
        private IUnit m_targetUnit;

        /// <summary>
        /// The target accuracy resolution.
        /// </summary>
        private int m_targRes;

        /// <summary>
        /// The test that has an associated channel that needs statistical information.
        /// </summary>
        private ITestDocument m_test;

        /// <summary>
        /// The provider for localisable strings
        /// </summary>
        private IStringService m_stringService;

        #endregion Private members

        #region Constructors

        /// <summary>
        /// The StatisticsViewModel constructor.
        /// </summary>
        /// <param name="test">The loaded test.</param>
        /// <param name="channelName">The name of the channel for which we want the statistical information.</param>
        /// <param name="asmeAnalyses">The asme analyser used in the analysis.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="stringService">The localised string provider</param>
        public StatisticsViewModel(ITestDocument test, string channelName, Asme554PlotAnalysis asmeAnalyses, IEventAggregator eventAggregator, IStringService stringService)
        {
            // The guards run before any member is assigned, so a missing argument fails with its
            // parameter name and leaves no half-built state.
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }
            if (eventAggregator == null)
            {
                throw new ArgumentNullException("eventAggregator");
            }
            if (stringService == null)
            {
                throw new ArgumentNullException("stringService");
            }

            m_asmeAnalyser = asmeAnalyses;
            m_test = test;
            m_channelName = channelName;
            m_channel = test.Channels[m_channelName];
            // The string service is assigned before ValidateTest because the validation message is
            // read through it.
            m_stringService = stringService;
            // Validation can throw before the settings subscription is made, so a rejected test
            // leaves no handler registered on the event aggregator.
            this.ValidateTest();

            this.m_eventAggregator = eventAggregator;
            // The returned token is the handle Dispose passes to Unsubscribe to detach
            // OnSettingsChanged.
            this.m_subToken = this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            // The culture must be set before PopulateAsmeStats, which formats the feature values
            // with it.
            this.m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            // Builds the tables and features once at construction. Both commands created
            // afterwards lead into PrintDoc.
            PopulateAsmeStats();
            PrintCommand = new DelegateCommand(new Action(this.PrintHandler));
            ViewPdfCommand = new DelegateCommand(new Action(this.PrintPreviewHandler));
        }
        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets or sets the list collection of the view for the analysis features.
        /// </summary>
        public ListCollectionView AnalysisFeatures
        {
            get { return m_analysisFeatures; }
            set
            {
                m_analysisFeatures = value;
                // Notifies bindings because UpdateFeatures swaps in a whole new view.
                OnPropertyChanged(() => AnalysisFeatures);
            }
        }

        /// <summary>
        /// Gets the header name for the reading data name column
        /// </summary>
        public string DataColumnHeaderName
        {
            // Read on every access, so after a locale change the notification raised in
            // OnSettingsChanged makes the view fetch the string in the new culture.
            get { return m_stringService.GetSettingsCultureString("LblName"); }
        }

        /// <summary>
        /// Gets the header column name for the statistical readings value.
        /// </summary>
        public string FeatureHeading
        {
            get
            {
                // When no unit is known the heading is just the localised value label. Otherwise
                // the unit symbol is appended in brackets, for example ' [mm]' for a unit whose
                // symbol is mm.
                if (Unit != null)
                {
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + Unit.Symbol + "]";
                }

                return m_stringService.GetSettingsCultureString("LblValue");
            }
        }

        /// <summary>
        /// Gets the results of the analysis
        /// </summary>
        private IDictionary<string, IAnalysisFeature> Results { get; set; }

        /// <summary>
        /// Gets or sets the output output file name for the view when created.
        /// Uses the temporary output path if not set.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets the PDF print command
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets a tuple collection of all the associated statistical tables applied with the statistical information that was calculated. This comprises of the forward and reverse
        /// table data.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public ObservableCollection<MeasurementTableViewModel> StatisticsTables
        {
            get
            {
                return m_statisticsTables;
            }

            set
            {
                m_statisticsTables = value;
                // PopulateStatisticalTables assigns a new collection instead of clearing the old
                // one, and this notification is what refreshes the bound view.
                OnPropertyChanged(() => StatisticsTables);
            }
        }

        /// <summary>
        /// Value of the comment that has been entered at the top of the statistics table.
        /// </summary>
        public string TestNotesValue { get; private set; }

        /// <summary>
        /// Gets the unit value for the measurement value.
        /// </summary>
        public IUnit Unit { get; private set; }

        /// <summary>
        /// Gets the PDF view command
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Prints the data to the path specified.
        /// </summary>
        /// <param name="path">Where the output files should be saved.</param>
        public void Print(string path)
        {
            ChannelInfo channel;
            int errorRes;
            channel = m_test.Channels[m_channelName];
            SettingsManager.Instance.GetMeasurementUnit(channel, out errorRes);
            int targRes;
            IUnit targetUnit;
            // The target unit supplies the symbol printed for the target column.
            targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out targRes);
            string xmlFilePath = path + "\\ASME_554_Stats_Print.xml";
            string xsltpath = "ASME_554_StatsPrint.xslt";
            string expectedOutput = path + "\\ASME_554_Stats_Print.html";

            // The document is built from the stylesheet, the intermediate XML path and the HTML
            // output path inside the caller's folder. Unlike PrintDoc, this method only creates
            // the HTML and neither prints nor opens a preview.
            PrintDocument<AsmeStatsPrinting> printDocument =
                new PrintDocument<AsmeStatsPrinting>(xsltpath, xmlFilePath, expectedOutput);
            // Header data, notes, equipment and the formatted analysis features are filled first;
            // the per-target rows are added below.
            AsmeStatsPrinting printData = this.GetAsmeStatsPrintModelData();
            // Rows are added only when the analysis result's info is an Asme554PlotAnalysis.
            // Otherwise the print model carries the header data and features but no deviation or
            // summary rows.
            if (this.m_asmeAnalyser.AnalysisResult.AnalysisInfo is Asme554PlotAnalysis)
            {
                printData.TargetUnit = targetUnit.Symbol;
                printData.ForwardDeviations = new List<StatsData>();

                // One pass per target index adds a forward row, then a reverse row when the test
                // is bidirectional, then a summary row. Every column list must therefore hold at
                // least NumberOfTargets values; for example, 11 targets means indexes 0 to 10 in
                // every column.
                for (int index = 0; index < m_test.Method.TargetInfo.NumberOfTargets; index++)
                {
                    StatsData row = this.GetForwardStatsData(index);

                    printData.ForwardDeviations.Add(row);

                    if (m_test.Method.TargetInfo.IsBidirectional)
                    {
                        StatsData revRow = this.GetReverseStatsData(index);

                        printData.ReverseDeviations.Add(revRow);

                    }

                    Summary summaryData = this.GetSummary(index);

                    printData.Summaries.Add(summaryData);

                }
            }

            // ChannelName here is the channel's stored display name, while the title runs the same
            // name through DecodeChannelNamesToIsoStandard.
            printDocument.Header = new PrintDocumentHeader
            {
                Title =
                    $"{m_asmeAnalyser.Name} - {m_asmeAnalyser.Year} Statistics Table : {SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName)}",
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = $"{m_test.Name}   {m_test.Method.Title}",
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                //add the channel line
                ChannelName = m_test.Channels[m_channelName].DisplayName
            };

            // Create Html
            printDocument.CreateHtml(printData, PrintLayout.Portrait);
            //used to tell the sheet to print in portrait or landscape
            System.IO.File.Create(path + "\\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Dispose of resources.
        /// </summary>
        public void Dispose()
        {
            // Routes to Dispose(true) and then suppresses finalisation.
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose resources
        /// </summary>
        /// <param name="disposing">true if disposing.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Clearing the commands lets a bound view release them. Unsubscribing stops
                // OnSettingsChanged from rebuilding tables for a disposed view model.
                this.PrintCommand = null;
                this.ViewPdfCommand = null;
                this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(this.m_subToken);
            }
        }

        /// <summary>
        /// Setup the Print data model.
        /// </summary>
        /// <returns>Our Print model.</returns>
        private AsmeStatsPrinting GetAsmeStatsPrintModelData()
        {
            ChannelInfo channel;
            IMachineInfo machine;
            string slopeRemoved;
            string axisName;
            AsmeStatsPrinting printModel;
            string ver;
            string entryFile;

            channel = m_test.Channels[m_channelName];
            machine = m_test.AxesUnderTest.Machine;
            slopeRemoved = "";
            // SlopeRemoved stays an empty string when the channel has no trend. With a trend, the
            // value is converted to the slope unit and rounded to SlopePrecision places; for
            // example, 0.01234 in that unit with precision 3 prints as 0.012 followed by the unit
            // symbol.
            if (channel.Trend.HasValue)
            {
                Measurement temp = channel.Trend.Value;
                temp = temp.ToUnit(m_slopeUnit);
                slopeRemoved = Math.Round(temp.Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            axisName = m_test.AxesUnderTest.Name;
            // TestNotesValue is set here as a side effect, so the property reflects the last print
            // model built rather than the state at construction.
            this.TestNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);

            // AnalysisUnit and AnalysisUnitName read Unit, which relies on LoadCurrentUnits having
            // run through PopulateAsmeStats in the constructor. CommentExistence is true for any
            // non-null notes, including an empty string.
            printModel = new AsmeStatsPrinting
            {
                AnalysisName = this.m_asmeAnalyser.Name + " _ " + this.m_asmeAnalyser.Year,
                MachineName = machine.Name,
                TestNotes = this.TestNotesValue,
                CommentExistence = this.TestNotesValue != null,
                SerialNumber = machine.SerialNumber,
                TestDateValue = this.m_test.Date,
                AxisName = axisName,
                CharacteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName),
                AnalysisUnit = this.Unit.ToString(),
                AnalysisUnitName = this.Unit.Name,
                SlopeRemoved = slopeRemoved,
                IsBidirectional = m_test.Method.TargetInfo.IsBidirectional,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath
            };

            // Equipment items are appended to the model's own TestEquipment list.
            PopulateTestEquipment(printModel);
            // ver starts as unidir and switches to bidir only for bidirectional targets. For
            // example, 5 bidirectional runs give RunInfo of '5 ', then the run sequence kind name,
            // then ' bidir'.
            ver = "unidir";
            // RunInfo and Targets are filled only when TargetInfo is present.
            if (m_test.Method.TargetInfo != null)
            {
                if (m_test.Method.TargetInfo.IsBidirectional)
                {
                    ver = "bidir";
                }

                printModel.RunInfo = m_test.Method.TargetInfo.NumberOfRuns + " " + m_test.Method.TargetInfo.RunSequenceKind.ToString() + " " + ver;
                printModel.Targets = m_test.Method.TargetInfo.NumberOfTargets + " " + m_test.Method.TargetInfo.TargetSequenceKind.ToString();
            }

            // LogoPath points at logo.gif in the application folder, separate from CompanyLogo,
            // which comes from the settings.
            entryFile = AssemblyInformationProvider.GetApplicationPath();
            printModel.LogoPath = entryFile + "\\logo.gif";
            // Features are formatted with Unit, m_errorRes and m_curCulture as they stand at print
            // time.
            printModel.AnalysisFeatures = this.GetPrintFeatures();

            return printModel;
        }

        /// <summary>
        /// Gets the PDF feature data to display under the plot.
        /// </summary>
        /// <param name="targetIndex">Index of plot points.</param>
        /// <returns>The stat data to display.</returns>
        private StatsData GetForwardStatsData(int targetIndex)
        {
            // Lookup the units
            ChannelInfo channel = m_test.Channels[m_channelName];
            // The unit and both resolutions are fetched from the settings on every call rather
            // than taken from the cached fields.
            IUnit unit = SettingsManager.Instance.GetMeasurementUnit(channel, out var accuracyResolution);
            IUnit targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out var targetAccuracyResolution);
            // colForOffset is NumberOfRuns + 5, one past the last column. For example, 3 runs give
            // 8, which puts the mean at 4, the standard deviation at 5, mean+3s at 6 and mean-3s
            // at 7, matching the order built in PopulateStatisticalTables.
            var colForOffset = m_test.Method.TargetInfo.NumberOfRuns + 5;
            var noRuns = m_test.Method.TargetInfo.NumberOfRuns;
            // Index is 1-based for display, so target index 0 prints as '1'.
            var row = new StatsData
            {
                Index = (targetIndex + 1).ToString()
            };
            // Targets are converted with the target unit and target resolution; every other column
            // uses the channel's measurement unit.
            row.Target = m_forwardStatistics[0].Values[targetIndex].ToUnit(targetUnit).ToString(targetAccuracyResolution, m_curCulture);
            row.Mean = m_forwardStatistics[colForOffset - 4].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.StdDeviation = m_forwardStatistics[colForOffset - 3].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.MeanAdd3s = m_forwardStatistics[colForOffset - 2].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.MeanSub3s = m_forwardStatistics[colForOffset - 1].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            // Run columns sit at positions 1..NumberOfRuns. StatsData takes at most five run
            // strings here: with fewer runs the remaining Run fields stay unset, and columns after
            // the fifth run are not copied.
            row.Run1 = m_forwardStatistics[1].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);

            if (noRuns > 1)
            {
                row.Run2 = m_forwardStatistics[2].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            if (noRuns > 2)
            {
                row.Run3 = m_forwardStatistics[3].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            if (noRuns > 3)
            {
                row.Run4 = m_forwardStatistics[4].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            if (noRuns > 4)
            {
                row.Run5 = m_forwardStatistics[5].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            return row;
        }

        /// <summary>
        /// Gets the PDF features.
        /// </summary>
        /// <returns>A collection of analysis features.</returns>
        private List<FormattedReading> GetPrintFeatures()
        {
            List<FormattedReading> itemList = new List<FormattedReading>();

            // Walks the analyser's full result dictionary, whereas UpdateFeatures picks only named
            // entries. Each key is also the lookup key for its localised label.
            foreach (KeyValuePair<string, IAnalysisFeature> result in m_asmeAnalyser.AnalysisResult.Results)
            {
                itemList.Add(new FormattedReading
                {
                    Name = this.m_stringService.GetSettingsCultureString(result.Key),
                    FormattedValue = result.Value.Value.ToUnit(Unit).ToString(m_errorRes, m_curCulture)
                });
            }

            return itemList;
        }

        /// <summary>
        /// Gets the PDF reverse stats.
        /// </summary>
        /// <param name="targetIndex">Index of plot points.</param>
        /// <returns>The stat data to display.</returns>
        private StatsData GetReverseStatsData(int targetIndex)
        {
            // Lookup the units
            ChannelInfo channel = m_test.Channels[m_channelName];
            // Mirrors GetForwardStatsData over m_reverseStatistics, which has the same column
            // layout. It is called only for bidirectional tests, the only case in which that list
            // is filled.
            IUnit unit = SettingsManager.Instance.GetMeasurementUnit(channel, out var accuracyResolution);
            IUnit targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out var targetAccuracyResolution);
            // Same offset rule as the forward table: 5 runs give 10, so the four statistics sit in
            // columns 6 to 9.
            var colForOffset = m_test.Method.TargetInfo.NumberOfRuns + 5;
            var noRuns = m_test.Method.TargetInfo.NumberOfRuns;
            var row = new StatsData
            {
                Index = (targetIndex + 1).ToString()
            };
            row.Target = m_reverseStatistics[0].Values[targetIndex].ToUnit(targetUnit).ToString(targetAccuracyResolution, m_curCulture);
            row.Mean = m_reverseStatistics[colForOffset - 4].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.StdDeviation = m_reverseStatistics[colForOffset - 3].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.MeanAdd3s = m_reverseStatistics[colForOffset - 2].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.MeanSub3s = m_reverseStatistics[colForOffset - 1].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            row.Run1 = m_reverseStatistics[1].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);

            if (noRuns > 1)
            {
                row.Run2 = m_reverseStatistics[2].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            if (noRuns > 2)
            {
                row.Run3 = m_reverseStatistics[3].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            if (noRuns > 3)
            {
                row.Run4 = m_reverseStatistics[4].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            if (noRuns > 4)
            {
                row.Run5 = m_reverseStatistics[5].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            return row;
        }

        /// <summary>
        /// Gets the PDF summary data.
        /// </summary>
        /// <param name="targetIndex">Index of plot points.</param>
        /// <returns>The summary data to display.</returns>
        private Summary GetSummary(int targetIndex)
        {
            // The summary layout depends on direction, so the column indexes differ between the
            // two branches below.
            ChannelInfo channel = m_test.Channels[m_channelName];
            IUnit unit = SettingsManager.Instance.GetMeasurementUnit(channel, out var accuracyResolution);
            IUnit targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out var targetAccuracyResolution);
            var row = new Summary();

            // Bidirectional layout: 0 targets, 1 FwRep, 2 BwRep, 3 BidiRep, 4 FwMean, 5 BwMean, 6
            // reversal.
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                row.Index = (targetIndex + 1).ToString();
                row.Target = m_summaryStatistics[0].Values[targetIndex].ToUnit(targetUnit).ToString(targetAccuracyResolution, m_curCulture);
                row.FwRep = m_summaryStatistics[1].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
                row.BwRep = m_summaryStatistics[2].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
                row.BidirRep = m_summaryStatistics[3].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
                row.FwMean = m_summaryStatistics[4].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
                row.BwMean = m_summaryStatistics[5].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
                row.Reversal = m_summaryStatistics[6].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            else
            {
                // The unidirectional layout holds only targets, FwRep and FwMean, so FwMean is at
                // column 2. The backward, bidirectional and reversal fields stay unset.
                row.Index = (targetIndex + 1).ToString();
                row.Target = m_summaryStatistics[0].Values[targetIndex].ToUnit(targetUnit).ToString(targetAccuracyResolution, m_curCulture);
                row.FwRep = m_summaryStatistics[1].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
                row.FwMean = m_summaryStatistics[2].Values[targetIndex].ToUnit(unit).ToString(accuracyResolution, m_curCulture);
            }

            return row;
        }

        /// <summary>
        /// Loads the current units for the stats table
        /// </summary>
        private void LoadCurrentUnits()
        {
            // Fills all the unit state the rest of the class reads: slope settings for the print
            // model, Unit and m_errorRes for deviations, and m_targetUnit and m_targRes for
            // targets.
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            Unit = SettingsManager.Instance.GetMeasurementUnit(m_test.Channels[m_channelName], out m_errorRes);
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out m_targRes);
        }

        /// <summary>
        /// Event handler for settings change
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            // Settings changes are ignored when no test is held.
            if (m_test != null)
            {
                // Have units or cultures changed
                var unitsChange = evt.SettingsKey.Contains("Units");
                // Matching is by substring, so any settings key containing 'Units' or 'Locale'
                // triggers a full rebuild; other keys do nothing.
                var cultureChange = evt.SettingsKey.Contains("Locale");

                if (unitsChange || cultureChange)
                {
                    // The culture is refreshed before the rebuild so the new tables and features
                    // are formatted with it.
                    this.m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                    this.PopulateAsmeStats();

                    // Both headings are computed properties, so they must be announced again to
                    // pick up the new unit symbol and language.
                    OnPropertyChanged(() => this.FeatureHeading);
                    OnPropertyChanged(() => this.DataColumnHeaderName);
                }
            }
        }

        /// <summary>
        /// Populates the ASME stats data.
        /// </summary>
        private void PopulateAsmeStats()
        {
            // Order matters here. The tables need the units and resolutions just loaded, and
            // UpdateFeatures reads Results, which is assigned immediately before it.
            LoadCurrentUnits();

            this.PopulateStatisticalTables();

            // Results refers to the analyser's result dictionary and is reassigned on every
            // rebuild.
            this.Results = this.m_asmeAnalyser.AnalysisResult.Results;

            this.UpdateFeatures();
        }

        /// <summary>
        /// Populate the forward and reverse statistics.
        /// </summary>
        private void PopulateStatisticalTables()
        {
            // Add headings
            m_forwardStatistics = new List<MeasurementTableColumn>();
            // All three lists and the table collection are recreated, so a rebuild never keeps
            // columns built under the previous settings.
            m_reverseStatistics = new List<MeasurementTableColumn>();
            m_summaryStatistics = new List<MeasurementTableColumn>();
            this.StatisticsTables = new ObservableCollection<MeasurementTableViewModel>();
            string forwardTitle = m_stringService.GetSettingsCultureString("ForwardDeviations");
            string reverseTitle = m_stringService.GetSettingsCultureString("ReverseDeviations");
            //only takes into account a unidirection scan so the plot direction needs to
            //be taken from the first run
            if (!m_test.Method.TargetInfo.IsBidirectional && m_test.Result.Runs.First().ApproachDirection == ApproachDirectionKind.Reverse)
            {
                //reversing the titles here because the title is being swapped in the analysis
                forwardTitle = this.m_stringService.GetSettingsCultureString("ReverseDeviations");
            }

            // Targets lead both the forward and summary tables, formatted with the target
            // resolution and taken from the same 'LblTargets' series.
            this.m_forwardStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("LblTargets"), this.m_asmeAnalyser.StatsSeries["LblTargets"], this.m_targRes, false));
            this.m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("LblTargets"), this.m_asmeAnalyser.StatsSeries["LblTargets"], this.m_targRes, false));
            // Adds one column per run, labelled with the localised run label and a 1-based number,
            // and fed from series ForwardRun1, ForwardRun2 and so on.
            for (int index = 0; index < m_test.Method.TargetInfo.NumberOfRuns; index++)
            {
                m_forwardStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("LblRuns") + " " + (index + 1).ToString(), this.m_asmeAnalyser.StatsSeries["ForwardRun" + (index + 1)], this.m_errorRes, false));
            }

            // These four statistic columns must stay in this order after the runs, because the
            // print rows read them by offset from the run count.
            this.m_forwardStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("MeanDeviations"), this.m_asmeAnalyser.StatsSeries["ForwardMeanDeviations"], this.m_errorRes, false));
            this.m_forwardStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("StandardDeviations"), this.m_asmeAnalyser.StatsSeries["ForwardStandardDeviations"], this.m_errorRes, false));
            this.m_forwardStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("MeanAdd3s"), this.m_asmeAnalyser.StatsSeries["ForwardMeanAdd3s"], this.m_errorRes, false));
            this.m_forwardStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("MeanSub3s"), this.m_asmeAnalyser.StatsSeries["ForwardMeanSub3s"], this.m_errorRes, false));

            // Table titles include the unit name in parentheses, so they also change after a units
            // change.
            var forwardStatistics = new MeasurementTableViewModel(forwardTitle + " (" + this.Unit.Name + ")", m_forwardStatistics, this.Unit, m_targetUnit, m_errorRes, m_targRes);
            this.StatisticsTables.Add(forwardStatistics);

            // The reverse table exists only for bidirectional tests; otherwise m_reverseStatistics
            // stays empty and no second table is added.
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                m_reverseStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("LblTargets"), this.m_asmeAnalyser.StatsSeries["LblTargets"], this.m_targRes, false));
                for (int index = 0; index < m_test.Method.TargetInfo.NumberOfRuns; index++)
                {
                    m_reverseStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("LblRuns") + " " + (index + 1).ToString(), this.m_asmeAnalyser.StatsSeries["ReverseRun" + (index + 1)], this.m_errorRes, false));
                }

                m_reverseStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("MeanDeviations"), this.m_asmeAnalyser.StatsSeries["ReverseMeanDeviations"], this.m_errorRes, false));
                m_reverseStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("StandardDeviations"), this.m_asmeAnalyser.StatsSeries["ReverseStandardDeviations"], this.m_errorRes, false));
                m_reverseStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("MeanAdd3s"), this.m_asmeAnalyser.StatsSeries["ReverseMeanAdd3s"], this.m_errorRes, false));
                m_reverseStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("MeanSub3s"), this.m_asmeAnalyser.StatsSeries["ReverseMeanSub3s"], this.m_errorRes, false));

                var reverseStatistics = new MeasurementTableViewModel(reverseTitle + " (" + this.Unit.Name + ")", m_reverseStatistics, this.Unit, m_targetUnit, m_errorRes, m_targRes);
                this.StatisticsTables.Add(reverseStatistics);
            }

            // FwRep is always present. BwRep and BidiRep follow only for bidirectional tests,
            // which is why FwMean sits at column 4 or column 2 in GetSummary.
            m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("FwRep"), this.m_asmeAnalyser.StatsSeries["FwRep"], this.m_errorRes, false));
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("BwRep"), this.m_asmeAnalyser.StatsSeries["BwRep"], this.m_errorRes, false));
                m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("BidiRep"), this.m_asmeAnalyser.StatsSeries["BidiRep"], this.m_errorRes, false));
            }

            // The summary FwMean column reuses the forward mean deviation series that the forward
            // table also shows.
            m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("FwMean"), this.m_asmeAnalyser.StatsSeries["ForwardMeanDeviations"], this.m_errorRes, false));
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("BwMean"), this.m_asmeAnalyser.StatsSeries["ReverseMeanDeviations"], this.m_errorRes, false));
                m_summaryStatistics.Add(new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("LblReversal"), this.m_asmeAnalyser.StatsSeries["Reversal"], this.m_errorRes, false));
            }

            var summaryStatistics = new MeasurementTableViewModel(this.m_stringService.GetSettingsCultureString("Summaries") + " (" + this.Unit.Name + ")", m_summaryStatistics, this.Unit, m_targetUnit, m_errorRes, m_targRes);
            this.StatisticsTables.Add(summaryStatistics);
        }

        /// <summary>
        /// Gets the test equipment for the print model.
        /// </summary>
        /// <param name="printModel">The print model</param>
        private void PopulateTestEquipment(AsmeStatsPrinting printModel)
        {
            // Creates one print item per equipment entry; the model name passes through
            // TryGetLocalisedString.
            foreach (EquipmentItem equipment in m_test.Result.Equipment)
            {
                TestEquipmentPrintItem item = new TestEquipmentPrintItem();

                item.SerialNumber = equipment.DeviceInfo.SerialNumber;
                item.Model = m_stringService.TryGetLocalisedString(equipment.DeviceInfo.Model);
                // The calibration date is set only when the equipment has calibration details;
                // otherwise it keeps its default.
                if (equipment.HasCalibrationDetails)
                {
                    item.CalibrationDateValue = equipment.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(item);
            }
        }

        /// <summary>
        /// Prints an HTML view of the statistical data
        /// </summary>
        /// <param name="previewOnly">If true, generates output in PDF form; if false, assumes any output will actually be printed, and displays it accordingly</param>
        private void PrintDoc(bool previewOnly = false)
        {
            ChannelInfo channel;
            IUnit unit;
            int errorRes;
            channel = m_test.Channels[m_channelName];
            unit = SettingsManager.Instance.GetMeasurementUnit(channel, out errorRes);
            int targRes;
            IUnit targetUnit;
            // Only the target unit's symbol is used below.
            targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out targRes);
            // HTML path
            string xmlFilePath = System.IO.Path.GetTempPath() + "\\ASME_554_Stats_Print.xml";
            string xsltpath = "ASME_554_StatsPrint.xslt";
            string expectedOutput = System.IO.Path.GetTempPath() + "\\ASME_554_Stats_Print.html";
            // OutputFileName, when set, redirects only the HTML output; the XML still goes to the
            // temporary folder.
            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                expectedOutput = this.OutputFileName;
            }

            PrintDocument<AsmeStatsPrinting> printDocument =
                new PrintDocument<AsmeStatsPrinting>(xsltpath, xmlFilePath, expectedOutput);
            // From here the print model is built as in Print. The two methods differ in the output
            // folder, in the header's channel name, which is decoded to the ISO form here, and in
            // how the document is finished.
            AsmeStatsPrinting printData = this.GetAsmeStatsPrintModelData();
            if (this.m_asmeAnalyser.AnalysisResult.AnalysisInfo is Asme554PlotAnalysis)
            {
                printData.TargetUnit = targetUnit.Symbol;
                printData.ForwardDeviations = new List<StatsData>();

                for (int index = 0; index < m_test.Method.TargetInfo.NumberOfTargets; index++)
                {
                    StatsData row = this.GetForwardStatsData(index);

                    printData.ForwardDeviations.Add(row);

                    if (m_test.Method.TargetInfo.IsBidirectional)
                    {
                        StatsData revRow = this.GetReverseStatsData(index);

                        printData.ReverseDeviations.Add(revRow);

                    }

                    Summary summaryData = this.GetSummary(index);

                    printData.Summaries.Add(summaryData);

                }
            }

            printDocument.Header = new PrintDocumentHeader
            {
                Title =
                   $"{m_asmeAnalyser.Name} - {m_asmeAnalyser.Year} Statistics Table : {SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName)}",
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = $"{m_test.Name}   {m_test.Method.Title}",
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                //add the channel line
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_test.Channels[m_channelName].DisplayName)
            };

            // previewOnly selects ViewPdf for the preview command; the default of false sends the
            // document to Print.
            if (previewOnly)
            {
                printDocument.ViewPdf(printData, PrintLayout.Portrait);
            }
            else
            {
                printDocument.Print(printData, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// PDF print handler
        /// </summary>
        private void PrintHandler()
        {
            // Bound through PrintCommand and uses the default previewOnly value of false.
            this.PrintDoc();
        }

        /// <summary>
        /// PDF preview handler
        /// </summary>
        private void PrintPreviewHandler()
        {
            // Bound through ViewPdfCommand to produce the PDF preview.
            this.PrintDoc(true);
        }

        /// <summary>
        /// Sets up the analysis feature list to be displayed in the UI.
        /// </summary>
        private void UpdateFeatures()
        {
            // A new list is built every time, so the view replacement at the end is the only
            // update the UI sees.
            this.m_featureList = new ArrayList();
            // Bidirectional tests show linear displacement accuracy and maximum reversal error;
            // unidirectional tests show only periodic error. The matching keys must exist in
            // Results for whichever case applies.
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                var first = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("LinearDisplacementAccuracy"),
                    Value = this.Results["LinearDisplacementAccuracy"].Value.ToUnit(this.Unit).ToString(m_errorRes, m_curCulture)
                };

                var second = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("MaxReversalError"),
                    Value = this.Results["MaxReversalError"].Value.ToUnit(Unit).ToString(m_errorRes, m_curCulture)
                };
                this.m_featureList.Add(first);
                this.m_featureList.Add(second);
            }
            else
            {
                var named = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("PeriodicError"),
                    Value = this.Results["PeriodicError"].Value.ToUnit(this.Unit).ToString(m_errorRes, m_curCulture)
                };
                this.m_featureList.Add(named);
            }

            // Setting AnalysisFeatures raises the property change. MoveCurrentToPosition(-1) then
            // puts the current position before the first entry, so nothing starts out selected.
            this.AnalysisFeatures = new ListCollectionView(this.m_featureList);
            this.AnalysisFeatures.MoveCurrentToPosition(-1);
        }

        /// <summary>
        /// Validates the currently loaded test. Throws if the test has no runs
        /// </summary>
        private void ValidateTest()
        {
            // Only a run count of zero is rejected here. The message text comes from the string
            // service, which is why the constructor assigns m_stringService first.
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }
        }
        #endregion Methods
    }
}
