/*
 * Hosts the view model of a two-test slope comparison (squareness, linear parallelism or
 * rotational parallelism) between two straightness test channels. A load command records which
 * slot it is for and publishes a test-browser request. The returned compare-view event is routed
 * to LoadTest1 or LoadTest2. Each of these detrends the chosen channel by least squares, reads its
 * slope, and builds a graph; building the graph runs a StraightnessAnalysis whose result is stored
 * through SetResults into Results1 or Results2 and turned into feature rows. Once both tests are
 * present, the print and PDF commands re-query their enablement and
 * RaiseAnalysisInputsAvailableEvent fires. Unit or locale setting changes rebuild graphs, features
 * and slopes, and PrintDoc turns the current state into images and a print document.
 */
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using OxyPlot.Wpf;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.EvvaRel;
using Meltazo.Calibration.UnitService.Interface;
using StraightnessDerived.Printing;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using System.Globalization;

namespace Analysis.Straightness.ViewModels
{
    /// <summary>
    /// Prism bindable view model for one analysis window holding two test slots; it subscribes to
    /// two aggregator events in its constructor, so Dispose must be called to drop those
    /// subscriptions.
    /// </summary>
    public class SqAnalysisViewModel : BindableBase, IDisposable
    {
        /// <summary>
        /// Unit handed to Detrend when a test loads; it is read once in the constructor and not
        /// refreshed by settings changes, unlike m_slopeUnit.
        /// </summary>
        private readonly IUnit m_defaultSlopeUnit;

        private readonly IEventAggregator m_eventAggregator;

        private readonly IStringService m_stringService;

        /// <summary>
        /// Token for the SettingsChangedEvent subscription, given back to Unsubscribe in Dispose.
        /// </summary>
        private readonly SubscriptionToken m_subToken;

        /// <summary>
        /// Token for the LoadInCompareViewCompositeEvent subscription, given back to Unsubscribe in
        /// Dispose.
        /// </summary>
        private readonly SubscriptionToken m_compareSubToken;

        private readonly ITestRepository m_testRepo;

        private readonly IUnitService m_unitService;

        /// <summary>
        /// Feature rows for test 1, rebuilt from scratch each time Results1 is assigned.
        /// </summary>
        private ListCollectionView m_analysisFeatures1;

        private ListCollectionView m_analysisFeatures2;

        private string m_analysisNameString;

        private Measurement m_analysisResult;

        private CultureInfo m_curCulture;

        private string m_currentMachineName;

        private bool m_data1Available;

        private bool m_data2Available;

        private TestDescriptionViewModel m_description1;

        private TestDescriptionViewModel m_description2;

        private string m_errorFormula;

        private string m_featHeading;

        private string m_featHeading2;

        private string m_featName;

        private GraphControlViewModel m_graph1;

        private GraphControlViewModel m_graph2;

        private bool m_isTestFromDiffMachine;

        private string m_lblAnalysisResultName;

        private string m_lblSlope1;

        private string m_lblSlope2;

        /// <summary>
        /// Measurement precision; several calls pass it as an out argument to GetMeasurementUnit,
        /// so it holds whatever the most recent call for either channel returned.
        /// </summary>
        private int m_mearurementPres;

        private AnalysisDocument m_result1;

        private AnalysisDocument m_result2;

        private Measurement m_slope1;

        private Measurement m_slope2;

        /// <summary>
        /// Decimal precision used for every slope and analysis-result string; refreshed on unit or
        /// locale settings changes.
        /// </summary>
        private int m_slopePrecsion;

        /// <summary>
        /// Current slope unit; may be null, in which case the SlopeUnit getter falls back to a unit
        /// looked up from the unit service.
        /// </summary>
        private IUnit m_slopeUnit;

        /// <summary>
        /// Measurement unit of test 1's channel; it must be set before the graph is built, because
        /// building the graph assigns Results1, whose setter converts the features into this unit.
        /// </summary>
        private IUnit m_straightnessUnit;

        /// <summary>
        /// Measurement unit of test 2's channel, used the same way by Results2.
        /// </summary>
        private IUnit m_straightnessUnit2;

        /// <summary>
        /// Target precision; also overwritten as an out argument by GetLocalTargetUnit while graphs
        /// are built.
        /// </summary>
        private int m_targetPrec;

        private string m_testName1;

        private string m_testName2;

        private string m_testNotesValue;

        /// <summary>
        /// Slot that the next compare-view event fills; it starts as First (the enum default) and
        /// is set by the two load handlers.
        /// </summary>
        private TestType m_testRequested;

        /// <summary>
        /// Order matters here: AnalysisName and the string service must be set before
        /// SetLocalizedStaticStrings, which branches on the analysis type. The unit service and
        /// m_slopeUnit must be set before the Measurement values are built from SlopeUnit. The
        /// commands must exist before any load can call VerifyAvailability.
        /// </summary>
        public SqAnalysisViewModel(ITestRepository testRepo, IUnitService unitService, IEventAggregator eventAggregator, IStringService stringService, AnalysisType anlaysisName)
        {
            PrismError = 0;
            m_testRepo = testRepo;
            m_eventAggregator = eventAggregator;
            m_defaultSlopeUnit = SettingsManager.Instance.GetDefaultSlopeUnit();
            m_stringService = stringService;
            AnalysisName = anlaysisName;
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            // Fills labels, the analysis title and the error formula for the chosen analysis type;
            // a type outside the three handled leaves the title and formula unset.
            SetLocalizedStaticStrings();
            m_unitService = unitService;

            LoadChannel1 = new DelegateCommand(LoadChannel1Handler);
            LoadChannel2 = new DelegateCommand(LoadChannel2Handler);
            CloseCommand = new DelegateCommand(CloseCommandHandler);
            // Print and View PDF share CanViewinPdf, so both are enabled only once both tests are
            // set; VerifyAvailability asks them to re-query.
            ViewPdfCommand = new DelegateCommand(ViewPdfCommandHandler, CanViewinPdf);
            this.PrintCommand = new DelegateCommand(this.PrintCommandHandler, this.CanViewinPdf);

            m_mearurementPres = SettingsManager.Instance.MeasurementPrecision;
            m_targetPrec = SettingsManager.Instance.TargetPrecision;
            m_slopePrecsion = SettingsManager.Instance.SlopePrecision;
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();

            Data1Available = Data2Available = false;

            IsTestFromDiffMachine = false;

            m_currentMachineName = "";

            OnPropertyChanged(() => IsTestFromDiffMachine);

            // Zero-valued placeholders so the slope and result strings have a unit symbol before
            // any test is loaded; the AnalysisResult setter also converts its value to SlopeUnit.
            AnalysisResult = new Measurement(0.0, SlopeUnit);
            Slope1Value = new Measurement(0.0, SlopeUnit);
            Slope2Value = new Measurement(0.0, SlopeUnit);
            // Subscriptions are made last, after all state they read is initialised; the tokens
            // are released in Dispose.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            m_compareSubToken = m_eventAggregator.GetEvent<LoadInCompareViewCompositeEvent>().Subscribe(OnLoadInCompareViewEvent);
        }
        /// <summary>
        /// Raised by the close command so the hosting view can close the window.
        /// </summary>
        public event EventHandler CloseRequestEvent;
        /// <summary>
        /// Raised by VerifyAvailability after every load that leaves both slots filled, not only
        /// the first time both are present.
        /// </summary>
        public event EventHandler RaiseAnalysisInputsAvailableEvent;
        /// <summary>
        /// Names the slot a test-browser reply should fill.
        /// </summary>
        private enum TestType
        {
            First,
            Second
        }

        /// <summary>
        /// Result text for display: the number formatted by Measurement.ToString with the slope
        /// precision and current culture, a space, then the unit symbol; empty when the result has
        /// no unit.
        /// </summary>
        public string AnalysisErrorString
        {
            get { return AnalysisResult.Unit != null ? AnalysisResult.ToString(m_slopePrecsion, m_curCulture) + " " + AnalysisResult.Unit.Symbol : ""; }
        }

        /// <summary>
        /// Exposed as ICollectionView for binding; the change notice is raised by the Results1
        /// setter, because the field is replaced rather than mutated.
        /// </summary>
        public ICollectionView AnalysisFeatures1 { get { return m_analysisFeatures1; } }

        public ICollectionView AnalysisFeatures2 { get { return m_analysisFeatures2; } }

        /// <summary>
        /// Chooses the labels, formula, warning text and printed error expression; the three
        /// handled values are Squareness, Parallelism and RotationalParallelism.
        /// </summary>
        public AnalysisType AnalysisName { get; set; }

        public string AnalysisNameString
        {
            get { return m_analysisNameString; }
            set
            {
                m_analysisNameString = value;
                OnPropertyChanged(() => AnalysisNameString);
            }
        }

        /// <summary>
        /// The setter stores the value converted to SlopeUnit and notifies only
        /// AnalysisErrorString, which is the string bound for display.
        /// </summary>
        public Measurement AnalysisResult
        {
            get { return m_analysisResult; }
            set
            {
                m_analysisResult = value.ToUnit(this.SlopeUnit);
                OnPropertyChanged(() => AnalysisErrorString);
            }
        }

        /// <summary>
        /// Channel key used to index TestDoc.Channels of Test1; set together with Test1 in
        /// LoadTest1.
        /// </summary>
        public string Channel1 { get; set; }

        public string Channel2 { get; set; }

        public ICommand CloseCommand { get; private set; }

        public bool Data1Available
        {
            get { return m_data1Available; }
            set
            {
                m_data1Available = value;
                OnPropertyChanged(() => Data1Available);
            }
        }

        public bool Data2Available
        {
            get { return m_data2Available; }
            set
            {
                m_data2Available = value;
                OnPropertyChanged(() => Data2Available);
            }
        }

        /// <summary>
        /// Raises a change notice only when a different view model instance is assigned.
        /// </summary>
        public TestDescriptionViewModel Description1
        {
            get { return m_description1; }
            set
            {
                if (m_description1 != value)
                {
                    m_description1 = value;
                    OnPropertyChanged(() => Description1);
                }
            }
        }

        public TestDescriptionViewModel Description2
        {
            get { return m_description2; }
            set
            {
                if (m_description2 != value)
                {
                    m_description2 = value;
                    OnPropertyChanged(() => Description2);
                }
            }
        }

        public string ErrorFormula
        {
            get { return m_errorFormula; }
            set
            {
                m_errorFormula = value;
                OnPropertyChanged(() => ErrorFormula);
            }
        }

        public string FeatureHeading
        {
            get { return m_featHeading; }
            set
            {
                m_featHeading = value;
                OnPropertyChanged(() => FeatureHeading);
            }
        }

        public string FeatureHeading2
        {
            get { return m_featHeading2; }
            set
            {
                m_featHeading2 = value;
                OnPropertyChanged(() => FeatureHeading2);
            }
        }

        public string FeatureName
        {
            get { return m_featName; }
            set
            {
                m_featName = value;
                OnPropertyChanged(() => FeatureName);
            }
        }

        /// <summary>
        /// Backed by m_testName1; holds the test document name and notifies only on change.
        /// </summary>
        public string FileName1
        {
            get { return m_testName1; }
            set
            {
                if (m_testName1 != value)
                {
                    m_testName1 = value;
                    OnPropertyChanged(() => FileName1);
                }
            }
        }

        public string FileName2
        {
            get { return m_testName2; }
            set
            {
                if (m_testName2 != value)
                {
                    m_testName2 = value;
                    OnPropertyChanged(() => FileName2);
                }
            }
        }

        /// <summary>
        /// Replaced with a freshly built graph view model on each load and on each unit or locale
        /// change.
        /// </summary>
        public GraphControlViewModel GraphData1
        {
            get { return m_graph1; }
            set
            {
                m_graph1 = value;
                OnPropertyChanged(() => GraphData1);
            }
        }

        public GraphControlViewModel GraphData2
        {
            get { return m_graph2; }
            set
            {
                m_graph2 = value;
                OnPropertyChanged(() => GraphData2);
            }
        }

        /// <summary>
        /// True when both tests are loaded and their machine names differ; maintained by
        /// ValidateMachineCriteria.
        /// </summary>
        public bool IsTestFromDiffMachine
        {
            get { return m_isTestFromDiffMachine; }
            set
            {
                m_isTestFromDiffMachine = value;
                OnPropertyChanged(() => IsTestFromDiffMachine);
            }
        }

        public string LblAnalysisResultName
        {
            get { return m_lblAnalysisResultName; }
            set
            {
                m_lblAnalysisResultName = value;
                OnPropertyChanged(() => LblAnalysisResultName);
            }
        }

        public string LblSlope1
        {
            get { return m_lblSlope1; }
            set
            {
                m_lblSlope1 = value; OnPropertyChanged(() => LblSlope1);
            }
        }

        public string LblSlope2
        {
            get { return m_lblSlope2; }
            set { m_lblSlope2 = value; OnPropertyChanged(() => LblSlope2); }
        }

        public ICommand LoadChannel1 { get; private set; }

        public DelegateCommand LoadChannel2 { get; private set; }

        /// <summary>
        /// When non-empty, replaces the default temp-folder HTML output path used by PrintDoc.
        /// </summary>
        public string OutputFileName { get; set; }

        public DelegateCommand PrintCommand { get; private set; }

        /// <summary>
        /// Prism error term that appears as the leading number in the printed squareness
        /// expression; starts at zero.
        /// </summary>
        public double PrismError { get; set; }

        /// <summary>
        /// The value must not be null, because GetFeatures reads its Results. Rebuilding with
        /// m_straightnessUnit puts the rows in the current unit, and MoveCurrentToPosition(-1)
        /// leaves the view with no current item, so nothing appears selected.
        /// </summary>
        public AnalysisDocument Results1
        {
            get { return m_result1; }
            set
            {
                m_result1 = value;

                m_analysisFeatures1 = GetFeatures(value, m_straightnessUnit);
                m_analysisFeatures1.MoveCurrentToPosition(-1);
                OnPropertyChanged(() => AnalysisFeatures1);
            }
        }

        /// <summary>
        /// Same as Results1 but for the second test, converting into m_straightnessUnit2.
        /// </summary>
        public AnalysisDocument Results2
        {
            get { return m_result2; }
            set
            {
                m_result2 = value;
                m_analysisFeatures2 = this.GetFeatures(value, m_straightnessUnit2);
                m_analysisFeatures2.MoveCurrentToPosition(-1);
                OnPropertyChanged(() => AnalysisFeatures2);
            }
        }

        /// <summary>
        /// Slope of test 1 as text with slope precision, culture and unit symbol; empty when the
        /// slope has no unit.
        /// </summary>
        public string Slope1
        {
            get { return Slope1Value.Unit != null ? Slope1Value.ToString(m_slopePrecsion, m_curCulture) + " " + Slope1Value.Unit.Symbol : ""; }
        }

        /// <summary>
        /// Assigning notifies Slope1, the formatted string, rather than this property.
        /// </summary>
        public Measurement Slope1Value
        {
            get { return m_slope1; }
            set
            {
                m_slope1 = value;
                OnPropertyChanged(() => Slope1);
            }
        }

        public string Slope2
        {
            get { return Slope2Value.Unit != null ? Slope2Value.ToString(m_slopePrecsion, m_curCulture) + " " + Slope2Value.Unit.Symbol : ""; }
        }

        public Measurement Slope2Value
        {
            get { return m_slope2; }
            set
            {
                m_slope2 = value;
                OnPropertyChanged(() => Slope2);
            }
        }

        /// <summary>
        /// Falls back to microns-per-metre from the unit service when no slope unit is configured,
        /// so a slope unit is always supplied to the conversions.
        /// </summary>
        public IUnit SlopeUnit
        {
            get
            {
                return m_slopeUnit == null ? m_unitService.FindUnit("microns_per_metre", "UT_SQUARENESS") : m_slopeUnit;
            }

            // Only OnSettingsChanged replaces the slope unit after construction.
            private set
            {
                m_slopeUnit = value;
            }
        }

        public ITest Test1 { get; set; }

        public ITest Test2 { get; set; }

        /// <summary>
        /// Raises no change notice; PrintDoc and CreatePrintModels overwrite it with the notes of
        /// the test they are currently handling.
        /// </summary>
        public string TestNotesValue
        {
            get { return m_testNotesValue; }
            set
            {
                m_testNotesValue = value;
            }
        }

        public DelegateCommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Text shown when the two tests come from different machines; its change notice is raised
        /// from ValidateMachineCriteria.
        /// </summary>
        public string WarningWithDifferentMachine { get; private set; }

        /// <summary>
        /// Releases the commands and event subscriptions; the instance should not be used
        /// afterwards.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Routes a fresh analysis result to a slot: id 0 assigns Results1 and any other id assigns
        /// Results2, so the graph builders pass 0 for test 1 and 1 for test 2.
        /// </summary>
        public void SetResults(AnalysisDocument result, int id)
        {
            if (id == 0) Results1 = result;
            else Results2 = result;
        }

        /// <summary>
        /// Clears the command references and unsubscribes both aggregator events using the tokens
        /// saved in the constructor.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.LoadChannel1 = null;
                this.LoadChannel2 = null;
                this.CloseCommand = null;
                this.ViewPdfCommand = null;
                this.PrintCommand = null;

                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
                m_eventAggregator.GetEvent<Meltazo.Calibration.Valrevia.Infrastructure.Library.Events.LoadInCompareViewCompositeEvent>().Unsubscribe(m_compareSubToken);
            }
        }

        /// <summary>
        /// Fills three parallel lists for printing. CreatePrintModels reads them by the same index,
        /// so entry i of each list must belong to the same test. With both slots loaded each list
        /// gets two entries, slot 1 first.
        /// </summary>
        private void AddTestsChannelNameAnalysisResults(List<ITest> analysisTests,
                                                        List<string> channelNames,
                                                        List<AnalysisDocument> analysisResults)
        {
            // Due to odd behaviour sometimes when Run Button is pressed twice in simulation yields Test1 to change mid process. causing a crash. 
            // Do Not manipulate the Member Object that is from the textbox!!
            if (Test1 != null)
                analysisTests.Add(Test1);

            if (Test2 != null)
                analysisTests.Add(Test2);

            if (!string.IsNullOrEmpty(Channel1))
                channelNames.Add(Channel1);

            if (!string.IsNullOrEmpty(Channel2))
                channelNames.Add(Channel2);

            if (m_result1 != null)
                analysisResults.Add(m_result1);

            if (m_result2 != null)
                analysisResults.Add(m_result2);
        }

        /// <summary>
        /// Enables printing and PDF viewing only when both slots hold a test.
        /// </summary>
        private bool CanViewinPdf()
        {
            if (Test1 != null && Test2 != null) return true;

            return false;
        }

        /// <summary>
        /// Invokes CloseRequestEvent directly with this view model as sender.
        /// </summary>
        private void CloseCommandHandler()
        {
            CloseRequestEvent(this, new EventArgs());
        }

        /// <summary>
        /// Writes the error expression with the actual slope numbers into the print model and picks
        /// the localized error and calculation headings. A second slope that is not positive (zero
        /// included) is wrapped in parentheses. For example, with slopes 12.5 and -3.1: squareness
        /// with PrismError 0 gives "0 - (12.5 + (-3.1))", parallelism gives "12.5 - (-3.1)", and
        /// rotational parallelism gives "(12.5 + (-3.1))/2".
        /// </summary>
        private void ConstructErrorValuesString(StraightnessAnalysis_Plot_Printing plotModel)
        {
            string errorValue = "";
            string slopeCh1String = Slope1Value.ToString(m_slopePrecsion, m_curCulture);
            string slopeCh2String = Slope2Value.ToString(m_slopePrecsion, m_curCulture);

            if (AnalysisName == AnalysisType.Squareness)
            {
                // PrismError is concatenated using double's default formatting, not the slope
                // precision and m_curCulture used for the slopes.
                errorValue = PrismError + " - (" + slopeCh1String;
                if (m_slope2.Quantity > 0)
                    errorValue = errorValue + " + " + slopeCh2String;
                else
                    errorValue = errorValue + " + (" + slopeCh2String + ")";

                errorValue = errorValue + ")";
                plotModel.AnalysisErrorType = m_stringService.GetSettingsCultureString("SquarenessError");
                plotModel.AnalysisCalculationType = m_stringService.GetSettingsCultureString("SquarenessCalculations");
            }
            else if (AnalysisName == AnalysisType.Parallelism)
            {
                errorValue = slopeCh1String;
                if (m_slope2.Quantity > 0)
                    errorValue = errorValue + " - " + slopeCh2String;
                else
                    errorValue = errorValue + " - (" + slopeCh2String + ")";

                plotModel.AnalysisErrorType = m_stringService.GetSettingsCultureString("Parallelism");
                plotModel.AnalysisCalculationType = m_stringService.GetSettingsCultureString("PrallelismCalculations");
            }
            else if (AnalysisName == AnalysisType.RotationalParallelism)
            {
                errorValue = "(" + slopeCh1String;
                if (m_slope2.Quantity > 0)
                    errorValue = errorValue + " + " + slopeCh2String;
                else
                    errorValue = errorValue + " + (" + slopeCh2String + ")";

                errorValue = errorValue + ")/2";
                plotModel.AnalysisErrorType = m_stringService.GetSettingsCultureString("RotationalParallelism");
                plotModel.AnalysisCalculationType = m_stringService.GetSettingsCultureString("RotationalParallelismCalculations");
            }

            // Stays empty when AnalysisName is none of the three handled types.
            plotModel.AnalysisValueString = errorValue;
        }

        /// <summary>
        /// Restyles graph 1 for a light output: it copies the colour palette, makes the backgrounds
        /// and legend background undefined, moves the legend outside the plot, and turns text, plot
        /// border and every axis tickline black.
        /// </summary>
        private void ConvertGraph1AxisLabelToBlack()
        {
            GraphData1.GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
            GraphData1.GraphData.PlotAreaBackground = OxyColors.Undefined;
            GraphData1.GraphData.Background = OxyColors.Undefined;
            GraphData1.GraphData.Legend().LegendBackground = OxyColors.Undefined;
            GraphData1.GraphData.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
            GraphData1.GraphData.TextColor = OxyColors.Black;
            GraphData1.GraphData.Legend().LegendTextColor = OxyColors.Black;
            GraphData1.GraphData.PlotAreaBorderColor = OxyColors.Black;

            for (int Idx = 0; Idx < GraphData1.GraphData.Axes.Count; Idx++)
            {
                GraphData1.GraphData.Axes[Idx].TicklineColor = OxyColors.Black;
            }
        }

        /// <summary>
        /// Same restyling as ConvertGraph1AxisLabelToBlack, applied to graph 2.
        /// </summary>
        private void ConvertGraph2AxisLabelToBlack()
        {
            GraphData2.GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
            GraphData2.GraphData.PlotAreaBackground = OxyColors.Undefined;
            GraphData2.GraphData.Background = OxyColors.Undefined;
            GraphData2.GraphData.Legend().LegendBackground = OxyColors.Undefined;
            GraphData2.GraphData.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;
            GraphData2.GraphData.TextColor = OxyColors.Black;
            GraphData2.GraphData.Legend().LegendTextColor = OxyColors.Black;
            GraphData2.GraphData.PlotAreaBorderColor = OxyColors.Black;

            for (int Idx = 0; Idx < GraphData2.GraphData.Axes.Count; Idx++)
            {
                GraphData2.GraphData.Axes[Idx].TicklineColor = OxyColors.Black;
            }
        }

        /// <summary>
        /// Builds one print model per test. The test's position in analysisTests selects its
        /// channel name and analysis result at the same index. Features are converted to the
        /// channel's measurement unit and formatted with the precision that GetMeasurementUnit
        /// returns.
        /// </summary>
        private List<StraightnessAnalysisPrintModel> CreatePrintModels(List<ITest> analysisTests, List<string> channelNames, List<AnalysisDocument> analysisResults)
        {
            int numOfPrintRecords = 0;
            var modelList = new List<StraightnessAnalysisPrintModel>();

            foreach (var test in analysisTests)
            {
                IMachineInfo machineInfo = null;
                ChannelInfo channelInfo = null;
                List<FormattedReading> analysisFeatures = new List<FormattedReading>();
                string slopeString = string.Empty;
                string channelDisplayName = string.Empty;
                string testName = string.Empty;
                string printFileName = string.Empty;
                var root = AssemblyInformationProvider.GetApplicationPath();

                IUnit printUnit = null;

                string channel = channelNames[numOfPrintRecords];

                machineInfo = test.TestDoc.AxesUnderTest.Machine; // Get Machine Info
                channelInfo = test.TestDoc.Channels[channelNames[numOfPrintRecords]];
                // The out argument overwrites the shared m_mearurementPres, which is then used
                // below to format this test's features.
                printUnit = SettingsManager.Instance.GetMeasurementUnit(channelInfo, out m_mearurementPres);
                // With no trend stored on the channel, the slope text stays empty in the printed
                // model.
                if (test.TestDoc.Channels[channelNames[numOfPrintRecords]].Trend != null)
                {
                    var slopeVal = (Measurement)test.TestDoc.Channels[channelNames[numOfPrintRecords]].Trend;
                    slopeVal = slopeVal.ToUnit(this.SlopeUnit);
                    slopeString = slopeVal.ToString(m_slopePrecsion, m_curCulture);
                    slopeString = slopeString + " " + SlopeUnit.Symbol;
                }
                testName = test.TestDoc.AxesUnderTest.Name;
                channelDisplayName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channelInfo.DisplayName);
                int TestNameLength = test.TestDoc.Name.Length;
                TestNotesValue = ModuleTestNoteProvider.GetTestComments(test.TestDoc);
                // A name longer than 150 characters is cut for FileName (a 160-character name
                // keeps its first 150 plus ".."). TestDocumentName uses a 65-character cut.
                // ImagePath numbers from 1, matching the StraightnessPlot_Test1/2.png files
                // exported by PrintDoc.
                StraightnessAnalysisPrintModel printModel = new StraightnessAnalysisPrintModel
                {
                    AnalysisName = analysisResults[numOfPrintRecords].AnalysisInfo.Name + " - " + analysisResults[numOfPrintRecords].AnalysisInfo.Year,
                    TestNotes = TestNotesValue,
                    CommentExistence = TestNotesValue != null && TestNotesValue != ""
                ? true : false,
                    MachineName = machineInfo.Name,
                    SerialNumber = machineInfo.SerialNumber,
                    TestDateValue = test.TestDoc.Date,
                    AxisName = testName,
                    CharacteristicName = channelDisplayName,
                    AnalysisUnit = printUnit.Name,
                    SlopeRemoved = slopeString,
                    CompanyLogo = SettingsManager.Instance.LogoPath,
                    Title = test.TestDoc.Method.Title,
                    FileName = TestNameLength > 150 ? test.TestDoc.Name.Substring(0, 150) + ".." : test.TestDoc.Name,
                    ImagePath = @"StraightnessPlot_Test" + (numOfPrintRecords + 1) + ".png",
                    TestDocumentName = TestNameLength > 65 ? test.TestDoc.Name.Substring(0, 65) + ".." : test.TestDoc.Name
                };

                // One equipment row per item; the calibration date is filled only when the item
                // has calibration details.
                foreach (EquipmentItem equipmentItem in test.TestDoc.Result.Equipment)
                {
                    TestEquipmentPrintItem printItem = new TestEquipmentPrintItem();
                    var currentDevice = equipmentItem.DeviceInfo;
                    printItem.Model = m_stringService.TryGetLocalisedString(equipmentItem.DeviceInfo.Model);
                    printItem.SerialNumber = equipmentItem.DeviceInfo.SerialNumber;
                    if (equipmentItem.HasCalibrationDetails)
                        printItem.CalibrationDateValue = equipmentItem.CalibrationInfo.CalibrationDate;

                    printModel.TestEquipment.Add(printItem);
                }

                printModel.UpdateRunInformation(test.TestDoc);

                // Each result key is localized for the row name, and its value is converted to the
                // channel's print unit.
                foreach (KeyValuePair<string, IAnalysisFeature> analysisFeature in analysisResults[numOfPrintRecords].Results)
                {
                    analysisFeatures.Add(new FormattedReading { Name = m_stringService.GetSettingsCultureString(analysisFeature.Key), FormattedValue = analysisFeature.Value.Value.ToUnit(printUnit).ToString(m_mearurementPres, m_curCulture) });
                }

                printModel.AnalysisFeatures = analysisFeatures;

                modelList.Add(printModel);
                numOfPrintRecords++;
            }

            return modelList;
        }

        /// <summary>
        /// Turns an analysis result into display rows. Only entries whose value is an
        /// AnalysisFeature are kept; each is converted to the given unit, named with its localized
        /// string, and keeps its min and max run and target numbers. Rows follow the enumeration
        /// order of Results.
        /// </summary>
        private ListCollectionView GetFeatures(AnalysisDocument value, IUnit straightnessUnit)
        {
            var data = new ArrayList();

            // Just because the resulting features are straighntess measures, doesnt mean we have to display them in 
            // straightness precision.
            // same with machine units for now
            var featurePrec = SettingsManager.Instance.MeasurementPrecision;

            foreach (KeyValuePair<string, IAnalysisFeature> pair in value.Results)
            {
                var analysisFeature = pair.Value as AnalysisFeature;
                if (analysisFeature != null)
                {
                    var featureValue = analysisFeature.Value.ToUnit(straightnessUnit);
                    var straightness = new AnalysisFeature(analysisFeature.Name, m_stringService.GetSettingsCultureString(analysisFeature.Name), straightnessUnit, featureValue.Quantity, featurePrec, m_curCulture)
                    {
                        MaxRunNumber = analysisFeature.MaxRunNumber,
                        MinRunNumber = analysisFeature.MinRunNumber,
                        MaxTargetNumber = analysisFeature.MaxTargetNumber,
                        MinTargetNumber = analysisFeature.MinTargetNumber
                    };
                    data.Add(straightness);
                }
            }
            return new ListCollectionView(data);
        }

        /// <summary>
        /// The slot is recorded before the browser request goes out, so the reply event is routed
        /// to slot 1.
        /// </summary>
        private void LoadChannel1Handler()
        {
            m_testRequested = TestType.First;
            ShowTestBrowser();
        }

        /// <summary>
        /// Records slot 2 so the reply event is routed to LoadTest2.
        /// </summary>
        private void LoadChannel2Handler()
        {
            m_testRequested = TestType.Second;
            ShowTestBrowser();
        }

        /// <summary>
        /// Test1 and Channel1 are stored even when the test is not an AnalysisTestDocument, but
        /// only such documents are detrended, graphed and analysed. Bidirectional methods average
        /// the trend over all runs, and others use run by run. The slope is read from the channel's
        /// Trend after Detrend and converted to SlopeUnit. The straightness unit is set before the
        /// graph is built because the graph build assigns Results1.
        /// </summary>
        private void LoadTest1(ITest test, string channel)
        {
            Test1 = test;
            Channel1 = channel;
            var analysisTestDoc = Test1 as AnalysisTestDocument;
            TrendAvgCalcType trendAvgCalcType = TrendAvgCalcType.RunByRun;

            if (analysisTestDoc != null)
            {
                FileName1 = Test1.TestDoc.Name;
                Description1 = new TestDescriptionViewModel(Test1.TestDoc, m_eventAggregator);

                if (analysisTestDoc.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    trendAvgCalcType = TrendAvgCalcType.AveragingAll;
                }

                analysisTestDoc.Detrend(Channel1, DetrendMethod.LeastSquaresFit, trendAvgCalcType, m_defaultSlopeUnit);
                Slope1Value = ((Measurement)analysisTestDoc.TestDoc.Channels[Channel1].Trend).ToUnit(this.SlopeUnit);

                m_straightnessUnit = SettingsManager.Instance.GetMeasurementUnit(Test1.TestDoc.Channels[Channel1], out m_mearurementPres);

                if (m_straightnessUnit != null) FeatureHeading = m_stringService.GetSettingsCultureString("LblValue") + " [" + m_straightnessUnit.Symbol + "]";
                else FeatureHeading = m_stringService.GetSettingsCultureString("LblValue");

                GraphData1 = PopulateChannelTripletData(Test1, Channel1, 0);
            }
            // Marked available even if the document could not be analysed; VerifyAvailability then
            // checks whether both slots are filled.
            Data1Available = true;
            VerifyAvailability();
        }

        /// <summary>
        /// Mirrors LoadTest1 for slot 2, writing Test2, Channel2, Slope2Value, m_straightnessUnit2,
        /// FeatureHeading2, GraphData2 and, through the graph build, Results2.
        /// </summary>
        private void LoadTest2(ITest test, string channel)
        {
            Test2 = test;
            Channel2 = channel;
            TrendAvgCalcType trendAvgCalcType = TrendAvgCalcType.RunByRun;
            var analysisTestDoc = Test2 as AnalysisTestDocument;

            if (analysisTestDoc != null)
            {
                if (analysisTestDoc.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    trendAvgCalcType = TrendAvgCalcType.AveragingAll;
                }

                FileName2 = Test2.TestDoc.Name;
                Description2 = new TestDescriptionViewModel(Test2.TestDoc, m_eventAggregator);
                analysisTestDoc.Detrend(Channel2, DetrendMethod.LeastSquaresFit, trendAvgCalcType, m_defaultSlopeUnit);
                Slope2Value = ((Measurement)analysisTestDoc.TestDoc.Channels[Channel2].Trend).ToUnit(this.SlopeUnit);

                m_straightnessUnit2 = SettingsManager.Instance.GetMeasurementUnit(Test2.TestDoc.Channels[Channel2], out m_mearurementPres);

                if (m_straightnessUnit2 != null) FeatureHeading2 = m_stringService.GetSettingsCultureString("LblValue") + " [" + m_straightnessUnit2.Symbol + "]";
                else FeatureHeading2 = m_stringService.GetSettingsCultureString("LblValue");

                GraphData2 = PopulateChannelTripletData(Test2, Channel2, 1);
            }
            Data2Available = true;
            VerifyAvailability();
        }

        /// <summary>
        /// Handles the test-browser reply. Exactly one channel is accepted, and any other count
        /// throws. The chosen test is compared against the other slot before loading, so picking
        /// the same test twice throws before the slot is replaced. The loaded test's machine name
        /// is kept to filter the next browser request, and the machine check is re-run.
        /// </summary>
        private void OnLoadInCompareViewEvent(LoadInCompareViewEventArgs loadInCompareViewEventArgs)
        {
            if (loadInCompareViewEventArgs.Channels.Count != 1)
            {
                throw new ArgumentException("loadInCompareViewEventArgs");
            }

            LoadTestEventArgs test = loadInCompareViewEventArgs.Channels.First();

            if (m_testRequested == TestType.First)
            {
                ValidateFiles(test.Test, Test2);
                LoadTest1(test.Test, test.ChannelName);
            }
            else
            {
                ValidateFiles(Test1, test.Test);
                LoadTest2(test.Test, test.ChannelName);
            }

            m_currentMachineName = test.Test.TestDoc.AxesUnderTest.Machine.Name;
            ValidateMachineCriteria();
            OnPropertyChanged(() => IsTestFromDiffMachine);
        }

        /// <summary>
        /// Reacts only when the settings key contains "Units" or "Locale". It refreshes the slope
        /// unit, precisions, culture and labels, then for each loaded slot recomputes the channel
        /// unit, heading, graph and feature rows, and finally re-expresses the stored result and
        /// slopes in the new slope unit.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload settings)
        {
            if (settings.SettingsKey.Contains("Units") || settings.SettingsKey.Contains("Locale"))
            {
                SlopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
                m_targetPrec = SettingsManager.Instance.TargetPrecision;
                m_slopePrecsion = SettingsManager.Instance.SlopePrecision;
                m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                SetLocalizedStaticStrings();
                if (Test1 != null)
                {
                    m_straightnessUnit = SettingsManager.Instance.GetMeasurementUnit(Test1.TestDoc.Channels[Channel1], out m_mearurementPres);
                    // Rebuilding the graph re-runs the analysis, which already assigns Results1
                    // through SetResults; the reassignment below rebuilds the rows once more from
                    // the same result.
                    this.GraphData1 = PopulateChannelTripletData(Test1, Channel1, 0);

                    if (m_straightnessUnit != null) FeatureHeading = m_stringService.GetSettingsCultureString("LblValue") + " [" + m_straightnessUnit.Symbol + "]";
                    else FeatureHeading = m_stringService.GetSettingsCultureString("LblValue");

                    Results1 = m_result1;
                }

                if (Test2 != null)
                {
                    m_straightnessUnit2 = SettingsManager.Instance.GetMeasurementUnit(Test2.TestDoc.Channels[Channel2], out m_mearurementPres);

                    if (m_straightnessUnit2 != null) FeatureHeading2 = m_stringService.GetSettingsCultureString("LblValue") + " [" + m_straightnessUnit2.Symbol + "]";
                    else FeatureHeading2 = m_stringService.GetSettingsCultureString("LblValue");

                    GraphData2 = PopulateChannelTripletData(Test2, Channel2, 1);

                    Results2 = m_result2;
                }

                // The setters notify the formatted strings, so the displayed values switch to the
                // new unit.
                AnalysisResult = this.AnalysisResult.ToUnit(this.SlopeUnit);
                Slope1Value = Slope1Value.ToUnit(this.SlopeUnit);
                Slope2Value = Slope2Value.ToUnit(this.SlopeUnit);
            }
        }

        /// <summary>
        /// Builds the graph for one channel and, as a side effect, stores the analysis result for
        /// slot testId. Unidirectional methods go to PopulateUniDirectionalTripletPlotData.
        /// Bidirectional ones get two filled bands: one between the mean forward and mean reverse
        /// curves, and one between the max and min accuracy curves.
        /// </summary>
        private GraphControlViewModel PopulateChannelTripletData(ITest loadedTest, string channelName, int testId)
        {
            GraphControlViewModel graphVm = new GraphControlViewModel(m_curCulture, m_eventAggregator);
            StraightnessAnalysis m_dataAnalysis = new StraightnessAnalysis(m_stringService);

            // We need to check if we are dealing with a unidirectional test.
            // Because the method.TargetInfo is virtual, it exposes the unidirectional targets information as well when test is bidirectional
            // Likewise for unidirectional test, the Method.ReversePoints points to the last point of the forward target.
            if (!loadedTest.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                graphVm = PopulateUniDirectionalTripletPlotData(loadedTest, channelName, testId);
                return graphVm;
            }

            // hopefully we got a valid channel name
            ChannelInfo channelInfo = loadedTest.TestDoc.Channels[channelName];

            // Both out arguments overwrite the shared precision fields, which then feed the
            // graph's unit specs.
            IUnit printUnit = SettingsManager.Instance.GetMeasurementUnit(channelInfo, out m_mearurementPres);
            IUnit measurementUnit = SettingsManager.Instance.GetLocalTargetUnit(loadedTest.TestDoc, out m_targetPrec);

            GraphUnitSpecs _unitSpec = new GraphUnitSpecs(measurementUnit.Symbol, m_targetPrec, printUnit.Symbol, m_mearurementPres);

            // Primaray objective is to create a plot that shows accuracy against the fwd and reverse.
            // form there we can then consider analysis meaures like RMS and TMP.
            m_dataAnalysis.Analyse(loadedTest as AnalysisTestDocument, channelName);

            var maxSeriesPoints = m_dataAnalysis.Series["Max Accuracy"];
            var minSeriesPoints = m_dataAnalysis.Series["Min Accuracy"];
            var fwdSeriesPoints = m_dataAnalysis.Series["Mean Forward"];
            var revSeriesPoints = m_dataAnalysis.Series["Mean Reverse"];

            // Updates Results1 or Results2 right after analysis, before any graph object is built.
            SetResults(m_dataAnalysis.AnalysisResult, testId);

            // create bidirectional graph
            graphVm.Reset();
            graphVm.GraphData = new PlotModel { Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channelInfo.DisplayName) ?? "" };
            graphVm.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"), measurementUnit.Symbol, "X", AxisPosition.Bottom);
            graphVm.AddYAxis("Error", printUnit.Symbol, "BidirPlot");

            // Forward band: Points carry the mean forward values and Points2 the mean reverse
            // values, drawn in tomato at alpha 120.
            LonsbroughAreaSeries fwdSeries = GraphFactory.CreateAreaSeries(m_stringService.GetSettingsCultureString("BidirPlotName"), OxyColors.Tomato, OxyColors.Red, "X", m_stringService.GetSettingsCultureString("BidirPlotName"), _unitSpec, 120);
            fwdSeries.YAxisKey = "BidirPlot";
            fwdSeries.Color = OxyColor.FromAColor(120, OxyColors.Tomato);

            // Accuracy band: Points carry the max accuracy values and Points2 the min accuracy
            // values, drawn in light blue at alpha 80.
            LonsbroughAreaSeries revSeries = GraphFactory.CreateAreaSeries(m_stringService.GetSettingsCultureString("BidirPlotName"), OxyColors.LightBlue, OxyColors.CadetBlue, "X", m_stringService.GetSettingsCultureString("BidirPlotName"), _unitSpec, 80);
            revSeries.YAxisKey = "BidirPlot";
            revSeries.Color = OxyColor.FromAColor(80, OxyColors.LightBlue);

            // One point per target. X is the nominal target of run 0 in the target unit, and Y is
            // in the channel's print unit; each analysis series must hold at least NumberOfTargets
            // entries.
            for (int i = 0; i < loadedTest.TestDoc.Method.TargetInfo.NumberOfTargets; i++)
            {
                double targetValue_inMeasName = loadedTest.TestDoc.Result.Runs[0].NominalTargets[i].ToUnit(measurementUnit).Quantity;
                double maxSeriesValue_inPrintUnit = maxSeriesPoints[i].ToUnit(printUnit).Quantity;
                double minSeriesValue_inPrintUnit = minSeriesPoints[i].ToUnit(printUnit).Quantity;

                fwdSeries.Points.Add(new DataPoint(targetValue_inMeasName, fwdSeriesPoints[i].ToUnit(printUnit).Quantity));
                fwdSeries.Points2.Add(new DataPoint(targetValue_inMeasName, revSeriesPoints[i].ToUnit(printUnit).Quantity));

                revSeries.Points.Add(new DataPoint(targetValue_inMeasName, maxSeriesValue_inPrintUnit));
                revSeries.Points2.Add(new DataPoint(targetValue_inMeasName, minSeriesValue_inPrintUnit));
            }

            graphVm.AddSeries(revSeries);
            graphVm.AddSeries(fwdSeries);
            graphVm.ShowLegend = false;
            graphVm.UpdateGraph(true);

            // need to write the values to the ViewModel so that the written to the to the various output formats.
            return graphVm;
        }

        /// <summary>
        /// Unidirectional version of the graph build: a single line of mean forward values over a
        /// max-to-min accuracy band, with the same side effects on the shared precisions and on
        /// Results1 or Results2 through SetResults.
        /// </summary>
        private GraphControlViewModel PopulateUniDirectionalTripletPlotData(ITest loadedTest, string channelName, int testId)
        {
            GraphControlViewModel graphVm = new GraphControlViewModel(m_curCulture, m_eventAggregator);
            StraightnessAnalysis m_dataAnalysis = new StraightnessAnalysis(m_stringService);
            ChannelInfo channelInfo = null;
            channelInfo = loadedTest.TestDoc.Channels[channelName];

            IUnit printUnit = SettingsManager.Instance.GetMeasurementUnit(channelInfo, out m_mearurementPres);
            IUnit measurementUnit = SettingsManager.Instance.GetLocalTargetUnit(loadedTest.TestDoc, out m_targetPrec);

            GraphUnitSpecs _unitSpec = new GraphUnitSpecs(measurementUnit.Symbol, m_targetPrec, printUnit.Symbol, m_mearurementPres);

            // Primaray objective is to create a plot that shows accuracy against the fwd.
            // form there we can then consider analysis meaures like RMS and TMP.
            m_dataAnalysis.Analyse(loadedTest as AnalysisTestDocument, channelName);

            var maxSeriesPoints = m_dataAnalysis.Series["Max Accuracy"];
            var minSeriesPoints = m_dataAnalysis.Series["Min Accuracy"];
            var fwdSeriesPoints = m_dataAnalysis.Series["Mean Forward"];

            SetResults(m_dataAnalysis.AnalysisResult, testId);

            graphVm.Reset();
            graphVm.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"), measurementUnit.Symbol, "X", AxisPosition.Bottom);
            graphVm.AddYAxis("Error", printUnit.Symbol, "UnidirPlot");

            LonsbroughLineSeries lineSeries = GraphFactory.CreateSimpleLineSeries(0, m_stringService.GetSettingsCultureString("UnidirectionalPlot"), _unitSpec);
            lineSeries.YAxisKey = "Y";
            lineSeries.Color = OxyColors.Tomato;

            LonsbroughAreaSeries areaSeries = GraphFactory.CreateAreaSeries(m_stringService.GetSettingsCultureString("UnidirectionalPlot"), OxyColors.LightBlue, OxyColors.CadetBlue, "X", m_stringService.GetSettingsCultureString("BidirPlotName"), _unitSpec, 80);
            areaSeries.Color = OxyColor.FromAColor(120, OxyColors.LightBlue);
            areaSeries.YAxisKey = "Y";
            // X values come from run 0's nominal targets in the target unit and Y values are in
            // the print unit, as in the bidirectional case.
            for (int i = 0; i < loadedTest.TestDoc.Method.TargetInfo.NumberOfTargets; i++)
            {
                double targetValue_inMeasName = loadedTest.TestDoc.Result.Runs[0].NominalTargets[i].ToUnit(measurementUnit).Quantity;
                double maxSeriesValue_inPrintUnit = maxSeriesPoints[i].ToUnit(printUnit).Quantity;
                double minSeriesValue_inPrintUnit = minSeriesPoints[i].ToUnit(printUnit).Quantity;

                lineSeries.Points.Add(new DataPoint(targetValue_inMeasName, fwdSeriesPoints[i].ToUnit(printUnit).Quantity));
                areaSeries.Points.Add(new DataPoint(targetValue_inMeasName, maxSeriesValue_inPrintUnit));
                areaSeries.Points2.Add(new DataPoint(targetValue_inMeasName, minSeriesValue_inPrintUnit));
            }

            graphVm.AddSeries(areaSeries);
            graphVm.AddSeries(lineSeries);
            graphVm.ShowLegend = false;
            graphVm.UpdateGraph(true);

            // need to write the values to the ViewModel so that the written to the to the various output formats.
            return graphVm;
        }

        /// <summary>
        /// Sends the document straight to print rather than previewing it.
        /// </summary>
        private void PrintCommandHandler()
        {
            PrintDoc(false);
        }

        /// <summary>
        /// For each loaded test with at least one run, the graph is switched to black-and-white
        /// style, exported as a 1100 by 380 PNG at 96 dpi on white into the temp folder, then
        /// switched back. The print models, header and error expression are then assembled.
        /// previewOnly chooses between ViewPdf and Print, both in portrait layout.
        /// </summary>
        private void PrintDoc(bool previewOnly = false)
        {
            List<ITest> analysisTests = new List<ITest>();
            List<string> channelNames = new List<string>();
            List<AnalysisDocument> analysisResults = new List<AnalysisDocument>();
            var printModel = new List<StraightnessAnalysisPrintModel>();
            var fea_graph_Model = new StraightnessAnalysis_Plot_Printing();

            if (Test1 != null && Test1.TestDoc.Method.TargetInfo.NumberOfRuns > 0)
            {
                m_testNotesValue = ModuleTestNoteProvider.GetTestComments(Test1.TestDoc);
                this.GraphData1.SwitchStyle(GraphControlViewModel.Styles.BWMode);
                PngExporter.Export(this.GraphData1.GraphData, Path.GetTempPath() + @"StraightnessPlot_Test1.png", 1100, 380, OxyColors.White, 96);
                this.GraphData1.SwitchStyle(GraphControlViewModel.Styles.Black);
            }

            if (Test2 != null && Test2.TestDoc.Method.TargetInfo.NumberOfRuns > 0)
            {
                m_testNotesValue = ModuleTestNoteProvider.GetTestComments(Test2.TestDoc);
                GraphData2.SwitchStyle(GraphControlViewModel.Styles.BWMode);
                PngExporter.Export(this.GraphData2.GraphData, Path.GetTempPath() + @"StraightnessPlot_Test2.png", 1100, 380, OxyColors.White, 96);
                GraphData2.SwitchStyle(GraphControlViewModel.Styles.Black);
            }

            // The lists are filled after the image export; CreatePrintModels relies on them being
            // index-aligned.
            AddTestsChannelNameAnalysisResults(analysisTests, channelNames, analysisResults);

            //Pdf Save path: We need our "New Button" Portion to initiate a Preview function and sending the path only makes more sense.
            string xmlDataFilePath = Path.GetTempPath() + "\\StraighnessPlot_Test1_Print.xml";
            string xslFilePath = "StraightnessAnalysis_Plot.xsl";
            string outputFile = Path.GetTempPath() + "\\StraighnessPlot_Print.html";
            // A caller-supplied output path replaces the default temp-folder HTML file.
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                outputFile = OutputFileName;
            }
            var document = new PrintDocument<StraightnessAnalysis_Plot_Printing>(xslFilePath, xmlDataFilePath, outputFile);

            printModel = this.CreatePrintModels(analysisTests, channelNames, analysisResults);
            fea_graph_Model.PrintModels = printModel;
            fea_graph_Model.StyleSheetPath = SettingsManager.Instance.PrintStylePath;
            SetErrorValues(ref fea_graph_Model);
            document.Header.Author = string.Empty;
            document.Header.Title = AnalysisNameString;
            document.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            document.Header.Information = string.Empty;
            if (previewOnly)
            {
                document.ViewPdf(fea_graph_Model, PrintLayout.Portrait);
            }
            else
            {
                document.Print(fea_graph_Model, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Copies the analysis type name, the symbolic formula and the formatted result into the
        /// print model, then adds the expression with the actual numbers.
        /// </summary>
        private void SetErrorValues(ref StraightnessAnalysis_Plot_Printing plotModel)
        {
            string value = string.Empty;

            plotModel.AnalaysisName = Enum.GetName(typeof(AnalysisType), AnalysisName);
            plotModel.ErrorFormula = this.ErrorFormula;
            plotModel.AnalysisErrorValue = this.AnalysisErrorString;
            ConstructErrorValuesString(plotModel);
        }

        /// <summary>
        /// LblSlope1 and LblSlope2 are set first because each formula string embeds them. For
        /// example, parallelism yields " ( " + slope 1 label + " - " + slope 2 label + " )". The
        /// machine check runs last so the warning text follows the new language.
        /// </summary>
        private void SetLocalizedStaticStrings()
        {
            FeatureName = m_stringService.GetSettingsCultureString("LblName");
            LblSlope1 = m_stringService.GetSettingsCultureString("Slope1");
            LblSlope2 = m_stringService.GetSettingsCultureString("Slope2");

            if (AnalysisName == AnalysisType.Squareness)
            {
                AnalysisNameString = m_stringService.GetSettingsCultureString("SquarenessAnalysis");
                LblAnalysisResultName = m_stringService.GetSettingsCultureString("SquarenessError");
                ErrorFormula = m_stringService.GetSettingsCultureString("Prismerror") + " - ( " + LblSlope1 + " + " + LblSlope2 + " )";
            }
            else if (AnalysisName == AnalysisType.Parallelism)
            {
                AnalysisNameString = m_stringService.GetSettingsCultureString("LinearParallelismAnalysis");
                LblAnalysisResultName = m_stringService.GetSettingsCultureString("Parallelism");
                ErrorFormula = " ( " + LblSlope1 + " - " + LblSlope2 + " )";
            }
            else if (AnalysisName == AnalysisType.RotationalParallelism)
            {
                AnalysisNameString = m_stringService.GetSettingsCultureString("RotationalParallelismAnalysis");
                LblAnalysisResultName = m_stringService.GetSettingsCultureString("RotationalParallelism");
                ErrorFormula = " ( " + LblSlope1 + " + " + LblSlope2 + " ) /2";
            }

            ValidateMachineCriteria();
        }

        /// <summary>
        /// Asks the test browser for a test using the fixed arguments shown, passing the machine
        /// name of the last loaded test, which is empty before any load.
        /// </summary>
        private void ShowTestBrowser()
        {
            m_eventAggregator.GetEvent<OnDemandTestBrowserEvent>().Publish(new TestBrowserConfigurationEventArgs("Straightness", "XL", true, m_currentMachineName));
        }

        /// <summary>
        /// Throws a localized ArgumentException naming the analysis type when both tests share an
        /// Id; if either slot is empty, nothing is checked.
        /// </summary>
        private void ValidateFiles(ITest test1, ITest test2)
        {
            if (test1 != null && test2 != null)
            {
                if (test1.Id.Equals(test2.Id))
                {
                    throw new ArgumentException(string.Format(m_stringService.GetString("SelectTwoDifferentFiles"),
                        m_stringService.GetString(Enum.GetName(typeof(AnalysisType), AnalysisName))));
                }
            }
        }

        /// <summary>
        /// Compares the machine names of the two loaded tests. When they differ, it flags the
        /// mismatch and sets a warning specific to the analysis type; otherwise it clears the flag
        /// and the warning text.
        /// </summary>
        private void ValidateMachineCriteria()
        {
            WarningWithDifferentMachine = string.Empty;
            if (Test1 != null && Test2 != null && Test1.TestDoc.AxesUnderTest.Machine.Name != Test2.TestDoc.AxesUnderTest.Machine.Name)
            {
                IsTestFromDiffMachine = true;
                string warningMsg = string.Empty;
                if (AnalysisName == AnalysisType.Parallelism)
                {
                    WarningWithDifferentMachine = "The linear parallelism is calculated using tests from different machines.";
                }
                else if (AnalysisName == AnalysisType.RotationalParallelism)
                {
                    WarningWithDifferentMachine = "The rotational parallelism is calculated using tests from different machines.";
                }
                else if (AnalysisName == AnalysisType.Squareness)
                {
                    WarningWithDifferentMachine = m_stringService.GetSettingsCultureString("Warning_Squareness_Diff_Machine");
                }

                OnPropertyChanged(() => WarningWithDifferentMachine);
            }
            else
            {
                IsTestFromDiffMachine = false;
            }
        }

        /// <summary>
        /// Returns true only when both slots hold a test. In that case it also makes the print and
        /// PDF commands re-evaluate CanViewinPdf and raises RaiseAnalysisInputsAvailableEvent if
        /// anyone subscribed.
        /// </summary>
        private bool VerifyAvailability()
        {
            if (Test1 != null && Test2 != null)
            {
                PrintCommand.RaiseCanExecuteChanged();
                ViewPdfCommand.RaiseCanExecuteChanged();

                if (RaiseAnalysisInputsAvailableEvent != null)
                {
                    RaiseAnalysisInputsAvailableEvent(this, new EventArgs());
                }

                return true;
            }
            return false;
        }

        /// <summary>
        /// Opens the document as a PDF preview instead of printing.
        /// </summary>
        private void ViewPdfCommandHandler()
        {
            PrintDoc(true);
        }
    }
}
