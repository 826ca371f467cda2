/*
 * Builds the VDI 3441 statistics page for one channel of a calibration test. On construction, and
 * again whenever a units or locale setting changes, it reads the current units and resolutions and
 * fills forward, reverse and summary column lists from the analysis service's named series and
 * per-run measurements. It wraps those lists in three measurement tables and formats six headline
 * features for display. The print helpers later read the same column lists by position, so the
 * column order set up in PopulateTables is a contract they share. Print(path) writes HTML into a
 * given folder and adds an empty Landscape.txt marker, while the print and preview commands go
 * through PrintDoc using the temp folder. The settings-change subscription lasts from construction
 * until Dispose.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Vdi3341.Printing;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Vdi3341.Analysis;

namespace Meltazo.Calibration.Valrevia.Vdi3341.ViewModel
{
    /// <summary>
    ///     View model for the VDI3341 statistics page
    /// </summary>
    public class StatisticsViewModel : BindableBase, IDisposable, IViewModel, IPrintableView
    {
        #region Fields

        /// <summary>
        /// Number of columns in the forward and reverse lists besides the run columns: the target
        /// column plus mean, standard deviation, mean plus scatter and mean minus scatter. With 3
        /// runs the lists hold 3 + 5 = 8 columns, which is the numCols the print helpers count back
        /// from.
        /// </summary>
        private const int NumberOfAddtionalColumn = 5;

        /// <summary>
        /// Backing field for AnalysisFeatures; UpdateFeatures replaces it with a new view on every
        /// population.
        /// </summary>
        private ListCollectionView m_analysisFeatures;
        /// <summary>
        /// Backing field for AnalysisFeatures1, a view over m_featureList1, which UpdateFeatures
        /// creates empty and adds nothing to.
        /// </summary>
        private ListCollectionView m_analysisFeatures1;
        /// <summary>
        /// Looked up once by name in the constructor; Print and PrintDoc look the channel up again
        /// by the same name.
        /// </summary>
        private ChannelInfo m_channel;
        private string m_channelName;
        /// <summary>
        /// Culture used for every measurement ToString in tables, features and print rows; it is
        /// refreshed only in the constructor and on a Units or Locale settings change.
        /// </summary>
        private CultureInfo m_curCulture;
        /// <summary>
        /// Decimal places for all deviation values; LoadCurrentUnits writes it directly as an out
        /// argument.
        /// </summary>
        private int m_errRes;
        /// <summary>
        /// Unit for all deviation values; LoadCurrentUnits also copies it into the public Unit
        /// property.
        /// </summary>
        private IUnit m_errUnit;
        private IEventAggregator m_eventAggregator; // Event aggregator
        /// <summary>
        /// Holds the six formatted NameValuePair rows behind AnalysisFeatures.
        /// </summary>
        private ArrayList m_featureList;
        private ArrayList m_featureList1;
        /// <summary>
        /// Rounding digits and unit for the removed trend, used only when printing the slope text.
        /// </summary>
        private int m_slopePrecision;
        private IUnit m_slopeUnit;
        /// <summary>
        /// Token returned by Subscribe, handed back to Unsubscribe in Dispose so only this
        /// subscription is removed.
        /// </summary>
        private SubscriptionToken m_subToken;
        /// <summary>
        /// Decimal places and unit for the target column, written by LoadCurrentUnits through out
        /// arguments.
        /// </summary>
        private int m_targRes;
        private IUnit m_targUnit;
        private ITestDocument m_test;
        /// <summary>
        /// Typed as the interface, but the constructor only accepts AnalysisService, so the `as
        /// AnalysisService` casts below always yield a non-null instance.
        /// </summary>
        private IAnalysisService m_vdiAnalysis;

        private IStringService m_stringService;
        #endregion Fields

        #region Constructors

        /// <summary>
        /// channelName is not guarded; the Channels indexer is the first use of it.
        /// PopulateVdi3441Stats runs inside the constructor, so the analysis service must already
        /// hold its results and named series, and Results must contain the six keys that
        /// UpdateFeatures reads.
        /// </summary>
        public StatisticsViewModel(ITestDocument test, string channelName, AnalysisService vdiAnalysis, IEventAggregator eventAggregator, IStringService stringService)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(vdiAnalysis, "vdiAnalysis");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(stringService, "stringService");

            m_vdiAnalysis = vdiAnalysis;
            m_test = test;
            m_channelName = channelName;
            m_channel = test.Channels[m_channelName];
            m_stringService = stringService;

            // Subscribe to be notified when the user settings change.
            m_eventAggregator = eventAggregator;
            // The token is kept so Dispose can remove exactly this handler; until then
            // OnSettingsChanged can rebuild every table.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            // The culture has to be set before PopulateVdi3441Stats, because every value formatted
            // there uses m_curCulture.
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            // Runs the whole load: units, labels, tables, features and environment data.
            PopulateVdi3441Stats();

            // PrintCommand prints directly and ViewPdfCommand previews; both go through PrintDoc
            // and differ only in its flag.
            this.PrintCommand = new DelegateCommand(this.Print);
            this.ViewPdfCommand = new DelegateCommand(this.PrintPreviewCommand);

            //Test Notes
            this.TestNotesValue = ModuleTestNoteProvider.GetTestComments(this.m_test);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        ///     Analysis features for display
        /// </summary>
        public ListCollectionView AnalysisFeatures
        {
            get { return m_analysisFeatures; }

            set
            {
                m_analysisFeatures = value;
                // Raised so a bound list switches to the new view each time UpdateFeatures
                // replaces it.
                OnPropertyChanged(() => AnalysisFeatures);
            }
        }

        public ListCollectionView AnalysisFeatures1
        {
            get { return m_analysisFeatures1; }

            set
            {
                m_analysisFeatures1 = value;
                // Raised for the same reason as AnalysisFeatures, although this view always wraps
                // an empty list.
                OnPropertyChanged(() => AnalysisFeatures1);
            }
        }
        /// <summary>
        /// Environmental information flag
        /// </summary>
        public bool ContainsEnvironmentInfo { get; private set; }

        /// <summary>
        /// Name of the data column header for the analysis features
        /// </summary>
        public string DataColumnHeaderName 
        { 
            get
            {
                // Read fresh on each get, so the label follows a locale change once
                // LoadStaticStrings raises its change notice.
                return m_stringService.GetSettingsCultureString("LblName");
            }
        }

        /// <summary>
        /// Environment Condition data that need to be printed
        /// </summary>
        public IList<TestEnvironmentDataModel> EnvironmentCondition
        {
            get
            {
                // Stays null until SetEnvrionmentalReadings finds a non-empty environmental log
                // and creates TestConditions.
                if (TestConditions != null)
                    return TestConditions.TestEnvironment;

                return null;
            }
        }

        /// <summary>
        /// Number of decimal places for displayed error values
        /// </summary>
        public int ErrRes
        {
            get { return m_errRes; }
        }

        /// <summary>
        /// Name of the data column header for the analysis features
        /// </summary>
        public string FeatureHeading
        {
            get
            {
                // Appends the unit symbol in brackets when a unit is loaded, e.g. the value label
                // followed by " [mm]"; before LoadCurrentUnits sets Unit, the label alone is
                // returned.
                return Unit != null ? m_stringService.GetSettingsCultureString("LblValue") + " [" + Unit.Symbol + "]" : m_stringService.GetSettingsCultureString("LblValue");
            }
        }

        /// <summary>
        /// Column layout for R runs: 0 is the target, 1..R are the runs, R+1 the mean deviation,
        /// R+2 the standard deviation, and R+3 and R+4 mean plus and minus the scatter.
        /// SetForwardData and the run helpers index these positions directly.
        /// </summary>
        public List<MeasurementTableColumn> ForwardStatistics
        {
            get;
            set;
        }

        /// <summary>
        ///     String for the table end column
        /// </summary>
        public string LblEnd { get; private set; }

        /// <summary>
        ///     String for the table end column
        /// </summary>
        public string LblMax { get; private set; }

        /// <summary>
        ///     String for the table end column
        /// </summary>
        public string LblMin { get; private set; }

        /// <summary>
        ///     String for the table sensor column
        /// </summary>
        public string LblSensor { get; private set; }

        /// <summary>
        ///     String for the table start column
        /// </summary>
        public string LblStart { get; private set; }

        /// <summary>
        /// Path of the output file.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Delegate command for printing the test results
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Same layout as ForwardStatistics, filled with the backward ("Bw") series and BWData
        /// runs.
        /// </summary>
        public List<MeasurementTableColumn> ReverseStatistics
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the statistics tables as measurement tables.
        /// </summary>
        /// <value>
        /// The statistics tables.
        /// </value>
        public ObservableCollection<MeasurementTableViewModel> StatisticsTables { get; private set; }

        /// <summary>
        /// Six columns in fixed order: target, forward scatter, forward mean, positional
        /// deviations, backward mean, backward scatter; SetSummaryData reads them by index 0 to 5.
        /// </summary>
        public List<MeasurementTableColumn> SummaryStatistics
        {
            get;
            set;
        }

        public TestConditionsViewModel TestConditions { get; private set; }

        /// <summary>
        /// Test Notes 
        /// </summary>
        public string TestNotesValue { get; private set; }

        /// <summary>
        ///     Selected machine unit
        /// </summary>
        public IUnit Unit { get; private set; }

        /// <summary>
        ///     Gets the view name.
        /// </summary>
        /// <value>The view name.</value>
        public string ViewName
        {
            get { return m_stringService.GetString("StatisticsTableTitle"); }
        }

        public ICommand ViewPdfCommand
        {
            get; private set;
        }

        /// <summary>
        ///     Gets the view rank.
        /// </summary>
        /// <value>The view rank.</value>
        public int ViewRank
        {
            // Fixed rank of 3 for this view.
            get { return 3; }
        }

        /// <summary>
        ///     Dictionary of analysis features
        /// </summary>
        private IDictionary<string, IAnalysisFeature> Results { get; set; }

        #endregion Properties

        #region Methods

        /// <summary>
        ///     Free resources
        /// </summary>
        public void Dispose()
        {
            // The finalizer is suppressed because all cleanup happens in Dispose(true).
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #region IPrintableView Members

        public void Print(string path)
        {
            // Zero runs would leave no run columns and no print rows, so printing is refused with
            // a localized message.
            if (this.m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("ErrorViewTest"));
            }

            var channel = this.m_test.Channels[this.m_channelName];
            int channelRes;
            // Units are read fresh from settings here. The printed AnalysisUnit still comes from
            // Unit, captured at the last population, while AnalysisUnitName uses this fresh unit.
            var unit = SettingsManager.Instance.GetMeasurementUnit(channel, out channelRes);
            int targetRes;
            var targUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test, out targetRes);
            // The XML data and HTML output files are named under the given folder; a non-empty
            // OutputFileName replaces only the HTML path, and the XML path stays under path.
            var filePath = path + "\\VDI3441_Stats_Print.xml";
            var styleSheetFileName = "VDI3441_StatsPrint.xslt";
            var outputFilePath = path + "\\VDI3441_Stats_Print.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                outputFilePath = this.OutputFileName;
            }

            // The document pairs the stylesheet name with the XML data file and the HTML output
            // path.
            PrintDocument<StatisticsPrintModel> document = new PrintDocument<StatisticsPrintModel>(
                styleSheetFileName,
                filePath,
                outputFilePath);

            //Add the Equipment Used in the Test
            var machineInfo = this.m_test.AxesUnderTest.Machine;
            string slopeRemovedValue = "";
            // The slope text stays empty when the channel has no trend. Otherwise the trend is
            // converted to the slope unit and rounded, e.g. 1.23456 with precision 2 gives 1.23,
            // followed by a space and the unit symbol.
            if (channel.Trend.HasValue)
            {
                var slope = channel.Trend.Value.ToUnit(this.m_slopeUnit);
                slopeRemovedValue = Math.Round(slope.Quantity, this.m_slopePrecision) + " " +
                                    this.m_slopeUnit.Symbol;
            }

            var axisName = this.m_test.AxesUnderTest.Name;

            // The scatter factor is formatted with the current settings culture, and the analysis
            // name joins the service name and year.
            StatisticsPrintModel printModel = new StatisticsPrintModel
            {
                AnalysisName = this.m_vdiAnalysis.Name + " _ " + this.m_vdiAnalysis.Year,
                TestNotes = this.TestNotesValue,
                MachineName = machineInfo.Name,
                SerialNumber = machineInfo.SerialNumber,
                TestDateValue = this.m_test.Date,
                AxisName =axisName,
                CharacteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName),
                AnalysisUnit = Unit.ToString(),
                AnalysisUnitName = unit.Name,
                SlopeRemoved =slopeRemovedValue,
                IsBidirectional = this.m_test.Method.TargetInfo.IsBidirectional,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                ScatterFactor = (this.m_vdiAnalysis as AnalysisService).ScatterFactor.ToString(SettingsManager.Instance.GetCurrentCulture())
            };

            // Whitespace-only notes count as no notes.
            printModel.CommentExistence = !string.IsNullOrWhiteSpace(this.TestNotesValue);

            // Fills equipment rows, run information and the formatted feature list on the model.
            AddEquipmentAndFeatures(printModel);

            printModel.UpdateRunInformation(this.m_test);

            //forward statstics,reverse statistics,Summary  in printmodel.
            var results = new List<FormattedReading>();
            // Formats every entry in the analysis results, not only the six shown on screen: names
            // are translated by key, and values are converted to Unit and formatted with m_errRes
            // decimals.
            foreach (var item in m_vdiAnalysis.AnalysisResult.Results)
            {
                results.Add(new FormattedReading
                {
                    Name = this.m_stringService.GetSettingsCultureString(item.Key),
                    FormattedValue = item.Value.Value.ToUnit(Unit).ToString(m_errRes, this.m_curCulture)
                });
            }

            // This assignment replaces the feature list that AddEquipmentAndFeatures stored.
            printModel.AnalysisFeatures = results;

            // Per-target rows are produced only when the result's AnalysisInfo is an
            // AnalysisService; otherwise the model carries no forward, reverse or summary rows.
            if (this.m_vdiAnalysis.AnalysisResult.AnalysisInfo is AnalysisService)
            {
                printModel.TargetUnit = targUnit.Symbol;
                printModel.ForwardDeviations = new List<StatsData>();
                // Reads ForwardStatistics, ReverseStatistics and SummaryStatistics by position, so
                // these must come from the last PopulateTables.
                AddSummaryToViewModel(channelRes, targetRes, unit, targUnit, printModel);
            }

        // The title joins name, year, the localized table title and the ISO-decoded channel name;
        // Author prefixes the operator with the localized label.
        document.Header = new PrintDocumentHeader
            {
                Title =
                    m_vdiAnalysis.Name + " - " + m_vdiAnalysis.Year + " " +
                    m_stringService.GetSettingsCultureString("StatisticsTableTitle")+":"+
                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = this.m_test.Name + "   " + this.m_test.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.Result.Operator,
                ChannelName =
                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.Channels[this.m_channelName].DisplayName)
            };

            //Print Landscape Page
            document.CreateHtml(printModel);

            // Writes an empty Landscape.txt next to the output; File.Create overwrites an existing
            // file, and Dispose closes the returned stream at once so no handle stays open.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        #endregion

        /// <summary>
        ///     Release resouces
        /// </summary>
        /// <param name="disposing">indicate whether explicitly or via the garbage collector</param>
        protected virtual void Dispose(bool disposing)
        {
            // Work is done only on an explicit Dispose. Unsubscribing stops later settings changes
            // from rebuilding this view model, and clearing the commands drops their delegates
            // back to this instance.
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Load the units that will be used in the view
        /// </summary>
        private void LoadCurrentUnits()
        {
            // Slope unit and precision come straight from settings and are used only by the print
            // methods.
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
            // The out arguments write the resolutions straight into m_errRes and m_targRes, so
            // every later formatting call sees the new values.
            m_errUnit = SettingsManager.Instance.GetMeasurementUnit(m_channel, out m_errRes);
            m_targUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out m_targRes);
            // Unit mirrors the deviation unit, which drives FeatureHeading, the table titles and
            // the printed AnalysisUnit.
            Unit = m_errUnit;
        }

        /// <summary>
        /// Load the static strings for the UI
        /// </summary>
        private void LoadStaticStrings()
        {
            LblSensor = m_stringService.GetSettingsCultureString("LblSensor");
            LblStart = m_stringService.GetSettingsCultureString("LblStart");
            LblEnd = m_stringService.GetSettingsCultureString("LblEnd");
            LblMin = m_stringService.GetSettingsCultureString("LblMin");
            LblMax = m_stringService.GetSettingsCultureString("LblMax");
            // FeatureHeading and DataColumnHeaderName have no backing fields, so they are
            // announced here to pick up the new culture strings and Unit.
            OnPropertyChanged(() => LblSensor);
            OnPropertyChanged(() => LblStart);
            OnPropertyChanged(() => LblEnd);
            OnPropertyChanged(() => LblMin);
            OnPropertyChanged(() => LblMax);
            OnPropertyChanged(() => FeatureHeading);
            OnPropertyChanged(() => DataColumnHeaderName);
        }

        /// <summary>
        /// Handles the Settings changed event
        /// </summary>
        /// <param name="evt"></param>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            // Guards against a change notice arriving without a test document.
            if (m_test == null)
                return;

            // The keys are matched as case-sensitive substrings, so any key containing "Units" or
            // "Locale" triggers a rebuild and all other settings keys are ignored.
            if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
            {
                m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                // The culture is refreshed before repopulating so every rebuilt string uses the
                // new locale.
                PopulateVdi3441Stats();
                // PopulateVdi3441Stats assigns a new collection to StatisticsTables, whose setter
                // raises no notice, so bindings are told here.
                OnPropertyChanged(() => StatisticsTables);
            }
        }

        /// <summary>
        /// Populates the measurement tables.
        /// </summary>
        private void PopulateTables()
        {
            string targLabel = m_stringService.GetSettingsCultureString("LblTargets");

            // The test is cast to CalibrationTestDocument; any other ITestDocument implementation
            // makes this line throw InvalidCastException.
            MathUtility mathUtil = new MathUtility((Meltazo.Calibration.Valrevia.Model.Test.CalibrationTestDocument)this.m_test, this.m_channelName);
            // A sign of -1 makes SetMeasurementOfRuns negate every run value; any other value
            // leaves the readings as measured.
            var meanDevSign = (this.m_vdiAnalysis as AnalysisService).MeanDevSign;
            // The scatter factor decides whether the ±3s or ±2s series fill the last two forward
            // and reverse columns.
            var scatterFactor = (this.m_vdiAnalysis as AnalysisService).ScatterFactor;

            var targetData = new List<double>();
            ITestMethod methodInfo = m_test.Method;
            TargetInfo targs = methodInfo.TargetInfo;
            // One value per target, converted to the target unit, so row i of every column belongs
            // to target i.
            for (int i = 0; i < targs.NumberOfTargets; i++)
            {
                Measurement meas = targs.Targets[i];
                targetData.Add(meas.ToUnit(m_targUnit).Quantity);
            }
        
            // All three lists are rebuilt from scratch, so repeated population never adds
            // duplicate columns.
            ForwardStatistics = new List<MeasurementTableColumn>();
            ReverseStatistics = new List<MeasurementTableColumn>();
            SummaryStatistics = new List<MeasurementTableColumn>();

            /*     Implementation of Forward and reverse Statistics Table*/

            //For Target.
            //Poll each run to retrieve the run results
            ForwardStatistics.Add(new MeasurementTableColumn(targLabel, new MeasurementCollection(targetData, m_targUnit), m_targRes, false));
            // Each list gets its own MeasurementCollection over the same target values.
            ReverseStatistics.Add(new MeasurementTableColumn(targLabel, new MeasurementCollection(targetData, m_targUnit), m_targRes, false));

            // The runs must be added after the target and before the statistic columns so they sit
            // at indices 1..R, as the print helpers expect.
            SetMeasurementOfRuns(mathUtil, meanDevSign);


            //Mean Deviation

            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanDeviations"), m_vdiAnalysis.Series["Fw Mean deviations"], m_errRes, false));
            // The series are fetched by these exact names from the analysis service; forward lists
            // use the "Fw" names and reverse lists the "Bw" names.
            ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanDeviations"), m_vdiAnalysis.Series["Bw Mean deviations"], m_errRes, false));

            //Standard Deviations
            ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("StandardDeviations"), this.m_vdiAnalysis.Series["Fw Standard deviations"], m_errRes, false));
            ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("StandardDeviations"), this.m_vdiAnalysis.Series["Bw Standard deviations"], m_errRes, false));


            //Mean ± 3 s
            //Mean ± 2 s
            if (scatterFactor == 3)
            {
                ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd3s"), m_vdiAnalysis.Series["Fw Mean + 3s"], m_errRes, false));
                ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub3s"), m_vdiAnalysis.Series["Fw Mean - 3s"], m_errRes, false));
                ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd3s"), m_vdiAnalysis.Series["Bw Mean + 3s"], m_errRes, false));
                ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub3s"), m_vdiAnalysis.Series["Bw Mean - 3s"], m_errRes, false));
            }
            else if (scatterFactor == 2)
            {
                // Same positions as the 3s pair, so in print the MeanAdd3s and MeanSub3s fields
                // carry the ±2s values when the factor is 2.
                ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd2s"), m_vdiAnalysis.Series["Fw Mean + 2s"], m_errRes, false));
                ForwardStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub2s"), m_vdiAnalysis.Series["Fw Mean - 2s"], m_errRes, false));
                ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanAdd2s"), m_vdiAnalysis.Series["Bw Mean + 2s"], m_errRes, false));
                ReverseStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("MeanSub2s"), m_vdiAnalysis.Series["Bw Mean - 2s"], m_errRes, false));
            }

            /*End*/

            //Summaries Statistics Table
            SummaryStatistics.Add(new MeasurementTableColumn(targLabel, new MeasurementCollection(targetData, m_targUnit), m_targRes, false));

            string FW_Positional_Scatter_Label = m_stringService.GetSettingsCultureString("FwPosScatter");
            SummaryStatistics.Add(new MeasurementTableColumn(FW_Positional_Scatter_Label, this.m_vdiAnalysis.Series["Forward Positional Scatter"], m_errRes, false));

            string FW_Mean_Label = m_stringService.GetSettingsCultureString("FwMean");
            SummaryStatistics.Add(new MeasurementTableColumn(FW_Mean_Label, m_vdiAnalysis.Series["Fw Mean deviations"], m_errRes, false));

            string PositionalDeviations = m_stringService.GetSettingsCultureString("MeanDeviations");
            // Its label reuses the "MeanDeviations" string, but the data comes from the
            // "Positional Deviations" series.
            SummaryStatistics.Add(new MeasurementTableColumn(PositionalDeviations, m_vdiAnalysis.Series["Positional Deviations"], m_errRes, false));

            string BW_Mean_Label = m_stringService.GetSettingsCultureString("BwMean");
            SummaryStatistics.Add(new MeasurementTableColumn(BW_Mean_Label, m_vdiAnalysis.Series["Bw Mean deviations"], m_errRes, false));

            string BW_Positional_Scatter_Label = m_stringService.GetSettingsCultureString("BwPosScatter");
            SummaryStatistics.Add(new MeasurementTableColumn(BW_Positional_Scatter_Label, this.m_vdiAnalysis.Series["Reverse Positional Scatter"], m_errRes, false));

            // Runs last, because it wraps the three finished lists into tables.
            AddMeasurementTableToStatsTable();
        }

        private void AddMeasurementTableToStatsTable()
        {
            // Each title appends the deviation unit name in parentheses. The order forward,
            // reverse, summary sets the order of tables in the view.
            MeasurementTableViewModel table = new MeasurementTableViewModel( this.m_stringService.GetSettingsCultureString("ForwardDeviations") + " (" + Unit.Name + ")", ForwardStatistics, Unit, m_targUnit, m_errRes, m_targRes);
            StatisticsTables.Add(table);

            MeasurementTableViewModel revtable = new MeasurementTableViewModel(this.m_stringService.GetSettingsCultureString("ReverseDeviations") + " (" + Unit.Name + ")", ReverseStatistics, Unit, m_targUnit, m_errRes, m_targRes);
            StatisticsTables.Add(revtable);

            MeasurementTableViewModel summarytable = new MeasurementTableViewModel(this.m_stringService.GetSettingsCultureString("Summaries") + " (" + Unit.Name + ")", SummaryStatistics, Unit, m_targUnit, m_errRes, m_targRes);
            StatisticsTables.Add(summarytable);
        }

        /// <summary>
        /// Adds one column per run to both the forward and reverse lists, labelled with the
        /// localized runs label and the 1-based run number.
        /// </summary>
        private void SetMeasurementOfRuns(MathUtility mathUtil, int meanDevSign)
        {
            // Loop to populate statistics table for runs
            for (var run = 0; run < this.m_test.Method.TargetInfo.NumberOfRuns; run++)
            {
                // If the sign of the mean deviation should be reversed - that is, count movements away from the
                // script as positive and movements towards the script as negative - we need to get the data for
                // the two directions separately.
                if (meanDevSign == -1)
                {
                    // The measurement lists are modified in place below, so their elements are
                    // replaced rather than copied.
                    var FWRun = mathUtil.GetMeasurements(run, (int)ChannelInfo.DataSets.FWData);
                    var BWRun = mathUtil.GetMeasurements(run, (int)ChannelInfo.DataSets.BWData);

                    for (var i = 0; i < FWRun.Count; i++)
                    {
                        // Each reading is rebuilt with the quantity multiplied by -1 and the same
                        // unit and resolution, e.g. 0.004 becomes -0.004.
                        FWRun[i] = new Measurement(
                            FWRun[i].Quantity * meanDevSign, 
                            FWRun[i].Unit,
                            FWRun[i].Resolution);
                    }

                    for (var i = 0; i < BWRun.Count; i++)
                    {
                        BWRun[i] = new Measurement(
                            BWRun[i].Quantity * meanDevSign,
                            BWRun[i].Unit,
                            BWRun[i].Resolution);
                    }

                    // For run index 0 the label is the runs label followed by " 1". Values are
                    // shown with m_errRes decimals.
                    this.ForwardStatistics.Add(
                        new MeasurementTableColumn(
                            this.m_stringService.GetSettingsCultureString("LblRuns") + " " + (run + 1),
                            new MeasurementCollection(FWRun),
                            this.m_errRes, false));

                    this.ReverseStatistics.Add(
                        new MeasurementTableColumn(
                            this.m_stringService.GetSettingsCultureString("LblRuns") + " " + (run + 1),
                            new MeasurementCollection(BWRun),
                            this.m_errRes, false));
                }
                // Otherwise use the combined forward and reverse deviations data.
                else
                {
                    // The unchanged readings for this run are used, forward and backward each in
                    // its own list.
                    this.ForwardStatistics.Add(
                        new MeasurementTableColumn(
                            this.m_stringService.GetSettingsCultureString("LblRuns") + " " + (run + 1),
                            new MeasurementCollection(mathUtil.GetMeasurements(run, (int)ChannelInfo.DataSets.FWData)), 
                            this.m_errRes, false));
                    this.ReverseStatistics.Add(
                        new MeasurementTableColumn(
                            this.m_stringService.GetSettingsCultureString("LblRuns") + " " + (run + 1),
                            new MeasurementCollection(mathUtil.GetMeasurements(run, (int)ChannelInfo.DataSets.BWData)), 
                            this.m_errRes, false));
                }
            }
        }

        /// <summary>
        /// Generate and populate the view model for the statistics page
        /// </summary>
        private void PopulateVdi3441Stats()
        {
            //Load units for each data column
            LoadCurrentUnits();

            //Load string values for UI columns
            LoadStaticStrings();

            //Populate analysis measurement data
            this.StatisticsTables = new ObservableCollection<MeasurementTableViewModel>();
            // Needs the units from LoadCurrentUnits and the fresh StatisticsTables created just
            // above, because it adds the three tables to that collection.
            PopulateTables();

            //Populate Feature data
            Results = m_vdiAnalysis.AnalysisResult.Results;
            // Results must be assigned before UpdateFeatures, which reads six keys from it.
            UpdateFeatures();

            //Populate Environment data
            SetEnvrionmentalReadings();
        }

        /// <summary>
        /// Target of PrintCommand; sends the document to the printer rather than previewing it.
        /// </summary>
        private void Print()
        {
            this.PrintDoc(false);
        }

        /// <summary>
        /// Shared by the print and preview commands. It builds the same model as Print(path), but
        /// writes to the temp folder and also includes environment conditions.
        /// </summary>
        private void PrintDoc(bool previewOnly = false)
        {
            if (this.m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                // The same zero-runs guard as Print(path), but with a different message key.
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            var channel = this.m_test.Channels[this.m_channelName];
            int channelRes;
            var unit = SettingsManager.Instance.GetMeasurementUnit(channel, out channelRes);
            int targetRes;
            var targUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test, out targetRes);
            // The XML data and HTML output both go to the temp folder unless OutputFileName
            // overrides the HTML path.
            var filePath = Path.GetTempPath() + "\\VDI3441_Stats_Print.xml";
            var styleSheetFileName = "VDI3441_StatsPrint.xslt";
            var outputFilePath = Path.GetTempPath() + "\\VDI3441_Stats_Print.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                outputFilePath = this.OutputFileName;
            }

            PrintDocument<StatisticsPrintModel> document = new PrintDocument<StatisticsPrintModel>(
                styleSheetFileName,
                filePath,
                outputFilePath);

            //Add the Equipment Used in the Test
            var machineInfo = this.m_test.AxesUnderTest.Machine;
            string slopeRemovedValue = "";
            if (channel.Trend.HasValue)
            {
                var slope = channel.Trend.Value.ToUnit(this.m_slopeUnit);
                // Same slope text as in Print(path): empty without a trend, otherwise rounded to
                // m_slopePrecision and followed by the unit symbol.
                slopeRemovedValue = Math.Round(slope.Quantity, this.m_slopePrecision) + " " +
                                    this.m_slopeUnit.Symbol;
            }

            var axisName = this.m_test.AxesUnderTest.Name;

            StatisticsPrintModel printModel = new StatisticsPrintModel
            {
                AnalysisName = this.m_vdiAnalysis.Name + " _ " + this.m_vdiAnalysis.Year,
                TestNotes = this.TestNotesValue,
                MachineName = machineInfo.Name,
                SerialNumber = machineInfo.SerialNumber,
                TestDateValue = this.m_test.Date,
                AxisName = axisName,
                CharacteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName),
                AnalysisUnit = Unit.ToString(),
                AnalysisUnitName = unit.Name,
                SlopeRemoved = slopeRemovedValue,
                IsBidirectional = this.m_test.Method.TargetInfo.IsBidirectional,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                ScatterFactor = (this.m_vdiAnalysis as AnalysisService).ScatterFactor.ToString(SettingsManager.Instance.GetCurrentCulture())
            };

            printModel.CommentExistence = !string.IsNullOrWhiteSpace(this.TestNotesValue);

            AddEquipmentAndFeatures(printModel);

            // Environment rows are added only when TestConditions exists, i.e. when the test had
            // environmental log entries.
            if (EnvironmentCondition != null)
            {
                printModel.EnvironmentCondition = EnvironmentCondition.ToList();
            }


            // Adds per-target rows and also sets the document header, so it must run before the
            // document is printed or previewed.
            SetSummaryForTarget(channelRes, targetRes, unit,targUnit, document, printModel);

            // Preview shows the document through ViewPdf; otherwise it is sent to Print.
            if (previewOnly)
            {
                document.ViewPdf(printModel);
            }
            else
            {
                document.Print(printModel);
            }
        }

        #region Print Helper Methods

        /// <summary>
        /// Sets the summary for each target -  Forward and Reverse Statistics and Summary for targets
        /// </summary>
        /// <param name="measurementRes">The measurement resolution.</param>
        /// <param name="targetRes">The target resolution.</param>
        /// <param name="unit">The unit.</param>
        /// <param name="document">The document.</param>
        /// <param name="printModel">The printModel model.</param>
        private void SetSummaryForTarget(int measurementRes, int targetRes, IUnit unit,IUnit targUnit, PrintDocument<StatisticsPrintModel> document,
            StatisticsPrintModel printModel)
        {
            //Create pintModel for valid targets
            if (this.m_vdiAnalysis.AnalysisResult.AnalysisInfo is AnalysisService)
            {
                // The target symbol and a new forward list are set only in this branch;
                // ReverseDeviations and Summaries are used as the model provides them.
                printModel.TargetUnit = targUnit.Symbol;
                printModel.ForwardDeviations = new List<StatsData>();
                int numTargets = this.m_test.Method.TargetInfo.NumberOfTargets;
                // numCols counts the target, the runs and the four statistic columns; with 4 runs
                // it is 9, so the mean sits at index 5 and the minus-scatter column at 8.
                int numCols = this.m_test.Method.TargetInfo.NumberOfRuns + NumberOfAddtionalColumn;
                int numRunCols = this.m_test.Method.TargetInfo.NumberOfRuns;
                for (int i = 0; i < numTargets; i++)
                {
                    StatsData forwardData = new StatsData();
                    SetForwardData(measurementRes, targetRes, unit, targUnit, numCols, i, forwardData);
                    // SetForwardData fills Run1 from column 1, and this call adds runs 2 to 5 from
                    // the same list.
                    SetRunForStatData(measurementRes, unit, numRunCols, i, forwardData, ForwardStatistics);
                    printModel.ForwardDeviations.Add(forwardData);

                    StatsData reverseData = new StatsData();
                    SetReverseData(measurementRes, targetRes, unit, targUnit, numCols, i, reverseData);
                    SetRunForStatData(measurementRes, unit, numRunCols, i, reverseData, ReverseStatistics);
                    printModel.ReverseDeviations.Add(reverseData);

                    Summary summaryData = new Summary();
                    SetSummaryData(measurementRes, targetRes, unit, targUnit,i, summaryData);
                    printModel.Summaries.Add(summaryData);
                }
            }

            //Create Header for print model
            document.Header = new PrintDocumentHeader
            {
                Title =
                    m_vdiAnalysis.Name + " - " + m_vdiAnalysis.Year + " " +
                    this.m_stringService.GetSettingsCultureString("StatisticsTableTitle") + ":" +
                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_channel.DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = this.m_test.Name + "   " + this.m_test.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.Result.Operator,
                ChannelName =
                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.Channels[this.m_channelName].DisplayName)
            };
        }

        /// <summary>
        /// Copies runs 2 to 5 of target row i from columns 2 to 5 of the given list. With 3 runs,
        /// Run2 and Run3 are set while Run4 and Run5 stay unset, and runs beyond the fifth have no
        /// print field.
        /// </summary>
        private void SetRunForStatData(int measurementRes, IUnit unit, int num_runs, int i, StatsData data, List<MeasurementTableColumn> statistics)
        {
            if (num_runs > 1)
            {
                data.Run2 = statistics[2].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
            if (num_runs > 2)
            {
                data.Run3 = statistics[3].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
            if (num_runs > 3)
            {
                data.Run4 = statistics[4].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
            if (num_runs > 4)
            {
                data.Run5 = statistics[5].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
        }

        /// <summary>
        /// Target of ViewPdfCommand; runs PrintDoc in preview mode.
        /// </summary>
        private void PrintPreviewCommand()
        {
            this.PrintDoc(true);
        }

        /// <summary>
        /// Set the environment readings for a test
        /// </summary>
        private void SetEnvrionmentalReadings()
        {
            // The flag is cleared on every population and set again only when environment entries
            // exist.
            ContainsEnvironmentInfo = false;
            //Find the environment log
            if (m_test.Result.EnvironmentalLog.Count > 0)
            {
                // TestConditions is created from the test only when its environmental log has
                // entries; the two notices update the bound panel and EnvironmentCondition.
                TestConditions = TestConditionsViewModel.CreateDefault(m_test, null);
                OnPropertyChanged(() => TestConditions);
                OnPropertyChanged(() => EnvironmentCondition);
                ContainsEnvironmentInfo = true;
            }

        }

        /// <summary>
        /// Loads features and formats them for display
        /// </summary>
        private void UpdateFeatures()
        {
            // Both lists are recreated on each population so a settings change replaces the rows
            // rather than appending to them.
            m_featureList = new ArrayList();
            m_featureList1 = new ArrayList();

            // Each of the six keys below must exist in Results; the IDictionary indexer throws
            // KeyNotFoundException on a missing key. Values are converted to m_errUnit and
            // formatted with m_errRes decimals in m_curCulture.
            NameValuePair featureData;
      
            //Maximum reversal
            featureData = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("MaximumReversal"),
                Value = Results["MaximumReversal"].Value.ToUnit(m_errUnit).ToString(m_errRes,m_curCulture)
            };
            m_featureList.Add(featureData);

            //Maximum Scatter
            featureData = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("MaximumScatter"),
                Value = Results["MaximumScatter"].Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture)
            };
            m_featureList.Add(featureData);

            //Positional Uncertainty
            featureData = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("PositionalUncertainty"),
                Value = Results["PositionalUncertainty"].Value.ToUnit(m_errUnit).ToString(m_errRes,m_curCulture)
            };
            m_featureList.Add(featureData);

            //Positional Deviation
            featureData = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("PositionalDeviation"),
                Value = Results["PositionalDeviation"].Value.ToUnit(m_errUnit).ToString(m_errRes,m_curCulture)
            };
            m_featureList.Add(featureData);

            //Mean Reversal
            featureData = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("MeanReversal") + " (U Mean)",
                Value = Results["MeanReversal"].Value.ToUnit(m_errUnit).ToString(m_errRes,m_curCulture)
            };
            // The " (U Mean)" suffix is appended after translation and is not localized.
            m_featureList.Add(featureData);

            //Mean Scatter
            featureData = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("MeanScatter"),
                Value = Results["MeanScatter"].Value.ToUnit(m_errUnit).ToString(m_errRes,m_curCulture)
            };
            m_featureList.Add(featureData);

            // New views are built over the lists, and the property setters raise change notices
            // for the bindings.
            AnalysisFeatures = new ListCollectionView(m_featureList);
            AnalysisFeatures1 = new ListCollectionView(m_featureList1);
            // Position -1 leaves no current item, so no row is shown as selected.
            AnalysisFeatures.MoveCurrentToPosition(-1);
            AnalysisFeatures1.MoveCurrentToPosition(-1);
        }

        #endregion //Print Helper Methods
        /// <summary>
        /// Shared by both print routes. It adds one equipment row per device, the test's run
        /// information and the formatted analysis results.
        /// </summary>
        private void AddEquipmentAndFeatures(StatisticsPrintModel printModel)
        {
            foreach (var item in m_test.Result.Equipment)
            {
                TestEquipmentPrintItem equip = new TestEquipmentPrintItem
                {
                    SerialNumber = item.DeviceInfo.SerialNumber,
                    Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model),
                };
                // The calibration date is filled only when the device has calibration details;
                // otherwise it is left at the print item's default.
                if (item.HasCalibrationDetails)
                {
                    equip.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }
                printModel.TestEquipment.Add(equip);
            }

            // Run information comes from the test document itself, not from the statistic lists.
            printModel.UpdateRunInformation(this.m_test);

            //forward statstics,reverse statistics,Summary  in printmodel.
            var results = new List<FormattedReading>();
            // Formats every result entry with its key translated; the values use Unit and
            // m_errRes, as on screen.
            foreach (var item in m_vdiAnalysis.AnalysisResult.Results)
            {
                results.Add(new FormattedReading
                {
                    Name = m_stringService.GetSettingsCultureString(item.Key),
                    FormattedValue = item.Value.Value.ToUnit(Unit).ToString(m_errRes, this.m_curCulture)
                });
            }

            printModel.AnalysisFeatures = results;

           
        }

        /// <summary>
        /// Builds the same per-target rows as SetSummaryForTarget but leaves the header to the
        /// caller; used by Print(path) after it has created ForwardDeviations.
        /// </summary>
        private void AddSummaryToViewModel(int measurementRes, int targetRes, IUnit unit, IUnit targUnit, StatisticsPrintModel printModel)
        {
            //Create pintModel for valid targets
            int numTargets = this.m_test.Method.TargetInfo.NumberOfTargets;
            // Same column count as in SetSummaryForTarget: runs plus five, used to find the
            // statistic columns from the end of the lists.
            int numCols = this.m_test.Method.TargetInfo.NumberOfRuns + NumberOfAddtionalColumn;
            int numRunCols = this.m_test.Method.TargetInfo.NumberOfRuns;
            for (int i = 0; i < numTargets; i++)
            {
                StatsData forwardData = new StatsData();
                SetForwardData(measurementRes, targetRes, unit, targUnit, numCols, i, forwardData);
                // Fills runs 2 to 5 for this row after SetForwardData has filled Run1.
                SetdataForStatastics(measurementRes, unit, numRunCols, i, forwardData, ForwardStatistics);
                printModel.ForwardDeviations.Add(forwardData);

                StatsData reverseData = new StatsData();
                SetReverseData(measurementRes, targetRes, unit, targUnit, numCols, i, reverseData);
                SetdataForStatastics(measurementRes, unit, numRunCols, i, reverseData, ReverseStatistics);
                printModel.ReverseDeviations.Add(reverseData);

                Summary summaryData = new Summary();
                SetSummaryData(measurementRes, targetRes, unit, targUnit, i, summaryData);
                printModel.Summaries.Add(summaryData);
            }
        }

        /// <summary>
        /// Reads summary row i from the six fixed summary columns; Index is 1-based, e.g. i = 0
        /// gives "1".
        /// </summary>
        private void SetSummaryData(int measurementRes, int targetRes, IUnit unit, IUnit targUnit, int i, Summary summaryData)
        {
            summaryData.Index = (i + 1).ToString();
            // The target uses the target unit and resolution, while the other five fields use the
            // measurement unit and resolution.
            summaryData.Target = this.SummaryStatistics[0].Values[i].ToUnit(targUnit).ToString(targetRes,m_curCulture);
            summaryData.FwScatter = this.SummaryStatistics[1].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            summaryData.FwMean = this.SummaryStatistics[2].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            summaryData.PositionalDeviation = this.SummaryStatistics[3].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            summaryData.BwMean = this.SummaryStatistics[4].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            summaryData.BwScatter = this.SummaryStatistics[5].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
        }

        /// <summary>
        /// Counts back from num_cols to reach the statistic columns regardless of run count. With 2
        /// runs num_cols is 7, so the mean is at 3, the standard deviation at 4 and the scatter
        /// pair at 5 and 6.
        /// </summary>
        private void SetReverseData(int measurementRes, int targetRes, IUnit unit, IUnit targUnit, int num_cols,int i, StatsData reverseData)
        {
            reverseData.Index = (i + 1).ToString();
            reverseData.Target = this.ReverseStatistics[0].Values[i].ToUnit(targUnit).ToString(targetRes,m_curCulture);
            reverseData.Mean = this.ReverseStatistics[num_cols - 4].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            reverseData.StdDeviation = this.ReverseStatistics[num_cols - 3].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            // Holds mean plus scatter for whichever factor PopulateTables used, 3s or 2s.
            reverseData.MeanAdd3s = this.ReverseStatistics[num_cols - 2].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            reverseData.MeanSub3s = this.ReverseStatistics[num_cols - 1].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            // Run1 always comes from column 1, the first run column.
            reverseData.Run1 = this.ReverseStatistics[1].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
        }

        /// <summary>
        /// Same index scheme as SetReverseData, applied to ForwardStatistics; the target is
        /// formatted in the target unit and the rest in the measurement unit.
        /// </summary>
        private void SetForwardData(int measurementRes, int targetRes, IUnit unit, IUnit targUnit, int num_cols, int i, StatsData forwardData)
        {
            forwardData.Index = (i + 1).ToString();
            forwardData.Target = this.ForwardStatistics[0].Values[i].ToUnit(targUnit).ToString(targetRes,m_curCulture);
            forwardData.Mean = this.ForwardStatistics[num_cols - 4].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            forwardData.StdDeviation = this.ForwardStatistics[num_cols - 3].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            forwardData.MeanAdd3s = this.ForwardStatistics[num_cols - 2].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            forwardData.MeanSub3s = this.ForwardStatistics[num_cols - 1].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            forwardData.Run1 = this.ForwardStatistics[1].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
        }

        /// <summary>
        /// Same copying as SetRunForStatData: runs 2 to 5 of row i come from columns 2 to 5, and
        /// fields for runs that do not exist are left unset.
        /// </summary>
        private void SetdataForStatastics(int measurementRes, IUnit unit, int num_runs, int i, StatsData data, List<MeasurementTableColumn> statistics)
        {
            if (num_runs > 1)
            {
                data.Run2 = statistics[2].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
            if (num_runs > 2)
            {
                data.Run3 = statistics[3].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
            if (num_runs > 3)
            {
                data.Run4 = statistics[4].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
            if (num_runs > 4)
            {
                data.Run5 = statistics[5].Values[i].ToUnit(unit).ToString(measurementRes,m_curCulture);
            }
           
        }
        #endregion Methods
    }
}
