/*
 * Shows and prints the raw readings of one calibration channel of an analysis test as a data
 * table, a graph and HTML or PDF reports. The constructor picks the test document to show: a
 * detrended clone for straightness channels when slope removal applies, otherwise the document
 * passed in. It then builds one selectable entry per run and direction, fills the table, draws the
 * graph and wires the commands. Any property change on a run entry rebuilds the table and the
 * graph through RunVMPropertyChanged, keeping the x-axis zoom. Every report path works the same
 * way: it builds a print model, splits the targets into sets of three, fills in the per-run values
 * and hands the model to a PrintDocument for HTML, printing or PDF preview.
 */
namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Windows.Data;
    using System.Windows.Input;

    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity.Utility;

    using Model;

    using OxyPlot;
    using OxyPlot.Annotations;
    using OxyPlot.Axes;
    using OxyPlot.Series;

    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Constants;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.Valrevia.TestExplorer.Printing;

    /// <summary>
    /// View model for a raw-data view. For one channel it exposes a table, a graph, run-selection
    /// commands and print commands.
    /// </summary>
    public class RawMeasurementViewModel : BindableBase, IPrintableView
    {
        #region Member Variables

        /// <summary>
        /// Holds one entry per run and approach direction, in the order ConstructRunSequence
        /// creates them. PopulateDataView and RenderDefaultSeries use the same index here as in
        /// Result.Runs, so the count and order of this list must match the document's runs.
        /// </summary>
        private readonly List<CalibrationRunViewModel> m_calibrationTestRuns;

        /// <summary>
        /// Key into TestDoc.Channels. It stays null when the constructor returns early for a
        /// flatness channel.
        /// </summary>
        private readonly string m_channelName;

        /// <summary>
        /// Unit stored on the channel of m_test. The graph report model uses it as its analysis
        /// unit.
        /// </summary>
        private readonly UnitService.Interface.IUnit m_channelUnit;

        /// <summary>
        /// Unit the channel readings are converted to for the table and the graph. It is resolved
        /// once, in the constructor.
        /// </summary>
        private readonly UnitService.Interface.IUnit m_measuredUnit;

        /// <summary>
        /// Graph wrapper. It is null for flatness channels, which is why GraphData checks it before
        /// use.
        /// </summary>
        private readonly GraphControlViewModel m_plotModel;

        /// <summary>
        /// Unit the channel trend is converted to for the slope-removed text in both report models.
        /// </summary>
        private readonly UnitService.Interface.IUnit m_slopeUnit;

        private readonly IStringService m_stringService;

        /// <summary>
        /// Document that every view and report reads from. It is the detrended clone for
        /// straightness channels when slope removal is on and the document has no Incomplete tag;
        /// otherwise it is the document given to the constructor.
        /// </summary>
        private readonly AnalysisTestDocument m_test;

        private DataTable m_dataTable;

        private PlotModel m_diagnosticData;

        /// <summary>
        /// Upper end of the last x-axis range reported by XAxisChanged. RenderGraphPlot treats 0
        /// here as no range recorded.
        /// </summary>
        private double m_maxX;

        /// <summary>
        /// Lower end of the last x-axis range reported by XAxisChanged. A value of 0 also blocks
        /// restoring the range.
        /// </summary>
        private double m_minX;

        /// <summary>
        /// Target (x-axis) unit. It is set in the constructor and set again by each statistics
        /// print path before that path builds its model.
        /// </summary>
        private UnitService.Interface.IUnit m_targetUnit;

        /// <summary>
        /// Test notes read from the document at construction. Both report models copy them into
        /// their notes section.
        /// </summary>
        private string m_testNotesValue;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// All four arguments are checked for null after SelectedTabIndex is reset to 0.
        /// Construction then stops early for flatness channels and throws for unknown channel
        /// names.
        /// </summary>
        public RawMeasurementViewModel(AnalysisTestDocument test, string channelName, IEventAggregator eventAggregator, IStringService stringService)
        {
            this.SelectedTabIndex = 0;
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(channelName, "channelName");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(stringService, "stringService");

            this.m_stringService = stringService;
            // The channel must exist in the document; otherwise construction fails with a
            // localized ArgumentException.
            if (!test.TestDoc.Channels.ContainsKey(channelName))
            {
                throw new ArgumentException(this.m_stringService.GetString("ChanneldoesntExistMessage"));
            }

            var channelInfo = test.TestDoc.Channels[channelName];
            // Flatness channels stop construction here. m_test, m_plotModel, the run list, the
            // table and the commands all stay unset, and GraphData then returns null.
            if (channelInfo.Kind == "Flatness")
            {
                return;
            }

            this.m_channelName = channelName;

            // Straightness channels are detrended only when slope removal is enabled and the
            // document has no Incomplete system tag. FirstOrDefault returns null when that tag is
            // absent, so IsNullOrEmpty is true and the detrend branch runs.
            if (ChannelLibrary.IsStraightnessChannel(channelName))
            {
                if (SettingsManager.Instance.SlopeRemovalEnabled)
                {
                    if (string.IsNullOrEmpty(test.TestDoc.SystemTags.FirstOrDefault(c => c.Equals("Incomplete"))))
                    {
                        // Detrending works on the clone returned by Clone, using the detrend
                        // method, average type and default slope unit from the settings. The views
                        // see the result because m_test points to that clone.
                        this.m_test = test.Clone() as AnalysisTestDocument;
                        this.m_test.Detrend(this.m_channelName, SettingsManager.Instance.StraightnessDetrendMethod, SettingsManager.Instance.StraightnessAvgType, SettingsManager.Instance.GetDefaultSlopeUnit());
                        if (this.m_test.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
                        {
                            // ZeroPointOffsetViewModel gets the detrended clone's TestDoc. Its
                            // apply handler is called straight away, not on a user action, and
                            // only when the test has a zero-point offset parameter.
                            var viewModel = new ZeroPointOffsetViewModel(this.m_test.TestDoc, channelName, eventAggregator, stringService);
                            viewModel.HandleApplyChangesCommand();
                        }
                    }
                    else
                    {
                        this.m_test = test;
                    }
                }
                else
                {
                    this.m_test = test;
                }
            }
            else
            {
                this.m_test = test;
            }

            // The channel display name, the run list, the units and the notes below are read from
            // the constructor argument test, not from m_test.
            this.m_plotModel = new GraphControlViewModel(SettingsManager.Instance.GetCurrentCulture(), eventAggregator);
            var channelInformation = test.TestDoc.Channels[channelName];
            // MeasurementName holds the channel display name after the settings decode it to ISO
            // naming.
            this.MeasurementName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channelInformation.DisplayName);

            // The run list must exist before PopulateDataView and RenderGraphPlot run, because
            // both filter runs by its IsSelected flags.
            this.m_calibrationTestRuns = new List<CalibrationRunViewModel>();
            this.ConstructRunSequence(test);

            int targRes;
            // m_targetUnit and m_measuredUnit are resolved before the first table fill and render,
            // which both read them. The out resolutions are dropped here because those methods
            // fetch their own.
            this.m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(test.TestDoc, out targRes);
            int testKind;
            this.m_measuredUnit = SettingsManager.Instance.GetMeasurementUnit(channelInformation, out testKind);
            this.PopulateDataView();
            this.RenderGraphPlot();
            // Commands exist only from this point on. m_slopeUnit and m_channelUnit are set after
            // the first render because only the report model builders read them.
            this.SetCommandHandlers();
            this.m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            this.m_channelUnit = this.m_test.TestDoc.Channels[this.m_channelName].Unit;
            // Notes are captured once. The printed notes come from this value unless the
            // TestNotesValue setter is run.
            this.m_testNotesValue = ModuleTestNoteProvider.GetTestComments(test.TestDoc);
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// CollectionViewSource.GetDefaultView returns the WPF default view of the run list, so
        /// every binding to this property shares one view of the same entries.
        /// </summary>
        public ICollectionView CalibrationTestRuns { get { return CollectionViewSource.GetDefaultView(this.m_calibrationTestRuns); } }

        /// <summary>
        /// The setter raises PropertyChanged so the bound grid picks up the table that PopulateData
        /// rebuilds after each change to the run selection.
        /// </summary>
        public DataTable DataTableObject
        {
            get
            {
                return this.m_dataTable;
            }

            set
            {
                this.m_dataTable = value;
                this.OnPropertyChanged(() => this.DataTableObject);
            }
        }

        public PlotModel DiagnosticData
        {
            get { return this.m_diagnosticData; }
            private set
            {
                this.m_diagnosticData = value;
                this.OnPropertyChanged(() => this.DiagnosticData);
            }
        }

        /// <summary>
        /// Null for flatness channels, where the constructor returns before m_plotModel is created.
        /// </summary>
        public PlotModel GraphData => this.m_plotModel == null ? null : this.m_plotModel.GraphData;

        public GraphControlViewModel GraphModel { get { return this.m_plotModel; } }

        public string MeasurementName { get; set; }

        public string OutputFileName { get; set; }
        /// <summary>
        /// The same object as GraphModel, exposed under a second name.
        /// </summary>
        public GraphControlViewModel PlotModel { get { return this.m_plotModel; } }

        public ICommand PrintCommand { get; private set; }

        public ICommand SelectAllCommand { get; private set; }

        public ICommand SelectAllForwardCommand { get; private set; }

        public ICommand SelectAllReverseCommand { get; private set; }

        /// <summary>
        /// Decides what PrintCommand and ViewPdfCommand produce: 0 gives the graph report and any
        /// other value gives the statistics report.
        /// </summary>
        public int SelectedTabIndex { get; set; }

        public ICommand SelectInvertCommand { get; private set; }

        public string TabData => this.m_stringService.GetString("RawData");

        public string TabGraphPlot => this.m_stringService.GetString("GraphPlotTitle");

        public string TestNotesValue
        {
            get
            {
                return this.m_testNotesValue;
            }

            set
            {
                this.m_testNotesValue = ModuleTestNoteProvider.GetTestComments(this.m_test.TestDoc);
            }
        }

        public ICommand ViewPdfCommand { get; private set; }



        /// <summary>
        /// Turns a list of columns into a DataTable. The table starts with an Index column numbered
        /// from 1, followed by one column per entry in data. Only the first column's heading gets
        /// the target unit symbol appended, and the table name carries the measured unit name.
        /// </summary>
        public void PopulateData(IList<DataViewColumn> data)
        {
            var returnValue = new DataTable();

            returnValue.TableName = this.m_stringService.GetSettingsCultureString("RawData") + " (" + this.m_measuredUnit.Name + ")";

            int index = 0;
            // The row count comes from the last column's Values.Count, so every column must hold
            // at least that many values. With an empty list the table has only the Index column
            // and no rows.
            int size = 0;

            returnValue.Columns.Add(this.m_stringService.GetSettingsCultureString("Index"));

            foreach (var col in data)
            {
                string heading = col.Name;

                // PopulateDataView always puts the target column first, which is why only index 0
                // gets the unit suffix.
                if (index == 0)
                {
                    heading = heading + " (" + this.m_targetUnit.Symbol + ")";
                }

                returnValue.Columns.Add(heading);

                size = col.Values.Count;

                index++;
            }

            // Example: two columns of three values each give three rows. The first row is [1,
            // col0[0], col1[0]] and the last is [3, col0[2], col1[2]].
            for (int j = 0; j < size; j++)
            {
                var newRow = new object[data.Count + 1];
                int viewIndex = 1;

                newRow[0] = j + 1;
                foreach (var col in data)
                {
                    newRow[viewIndex] = col.Values[j];
                    viewIndex++;
                }

                returnValue.Rows.Add(newRow);
            }

            // Assigning through the property rather than the field raises the change notification
            // for the view.
            this.DataTableObject = returnValue;
        }

        public void Print(string path)
        {

        }

        /// <summary>
        /// Writes the graph report into the given folder as Raw_GraphPlot.png, Raw_Print.xml and
        /// Raw_Print.html. The HTML goes to OutputFileName instead when that is set.
        /// </summary>
        public void PrintPlot(string rawPlotPrintPath)
        {
            // A test with zero runs is rejected before any file is written.
            if (this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("TestWithNoDataMessage"));
            }

            // The graph switches to the white style only for the export and switches back to black
            // afterwards. An exception from the exporter would leave it white.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // Exports an image of 1100 by 800 pixels at 96 dpi on a white background.
            OxyPlot.Wpf.PngExporter.Export(this.GraphModel.GraphData, rawPlotPrintPath + "\\Raw_GraphPlot.png", 1100, 800, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            string pathToXml = rawPlotPrintPath + "\\Raw_Print.xml";
            string statisticFile = "RawPlot.xslt";
            string formPath = rawPlotPrintPath + "\\Raw_Print.html";

            // OutputFileName replaces only the HTML path; the XML file still goes into the folder.
            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                formPath = this.OutputFileName;
            }

            var document = new PrintDocument<RawPlotPrintModel>(statisticFile, pathToXml, formPath);
            RawPlotPrintModel printModel = this.GetRawPlotPrintModelData();
            
            document.Header = new PrintDocumentHeader
            {
                Title = this.m_stringService.GetString("RawData"),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = this.m_test.TestDoc.Name + "   " + this.m_test.TestDoc.Method.Title,
                Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.TestDoc.Result.Operator
            };
            document.CreateHtml(printModel, PrintLayout.Portrait);
            // File.Create followed by Dispose leaves an empty Portrait.txt in the folder,
            // replacing any earlier file of that name.
            File.Create(rawPlotPrintPath + "\\Portrait.txt").Dispose();
        }

        /// <summary>
        /// Writes the statistics report for this channel into the given folder. It builds the same
        /// set-by-set tables as the private PrintDocument, but only creates the HTML instead of
        /// printing or previewing.
        /// </summary>
        public void PrintStatistics(string rawStatsPlotPrintPath)
        {
            int targRes;
            // Refreshes m_targetUnit from the current settings, so the report uses the unit in
            // effect now rather than the one from construction.
            this.m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out targRes);

            int testKind;
            // The out value testKind is passed on as the decimal count for the measured values.
            UnitService.Interface.IUnit measuredUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_test.TestDoc.Channels[this.m_channelName], out testKind);
            CultureInfo m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            if (this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("TestWithNoDataMessage"));
            }

            string pathToXml = rawStatsPlotPrintPath + "\\Raw_StatsPrint.xml";
            string statisticFile = "RawStatistics.xslt";
            string formPath = rawStatsPlotPrintPath + "\\Raw_StatsPrint.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                formPath = this.OutputFileName;
            }

            var document = new PrintDocument<RawStatisticsPrintModel>(statisticFile, pathToXml, formPath);
            RawStatisticsPrintModel printModel = this.GetRawStatisticsPrintModelData(this.m_targetUnit, measuredUnit);

            // Targets are split into tables of three. setCount starts from the first run's nominal
            // target count, and any remainder in targetCount adds one more set. Example: 7 targets
            // give 7 / 3 = 2 sets plus 1 for the remainder, so 3 sets covering indexes 0-2, 3-5
            // and 6.
            int targetsPerSet = 3;
            int setCount = this.m_test.TestDoc.Result.Runs.First().NominalTargets.Count / targetsPerSet;
            string targType = this.m_test.TestDoc.Method.TargetInfo.TargetType;
            int targetCount = 0;
            // ISO-10360 tests take their targets from the first run's nominal targets; other tests
            // use the method's target list and target count.
            if (targType == "ISO-10360")
            {
                targetCount = this.m_test.TestDoc.Result.Runs.First().NominalTargets.Count;
            }
            else
            {
                targetCount = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            }

            if (targetCount % targetsPerSet > 0)
            {
                setCount++;
            }

            int count = 0;
            // The do-while always adds at least one set, even when setCount is 0. Because endIndex
            // is clamped to targetCount, such a set can hold no targets at all.
            do
            {
                var resultSet = new Results7Set();
                int startIndex = count * targetsPerSet;
                int endIndex = startIndex + targetsPerSet;

                if (endIndex > targetCount)
                {
                    endIndex = targetCount;
                }

                IList<UnitService.Interface.Measurement> targets;
                if (targType == "ISO-10360")
                {
                    targets = this.m_test.TestDoc.Result.Runs.First().NominalTargets;
                }
                else
                {
                    targets = this.m_test.TestDoc.Method.TargetInfo.Targets;
                }

                resultSet.Targets = GetFormattedTargets(targRes, this.m_targetUnit, m_curCulture, startIndex, endIndex, targets);
                // Index into Result.Runs of the first run for the current run number. It steps by
                // 2 for bidirectional tests, whose runs alternate direction, and by 1 otherwise.
                // Example: in a bidirectional test, run number 1 reads Runs[2] and Runs[3].
                int bidirectionRunCount = 0; // pair counts of results

                // Computed once per set and shared by every run in it.
                bool addActualPositions = CanAddActualPostion(this.m_targetUnit, measuredUnit);
                for (int runNumber = 0; runNumber < this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns; runNumber++)
                {
                    var measurementVals = new RunValuesCollection();
                    measurementVals.Index = runNumber + 1;
                    // Adds one value pair per target of the current set for this run number.
                    this.SetMeasurementToToResultSet(targRes, testKind, this.m_targetUnit, measuredUnit, m_curCulture, startIndex, endIndex, runNumber, bidirectionRunCount, addActualPositions, measurementVals);
                    resultSet.Measurements.Add(measurementVals);

                    if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                    {
                        bidirectionRunCount = bidirectionRunCount + 2; // 1 reverse and 1 forward
                    }
                    else
                    {
                        // just forward
                        bidirectionRunCount++;
                    }
                }

                printModel.ResultSet.Add(resultSet);
                count++;
            } while (count < setCount);

            document.Header = new PrintDocumentHeader
            {
                Title = this.m_stringService.GetString("RawData"),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = this.m_test.TestDoc.Name + "   " + this.m_test.TestDoc.Method.Title,
                Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.TestDoc.Result.Operator,
                ChannelName = this.m_test.TestDoc.Channels[this.m_channelName].DisplayName
            };

            document.CreateHtml(printModel, PrintLayout.Portrait);
            // Creates an empty Landscape.txt marker in the folder once the HTML has been written.
            File.Create(rawStatsPlotPrintPath + "\\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Redraws the graph from m_test without restoring the saved x-axis range.
        /// </summary>
        public void UpdateGraphsWithTrend()
        {
            this.RenderGraphPlot();
        }


        #endregion

        #region Methods

        /// <summary>
        /// Draws a light grey vertical line, labelled in red, at the zero-point offset position.
        /// The position is converted to the target unit and rounded to targetRes decimals; for
        /// example, 12.3456 with targetRes 2 is drawn at 12.35.
        /// </summary>
        private void AddZeroPointAnnotation(int targetRes)
        {
            var zeroLine = new LineAnnotation();
            zeroLine.StrokeThickness = 2;
            zeroLine.TextColor = OxyColors.Red;
            zeroLine.Text = this.m_stringService.GetSettingsCultureString("LblZeroLine");
            // The parameter value is cast directly to Measurement, so a value of any other type
            // throws InvalidCastException.
            var zeroPos = (UnitService.Interface.Measurement)m_test.TestDoc.Result.TestParameters["Zero_point_offset_position"];
            var zeroValue = Math.Round(zeroPos.ToUnit(this.m_targetUnit).Quantity, targetRes);
            zeroLine.X = zeroValue;
            zeroLine.Color = OxyColors.LightGray;
            zeroLine.Type = LineAnnotationType.Vertical;
            this.m_plotModel.AddAnnotation(zeroLine);
        }

        /// <summary>
        /// Actual positions (actual target plus reading) are shown only when three things hold: the
        /// target and measured units share the same dimension object, the channel is not dynamic,
        /// and it is not a straightness channel. The dimensions are compared by reference, not by
        /// value.
        /// </summary>
        private bool CanAddActualPostion(UnitService.Interface.IUnit targUnit, UnitService.Interface.IUnit measuredUnit)
        {
            return ReferenceEquals(targUnit.ParentDimension, measuredUnit.ParentDimension) && !this.m_test.TestDoc.Channels[this.m_channelName].IsDynamic && !ChannelLibrary.IsStraightnessChannel(this.m_channelName);
        }

        /// <summary>
        /// Builds the run list from the first run's approach direction. Each run number gets an
        /// entry in that direction, and bidirectional tests get a second entry in the opposite
        /// direction right after it. Example: two bidirectional runs starting in reverse give (1,
        /// reverse), (1, forward), (2, reverse), (2, forward).
        /// </summary>
        private void ConstructRunSequence(AnalysisTestDocument test)
        {
            var runs = test.TestDoc.Result.Runs;
            var firstDirection = runs.First().ApproachDirection;

            for (var i = 0; i < test.TestDoc.Method.TargetInfo.NumberOfRuns; i++)
            {
                var forwardDirection = firstDirection == ApproachDirectionKind.Forward;
                var reverseDirection = !forwardDirection;

                var run = new CalibrationRunViewModel(i + 1, forwardDirection, this.m_stringService.GetString("LblRuns"));
                // IsSelected is set before PropertyChanged is hooked, so the initial selection
                // does not trigger a rebuild.
                run.IsSelected = true;
                // From here on, every property change on the entry rebuilds the table and the
                // graph through RunVMPropertyChanged.
                run.PropertyChanged += this.RunVMPropertyChanged;
                this.m_calibrationTestRuns.Add(run);

                if (test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    run = new CalibrationRunViewModel(i + 1, reverseDirection, this.m_stringService.GetString("LblRuns"));
                    run.IsSelected = true;
                    run.PropertyChanged += this.RunVMPropertyChanged;
                    this.m_calibrationTestRuns.Add(run);
                }
            }
        }

        /// <summary>
        /// Completes a value pair when the test's first run is in forward direction. The caller has
        /// already set PosValue; this adds the forward actual position and, for bidirectional
        /// tests, the reverse value and position. It returns the reverse run it read, or the run
        /// passed in when the test is unidirectional.
        /// </summary>
        private ITestRun ForwardDirectionPositionSet(
            int targRes, 
            int measRes, 
            UnitService.Interface.IUnit targUnit, 
            UnitService.Interface.IUnit measuredUnit,
            CultureInfo m_curCulture,
            IList<UnitService.Interface.Measurement> actualFwTargets, 
            IList<UnitService.Interface.Measurement> actualBwTargets,
            int bidirectionRunCount, bool addActualPositions,
            int t, BiDirectionalValuePair value, ITestRun reverseRun, ChannelReading targ)
        {
            // The position is the actual forward target at index t plus the reading, both in the
            // target unit. An invalid reading clears the position and also the value the caller
            // set.
            if (addActualPositions)
            {
                if (!targ.Value.Valid)
                {
                    value.PosPosition = string.Empty;
                    value.PosValue = string.Empty;
                }
                else
                {
                    value.PosPosition = (actualFwTargets[t].ToUnit(targUnit) + targ.Value.ValueOf.ToUnit(targUnit))
                        .ToString(targRes, m_curCulture);
                }
            }

            if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                // The reverse run directly follows its forward partner in Result.Runs, hence
                // bidirectionRunCount + 1.
                reverseRun = this.m_test.TestDoc.Result.Runs[bidirectionRunCount + 1];
                var targNeg = reverseRun.ChannelMeasurements[this.m_channelName][t];
                // The reverse value is left empty when its reading is invalid.
                value.NegValue = targNeg.Value.Valid ? targNeg.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, m_curCulture) : string.Empty;

                // As for the forward reading, an invalid reverse reading clears both the reverse
                // position and the reverse value.
                if (addActualPositions)
                {
                    if (!targNeg.Value.Valid)
                    {
                        value.NegPosition = string.Empty;
                        value.NegValue = string.Empty;
                    }
                    else
                    {
                        value.NegPosition =
                            (actualBwTargets[t].ToUnit(targUnit) + targNeg.Value.ValueOf.ToUnit(targUnit))
                                .ToString(targRes, m_curCulture);
                    }
                }
            }

            return reverseRun;
        }

        /// <summary>
        /// Turns the document's equipment into print items and skips items without device
        /// information. The model name is localized when a translation exists, and the calibration
        /// date is filled only for items that have calibration details.
        /// </summary>
        private List<TestEquipmentPrintItem> GetEquipments()
        {
            var returnValue = new List<TestEquipmentPrintItem>();

            foreach (var item in this.m_test.TestDoc.Result.Equipment)
            {
                var equip = new TestEquipmentPrintItem();
                if (item.DeviceInfo == null)
                {
                    continue;
                }

                equip.SerialNumber = item.DeviceInfo.SerialNumber;
                equip.Model = this.m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);

                if (item.HasCalibrationDetails && item.HasCalibrationDetails)
                {
                    equip.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }
                
                returnValue.Add(equip);
            }

            return returnValue;
        }

        /// <summary>
        /// Removes every period and trims whitespace; for example, a label "Pos. " becomes "Pos".
        /// </summary>
        private string GetFilteredName(string name)
        {
            return name.Replace(".", "").Trim();
        }

        /// <summary>
        /// Formats the targets from start_targ up to, but not including, end_targ in the target
        /// unit with targRes decimals. Number is the absolute index plus 1, so the second set of
        /// three starts at number 4.
        /// </summary>
        private List<FormattedTarget> GetFormattedTargets(int targRes, UnitService.Interface.IUnit targUnit, CultureInfo m_curCulture, int start_targ, int end_targ, IList<UnitService.Interface.Measurement> origTargets)
        {
            var targets = new List<FormattedTarget>();

            // nominal targets
            for (int i = start_targ; i < end_targ; i++)
            {
                // targets
                var orig = origTargets[i];
                var target = new FormattedTarget() { Number = i + 1, Position = orig.ToUnit(targUnit).ToString(targRes, m_curCulture) };
                targets.Add(target);
            }
            return targets;
        }

        /// <summary>
        /// Collects the header data for the graph report from m_test: machine, axis, channel, test
        /// notes, equipment, and run and target summaries.
        /// </summary>
        private RawPlotPrintModel GetRawPlotPrintModelData()
        {
            var machine = this.m_test.TestDoc.AxesUnderTest.Machine;

            // The slope text stays empty unless the channel has a trend. When it has one, the text
            // is the unrounded quantity in m_slopeUnit followed by the unit symbol.
            var slope = string.Empty;
            if (this.m_test.TestDoc.Channels[this.m_channelName].Trend != null)
            {
                var measSlope = this.m_test.TestDoc.Channels[this.m_channelName].Trend.Value;
                measSlope = measSlope.ToUnit(this.m_slopeUnit);
                slope = measSlope.Quantity + " " + this.m_slopeUnit.Symbol;
            }

            string lonsbroughVersion = AssemblyInformationProvider.GetLonsbroughVersion();
            var axisName = this.m_test.TestDoc.AxesUnderTest.Name;
            // Raises PropertyChanged for TestNotesValue before its value is copied into the model.
            this.OnPropertyChanged(() => this.TestNotesValue);
            var printModel = new RawPlotPrintModel { AnalysisName = this.m_stringService.GetString("Raw_Data"), TestNotes = this.TestNotesValue };

            // In this model the notes count as present whenever they are not null, even if they
            // are empty.
            printModel.CommentExistence = this.TestNotesValue != null;
            printModel.MachineName = machine.Name;
            printModel.SerialNumber = machine.SerialNumber;
            printModel.TestDateValue = this.m_test.TestDoc.Date;
            printModel.AxisName = axisName;
            printModel.CharacteristicName = this.m_channelName;
            printModel.ApplicaitonNameVersion = lonsbroughVersion;
            printModel.PrintDate = DateTime.Now.ToShortDateString();
            printModel.AnalysisUnit = this.m_channelUnit.Symbol;
            printModel.SlopeRemoved = slope;
            printModel.CompanyLogo = SettingsManager.Instance.LogoPath;
            printModel.Title = this.m_test.TestDoc.Method.Title;
            printModel.StyleSheetPath = SettingsManager.Instance.PrintStylePath;

            RawPlotPrintModel returnValue = printModel;
            returnValue.TestEquipment = this.GetEquipments();
            // RunInfo reads as the run count, the run sequence kind and then bidir or unidir; for
            // example, 3 bidirectional runs give "3 <kind> bidir". Targets is built the same way
            // from the target count and the target sequence kind.
            string biDir = "unidir";

            if (this.m_test.TestDoc.Method.TargetInfo != null)
            {
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    biDir = "bidir";
                }

                returnValue.RunInfo = this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns + " " + this.m_test.TestDoc.Method.TargetInfo.RunSequenceKind + " " + biDir;
                returnValue.Targets = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets + " " + this.m_test.TestDoc.Method.TargetInfo.TargetSequenceKind;
            }

            // LogoPath points to logo.gif next to the executing assembly. It is separate from
            // CompanyLogo, which comes from the settings.
            string assemblyPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            returnValue.LogoPath = assemblyPath + "\\logo.gif";
            return returnValue;
        }



        /// <summary>
        /// Builds the header part of the statistics report; the caller then adds one Results7Set
        /// per group of targets. The units come in as arguments so they match the units the caller
        /// formats the values with.
        /// </summary>
        private RawStatisticsPrintModel GetRawStatisticsPrintModelData(UnitService.Interface.IUnit targUnit, UnitService.Interface.IUnit measuredUnit)
        {
            var machine = this.m_test.TestDoc.AxesUnderTest.Machine;

            var slope = string.Empty;
            if (this.m_test.TestDoc.Channels[this.m_channelName].Trend != null)
            {
                var measSlope = this.m_test.TestDoc.Channels[this.m_channelName].Trend.Value;
                measSlope = measSlope.ToUnit(this.m_slopeUnit);
                slope = measSlope.Quantity + " " + this.m_slopeUnit.Symbol;
            }

            var axisName = this.m_test.TestDoc.AxesUnderTest.Name;

            // Here the notes count as present only when they are neither null nor empty.
            // MaxTableInPagevalue takes the number of runs.
            var returnValue = new RawStatisticsPrintModel
            {
                AnalysisName = this.m_stringService.GetString("Raw_Data"), 
                TestNotes = this.TestNotesValue, 
                CommentExistence = this.TestNotesValue != null && this.TestNotesValue != "",
                MachineName = machine.Name, 
                SerialNumber = machine.SerialNumber, 
                TestDateValue = this.m_test.TestDoc.Date, 
                AxisName = axisName, 
                CharacteristicName = this.m_channelName, 
                PrintDate = DateTime.Now.ToShortDateString(), 
                AnalysisUnit = measuredUnit.Symbol, 
                AnalysisUnitName = measuredUnit.Name, 
                TargetUnit = targUnit.Symbol, 
                SlopeRemoved = slope, 
                CompanyLogo = SettingsManager.Instance.LogoPath, 
                Title = this.m_test.TestDoc.Method.Title, 
                StyleSheetPath = SettingsManager.Instance.PrintStylePath, 
                MaxTableInPagevalue = this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns
            };

            // Equipment is added straight into returnValue.TestEquipment, with the same skipping
            // and localization as GetEquipments.
            SetEquipmentInStatisticsPrintModel(returnValue);

            string biDir = "unidir";

            if (this.m_test.TestDoc.Method.TargetInfo != null)
            {
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    biDir = "bidir";
                }

                returnValue.NumberOfRuns = this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns;
                returnValue.RunInfo = this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns + " " + this.m_test.TestDoc.Method.TargetInfo.RunSequenceKind + " " + biDir;
                returnValue.TargetInfo = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets + " " + this.m_test.TestDoc.Method.TargetInfo.TargetSequenceKind;
            }

            string assemblyPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            returnValue.LogoPath = assemblyPath + "\\logo.gif";
            return returnValue;
        }

        /// <summary>
        /// Builds the y-axis title from the ISO-decoded display name. The first space-separated
        /// word is looked up as a localized string. The remaining words are appended with no
        /// separator, except "n/a" in any letter case, which gets a leading space. Example: the
        /// words A, b, n/a give localized(A) + "b" + " n/a".
        /// </summary>
        private string GetYAxisTitle()
        {
            var yname = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.TestDoc.Channels[this.m_channelName].DisplayName).Split(' ');
            var st = this.m_stringService.GetSettingsCultureString(yname[0]);

            for (var i = 1; i < yname.Length; i++)
            {
                if (yname[i].ToLower() == "n/a")
                {
                    st = st + " " + yname[i];
                }
                else
                {
                    st = st + yname[i];
                }
            }

            return st;
        }

        /// <summary>
        /// Rebuilds the raw data table. It adds a target column, then for each selected run an
        /// optional position column and an error column, all as formatted strings, and passes them
        /// to PopulateData.
        /// </summary>
        private void PopulateDataView()
        {
            IList<DataViewColumn> data = new List<DataViewColumn>();
            var m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            int targRes;
            UnitService.Interface.IUnit targUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out targRes);
            int testKind;
            UnitService.Interface.IUnit measuredUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_test.TestDoc.Channels[this.m_channelName], out testKind);

            // Nominal
            var nominalCount = this.m_test.TestDoc.Result.Runs.First().NominalTargets.Count;
            IList<UnitService.Interface.Measurement> targets;
            // Same target source rule as the report paths: ISO-10360 uses the first run's nominal
            // targets, other types use the method's targets.
            if (this.m_test.TestDoc.Method.TargetInfo.TargetType == "ISO-10360")
            {
                targets = this.m_test.TestDoc.Result.Runs.First().NominalTargets;
            }
            else
            {
                targets = this.m_test.TestDoc.Method.TargetInfo.Targets;
            }

            var targetTexts = new List<string>();
            foreach (var orig in targets)
            {
                // Target texts use m_targetUnit with the decimal count targRes from the current
                // settings.
                targetTexts.Add(orig.ToUnit(this.m_targetUnit).ToString(targRes, m_curCulture));
            }

            data.Add(new DataViewColumn(this.GetFilteredName(this.m_stringService.GetSettingsCultureString("LblTargets")), targetTexts, targRes));
            var addActualPositions = this.CanAddActualPostion(targUnit, measuredUnit);

            // Runs are matched to the run list by index, so m_calibrationTestRuns must hold at
            // least Result.Runs.Count entries.
            for (int i = 0; i < this.m_test.TestDoc.Result.Runs.Count; i++)
            {
                if (this.m_calibrationTestRuns[i].IsSelected)
                {
                    var run = this.m_test.TestDoc.Result.Runs[i];
                    IList<string> measures = new List<string>();
                    IList<string> positions = new List<string>();

                    // Every run is read for nominalCount targets, a count taken from the first
                    // run.
                    for (int j = 0; j < nominalCount; j++)
                    {
                        var targ = run.ChannelMeasurements[this.m_channelName][j];

                        // An invalid reading still adds an empty cell, so every column keeps the
                        // same length, which PopulateData relies on.
                        if (targ.Value.Valid)
                        {
                            var quan = targ.Value.ValueOf;
                            measures.Add(quan.ToUnit(this.m_measuredUnit).ToString(testKind, m_curCulture));
                            if (addActualPositions)
                            {
                                // The position is the run's actual target plus the reading,
                                // converted to the target unit.
                                var pos = run.ActualTargets[j] + quan;
                                positions.Add(pos.ToUnit(this.m_targetUnit).ToString(targRes, m_curCulture));
                            }
                        }
                        else
                        {
                            measures.Add(string.Empty);
                            if (addActualPositions)
                            {
                                positions.Add(string.Empty);
                            }
                        }
                    }

                    // The column name keeps words 1 and 2 of the run's ToString text after the
                    // localized run label, so that text must have at least three space-separated
                    // words or an IndexOutOfRangeException follows.
                    var name = run.ToString();
                    var nameTok = name.Split(' ');
                    name = this.GetFilteredName(this.m_stringService.GetSettingsCultureString("LblRuns"))
                           + " " + nameTok[1] + " " + nameTok[2];

                    if (addActualPositions)
                    {
                        var position = new DataViewColumn(name + " " + this.GetFilteredName(this.m_stringService.GetSettingsCultureString("Position")), positions.ToList(), targRes);
                        data.Add(position);
                    }

                    var measurement = new DataViewColumn(name + " " + this.GetFilteredName(this.m_stringService.GetSettingsCultureString("Error")), measures.ToList(), testKind);
                    data.Add(measurement);
                }
            }

            this.PopulateData(data);
        }

        /// <summary>
        /// Shared body of statistics printing and preview. It writes the XML and HTML into the temp
        /// folder (the HTML at OutputFileName when set), splits targets into sets of three as
        /// PrintStatistics(string) does, and hands the model to PrintStatisticsReport.
        /// </summary>
        private void PrintDocument(bool previewOnly)
        {
            int targRes;
            this.m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out targRes);
            int testKind;
            UnitService.Interface.IUnit measuredUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_test.TestDoc.Channels[this.m_channelName], out testKind);
            CultureInfo m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            // A test with zero runs is rejected before any file is created.
            if (this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }

            string pathToXml = Path.GetTempPath() + "\\Raw_StatsPrint.xml";
            string statisticFile = "RawStatistics.xslt";
            string formPath = Path.GetTempPath() + "\\Raw_StatsPrint.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                formPath = this.OutputFileName;
            }

            var document = new PrintDocument<RawStatisticsPrintModel>(statisticFile, pathToXml, formPath);

            RawStatisticsPrintModel printModel = this.GetRawStatisticsPrintModelData(this.m_targetUnit, measuredUnit);
            int targetsPerSet = 3;
            // Same set arithmetic as the public PrintStatistics. For example, 4 targets give 4 / 3
            // = 1 set plus 1 for the remainder, so sets 0-2 and 3.
            int setCount = this.m_test.TestDoc.Result.Runs.First().NominalTargets.Count / targetsPerSet;

            string targType = this.m_test.TestDoc.Method.TargetInfo.TargetType;

            int targetCount = 0;
            if (targType == "ISO-10360")
            {
                targetCount = this.m_test.TestDoc.Result.Runs.First().NominalTargets.Count;
            }
            else
            {
                targetCount = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets;
            }

            if (targetCount % targetsPerSet > 0)
            {
                setCount++;
            }

            int count = 0;
            do
            {
                var resultSet = new Results7Set();
                int startIndex = count * targetsPerSet;
                int endIndex = startIndex + targetsPerSet;

                if (endIndex > targetCount)
                {
                    endIndex = targetCount;
                }

                IList<UnitService.Interface.Measurement> targets;
                if (targType == "ISO-10360")
                {
                    targets = this.m_test.TestDoc.Result.Runs.First().NominalTargets;
                }
                else
                {
                    targets = this.m_test.TestDoc.Method.TargetInfo.Targets;
                }

                resultSet.Targets = GetFormattedTargets(targRes, this.m_targetUnit, m_curCulture, startIndex, endIndex, targets);

                // Steps through Result.Runs two at a time for bidirectional tests and one at a
                // time otherwise.
                int bidirectionRunCount = 0; // pair counts of results
                var addActualPositions = this.CanAddActualPostion(this.m_targetUnit, measuredUnit);
                for (int runNumber = 0; runNumber < this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns; runNumber++)
                {
                    var measurementVals = new RunValuesCollection();
                    measurementVals.Index = runNumber + 1;
                    this.SetMeasurementToToResultSet(targRes, testKind, this.m_targetUnit, measuredUnit, m_curCulture, startIndex, endIndex, runNumber, bidirectionRunCount, addActualPositions, measurementVals);
                    resultSet.Measurements.Add(measurementVals);

                    if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                    {
                        bidirectionRunCount = bidirectionRunCount + 2; // 1 reverse and 1 forward
                    }
                    else
                    {
                        // just forward
                        bidirectionRunCount++;
                    }
                }

                printModel.ResultSet.Add(resultSet);
                count++;
            } while (count < setCount);

            this.PrintStatisticsReport(document, printModel, previewOnly);

        }

        /// <summary>
        /// Bound to PrintCommand: tab index 0 prints the graph report and any other tab prints the
        /// statistics report, both without preview.
        /// </summary>
        private void PrintHandler()
        {
            if (this.SelectedTabIndex == 0)
            {
                this.PrintPlot();
            }
            else
            {
                this.PrintStatistics();
            }
        }

        /// <summary>
        /// Exports the graph image to the temp folder, builds the plot model, then opens a PDF
        /// preview or prints, in landscape. The header title here also carries the ISO-decoded
        /// channel name.
        /// </summary>
        private void PrintPlot(bool previewOnly = false)
        {
            if (this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }

            // The white style is used only while exporting; the black style is restored right
            // after.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            OxyPlot.Wpf.PngExporter.Export(this.GraphModel.GraphData, Path.GetTempPath() + "Raw_GraphPlot.png", 1100, 800, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            string pathToXml = Path.GetTempPath() + "\\Raw_Print.xml";
            string statisticFile = "RawPlot.xslt";
            string formPath = Path.GetTempPath() + "\\Raw_Print.html";
            // As in the folder-based variant, OutputFileName replaces only the HTML path.
            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                formPath = this.OutputFileName;
            }

            var document = new PrintDocument<RawPlotPrintModel>(statisticFile, pathToXml, formPath);

            RawPlotPrintModel printModel = this.GetRawPlotPrintModelData();

            document.Header = new PrintDocumentHeader
            {
                Title = this.m_stringService.GetString("RawData") + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.TestDoc.Channels[this.m_channelName].DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = this.m_test.TestDoc.Name + "   " + this.m_test.TestDoc.Method.Title,
                Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.TestDoc.Result.Operator
            };
            if (previewOnly)
            {
                document.ViewPdf(printModel, PrintLayout.Landscape);
            }
            else
            {
                document.Print(printModel, PrintLayout.Landscape);
            }
        }

        /// <summary>
        /// Bound to ViewPdfCommand: like PrintHandler, but it opens a PDF preview instead of
        /// printing.
        /// </summary>
        private void PrintPreview()
        {
            if (this.SelectedTabIndex == 0)
            {
                this.PrintPlot(true); /* print previw is true*/
            }
            else
            {
                this.PrintStatistics(true);
            }
        }

        private void PrintStatistics(bool previewOnly = false)
        {
            this.PrintDocument(previewOnly);
        }

        /// <summary>
        /// Sets the header, with the ISO-decoded channel name in both the title and ChannelName,
        /// then previews or prints in portrait.
        /// </summary>
        private void PrintStatisticsReport(PrintDocument<RawStatisticsPrintModel> document, RawStatisticsPrintModel printModel, bool previewOnly)
        {
            document.Header = new PrintDocumentHeader
            {
                Title = this.m_stringService.GetString("RawData") + ": " + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.TestDoc.Channels[this.m_channelName].DisplayName), 
                LogoImagePath = SettingsManager.Instance.LogoPath, 
                Information = this.m_test.TestDoc.Name + "   " + this.m_test.TestDoc.Method.Title, 
                Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.TestDoc.Result.Operator, 
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.TestDoc.Channels[this.m_channelName].DisplayName)
            }; 
            
            if (previewOnly)
            {
                document.ViewPdf(printModel, PrintLayout.Portrait);
            }
            else
            {
                document.Print(printModel, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Adds one series per selected run: x is the nominal target in m_targetUnit and y is the
        /// reading in m_measuredUnit. Targets with an invalid reading are left out of the series.
        /// The channel named "ISO-10360 data" gets grey square scatter markers; every other channel
        /// gets a line series chosen by run number and direction.
        /// </summary>
        private void RenderDefaultSeries(
            int targetRes,
            int measurementRes,
            UnitService.Interface.IUnit targetUnits,
            UnitService.Interface.IUnit measuredUnit,
            GraphUnitSpecs specs)
        {
            // The run list index doubles as the Result.Runs index, so both lists must line up.
            for (int i = 0; i < this.m_calibrationTestRuns.Count; i++)
            {
                if (this.m_calibrationTestRuns[i].IsSelected)
                {
                    var run = this.m_test.TestDoc.Result.Runs[i];
                    var nominalCount = run.NominalTargets.Count;
                    var name = run.ToString();
                    var nameTok = name.Split(' ');
                    // Uses words 1 and 2 of the run's ToString text, as PopulateDataView does, but
                    // without stripping periods from the label.
                    name = this.m_stringService.GetSettingsCultureString("LblRuns")
                           + " " + nameTok[1] + " " + nameTok[2];
                    var values = new List<DataPoint>();

                    for (int j = 0; j < nominalCount; j++)
                    {
                        var cm = run.NominalTargets[j];
                        cm = cm.ToUnit(this.m_targetUnit);
                        var targVal = cm.Quantity;
                        if (!run.ChannelMeasurements[this.m_channelName][j].Value.Valid)
                        {
                            continue;
                        }

                        var cm1 = run.ChannelMeasurements[this.m_channelName][j].Value.ValueOf;
                        cm1 = cm1.ToUnit(this.m_measuredUnit);
                        var measurementVal = cm1.Quantity;
                        values.Add(new DataPoint(targVal, measurementVal));
                    }

                    if (this.m_channelName.Equals("ISO-10360 data"))
                    {
                        LonsbroughScatterSeries scatterSeries = new LonsbroughScatterSeries(name, specs) { MarkerSize = 3, MarkerStroke = OxyColors.Black, MarkerFill = OxyColors.DarkGray, MarkerType = MarkerType.Square };
                        scatterSeries.PrecisionX = targetRes;
                        scatterSeries.XUnit = targetUnits.Symbol;
                        scatterSeries.PrecisionY = measurementRes;
                        scatterSeries.YUnit = measuredUnit.Symbol;
                        scatterSeries.Points.AddRange(values.Select(p => new ScatterPoint(p.X, p.Y)));
                        this.m_plotModel.AddSeries(scatterSeries);
                    }
                    else
                    {
                        LonsbroughLineSeries lineSeries = GraphSeries.GetLineSeries(name, specs, run.Number, run.ApproachDirection, "", "");
                        lineSeries.PrecisionX = targetRes;
                        lineSeries.XUnit = targetUnits.Symbol;
                        lineSeries.PrecisionY = measurementRes;
                        lineSeries.YUnit = measuredUnit.Symbol;
                        lineSeries.Points.AddRange(values);
                        this.m_plotModel.AddSeries(lineSeries);
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the whole graph. It resets the model, adds the x and y axes, the run series,
        /// the optional zero-point line and the slope title, then restores the display options and
        /// raises change notifications. With restoreAxis set, it reapplies the x range last saved
        /// by XAxisChanged.
        /// </summary>
        private void RenderGraphPlot(bool restoreAxis = false)
        {
            // Display options are read before the reset and written back at the end, so a rebuild
            // keeps the line size, black-and-white mode, grid, legend and scale setting in effect
            // before it.
            int lineSize = this.m_plotModel.LineSize;
            bool bwMode = this.m_plotModel.BWMode;
            bool showGrid = this.m_plotModel.ShowGrid;
            bool showLegend = this.m_plotModel.ShowLegend;
            bool showExponentialScale = this.m_plotModel.ShowExponentialScale;

            // reset graph
            this.m_plotModel.Reset();
            var yTitle = this.GetYAxisTitle();

            int targRes, testKind;
            UnitService.Interface.IUnit targUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out targRes);
            UnitService.Interface.IUnit measuredUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_test.TestDoc.Channels[this.m_channelName], out testKind);
            GraphUnitSpecs specs = new GraphUnitSpecs(targUnit.Symbol, targRes, measuredUnit.Symbol, testKind);

            // The x-axis title shows the target number instead of the position when the method
            // contains pseudo targets.
            var linearAxis = GraphFactory.CreateLinearAxis(AxisPosition.Bottom, this.m_stringService.GetSettingsCultureString("AxisPosition"), this.m_targetUnit.Symbol);
            if (this.m_test.TestDoc.Method.TargetInfo.ContainsPseudoTargets)
            {
                linearAxis = GraphFactory.CreateLinearAxis(AxisPosition.Bottom, this.m_stringService.GetSettingsCultureString("Targetnumber"), this.m_targetUnit.Symbol);
            }

            // Hooked on every new axis, so later zooms and pans on the visible axis keep m_minX
            // and m_maxX up to date.
            linearAxis.AxisChanged += this.XAxisChanged;
            // A saved range is used only when both ends are nonzero. A range from 0 to 500 is not
            // restored, and the axis falls back to its automatic range.
            if (restoreAxis && (this.m_minX != 0) && (this.m_maxX != 0))
            {
                linearAxis.Zoom(this.m_minX, this.m_maxX);
            }

            this.m_plotModel.AddXAxis(linearAxis, "X", true);
            this.m_plotModel.AddYAxis(yTitle, measuredUnit.Symbol, "Y", AxisPosition.Left, true);
            this.RenderDefaultSeries(targRes, testKind, targUnit, measuredUnit, specs);

            if (this.m_test.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                this.AddZeroPointAnnotation(targRes);
            }

            // The slope title appears under the same conditions as the detrend in the constructor,
            // which is when the channel's Trend is read here. The slope is rounded to
            // SlopePrecision decimals in the current slope unit.
            if (ChannelLibrary.IsStraightnessChannel(this.m_channelName) && SettingsManager.Instance.SlopeRemovalEnabled)
            {
                if (string.IsNullOrEmpty(this.m_test.TestDoc.SystemTags.FirstOrDefault(c => c.Equals("Incomplete"))))
                {
                    var slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
                    var slopePrecision = SettingsManager.Instance.SlopePrecision;
                    var slope = this.m_test.TestDoc.Channels[this.m_channelName].Trend.Value.ToUnit(slopeUnit);
                    this.m_plotModel.Title = this.m_stringService.GetSettingsCultureString(
                                                 "LblDataSlope") + " " + Math.Round(slope.Quantity, slopePrecision)
                                             + " " + slope.Unit.Symbol;
                }
            }

            this.m_plotModel.LineSize = lineSize;
            this.m_plotModel.BWMode = bwMode;
            this.m_plotModel.ShowGrid = showGrid;
            this.m_plotModel.ShowLegend = showLegend;
            this.m_plotModel.ShowExponentialScale = showExponentialScale;

            // Both GraphData and GraphModel are announced, so bindings to either one refresh.
            this.OnPropertyChanged(() => this.GraphData);
            this.OnPropertyChanged(() => this.GraphModel);

            // Runs after the reset and after every series is added, so the marker manipulator
            // applies to the rebuilt graph.
            this.SetGraphStyleManipulator();
            GraphModel.UpdateGraph(true);
        }

        /// <summary>
        /// Mirror of ForwardDirectionPositionSet for tests whose first run is in reverse. The
        /// caller has set NegValue; this adds the reverse actual position and, for bidirectional
        /// tests, the forward value and position from Runs[bidirectionRunCount + 1].
        /// </summary>
        private ITestRun ReverseDirectionPositionSet(
            int targRes, 
            int measRes, 
            UnitService.Interface.IUnit targUnit, 
            UnitService.Interface.IUnit measuredUnit,
            CultureInfo m_curCulture,
            IList<UnitService.Interface.Measurement> actualFwTargets, 
            IList<UnitService.Interface.Measurement> actualBwTargets,
            int bidirectionRunCount, bool addActualPositions,
            int t, BiDirectionalValuePair value, ITestRun forwardRun, ChannelReading targNeg)
        {
            if (addActualPositions)
            {
                // An invalid reverse reading clears the reverse position and the reverse value the
                // caller set.
                if (!targNeg.Value.Valid)
                {
                    value.NegPosition = string.Empty;
                    value.NegValue = string.Empty;
                }
                else
                {
                    value.NegPosition = (actualBwTargets[t].ToUnit(targUnit) + targNeg.Value.ValueOf.ToUnit(targUnit))
                        .ToString(targRes, m_curCulture);
                }
            }

            if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
            {
                forwardRun = this.m_test.TestDoc.Result.Runs[bidirectionRunCount + 1];
                var targ = forwardRun.ChannelMeasurements[this.m_channelName][t];
                // An invalid forward reading gives an empty value; when positions are shown, the
                // position is cleared as well.
                value.PosValue = targ.Value.Valid ? targ.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, m_curCulture) : string.Empty;

                if (addActualPositions)
                {
                    if (!targ.Value.Valid)
                    {
                        value.PosPosition = string.Empty;
                        value.PosValue = string.Empty;
                    }
                    else
                    {
                        value.PosPosition =
                            (actualFwTargets[t].ToUnit(targUnit) + targ.Value.ValueOf.ToUnit(targUnit))
                                .ToString(targRes, m_curCulture);
                    }
                }
            }

            return forwardRun;
        }

        /// <summary>
        /// Any property change on any run entry, not only IsSelected, rebuilds the table and
        /// redraws the graph with the saved x range.
        /// </summary>
        private void RunVMPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.PopulateDataView();
            this.RenderGraphPlot(true);
        }

        /// <summary>
        /// Selects the entries whose ForwardDirection is true and deselects the rest. Each
        /// selection change goes through RunVMPropertyChanged.
        /// </summary>
        private void SelectAllForwardHandler()
        {
            foreach (var run in this.m_calibrationTestRuns)
            {
                if (run.ForwardDirection)
                {
                    run.IsSelected = true;
                }
                else
                {
                                        run.IsSelected = false;
                }
            }
        }

        /// <summary>
        /// Selects every entry. Each entry's change notification rebuilds the table and the graph.
        /// </summary>
        private void SelectAllHandler()
        {
            foreach (var run in this.m_calibrationTestRuns)
            {
                                // select all
                                run.IsSelected = true;
            }
        }

        /// <summary>
        /// Selects the entries whose ForwardDirection is false and deselects the rest.
        /// </summary>
        private void SelectAllReverseHandler()
        {
            foreach (var run in this.m_calibrationTestRuns)
            {
                if (!run.ForwardDirection)
                {
                    run.IsSelected = true;
                }
                else
                {
                    run.IsSelected = false;
                }
            }
        }

        /// <summary>
        /// Flips the selection of every entry, so selected runs become unselected and the others
        /// become selected.
        /// </summary>
        private void SelectInvertHandler()
        {
            foreach (var run in this.m_calibrationTestRuns)
            {
                // invert selcted
                run.IsSelected = !run.IsSelected;
            }
        }

        /// <summary>
        /// Commands are created after the first render and bound to the private handlers. None of
        /// them has a can-execute check.
        /// </summary>
        private void SetCommandHandlers()
        {
            this.SelectAllCommand = new DelegateCommand(this.SelectAllHandler);
            this.SelectAllForwardCommand = new DelegateCommand(this.SelectAllForwardHandler);
            this.SelectAllReverseCommand = new DelegateCommand(this.SelectAllReverseHandler);
            this.SelectInvertCommand = new DelegateCommand(this.SelectInvertHandler);
            this.PrintCommand = new DelegateCommand(this.PrintHandler);
            this.ViewPdfCommand = new DelegateCommand(this.PrintPreview);
        }

        /// <summary>
        /// Fills printModel.TestEquipment directly. Items without device information are skipped,
        /// and the calibration date is set only when calibration details exist.
        /// </summary>
        private void SetEquipmentInStatisticsPrintModel(RawStatisticsPrintModel printModel)
        {
            foreach (var item in this.m_test.TestDoc.Result.Equipment)
            {
                var equip = new TestEquipmentPrintItem();
                if (item.DeviceInfo == null)
                {
                    continue;
                }

                equip.SerialNumber = item.DeviceInfo.SerialNumber;
                equip.Model = this.m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);                

                if (item.HasCalibrationDetails && item.HasCalibrationDetails)
                {
                    equip.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(equip);
            }
        }

        /// <summary>
        /// Default is marker
        /// </summary>
        private void SetGraphStyleManipulator()
        {
            // Attaches a new marker manipulator to the graph model. RenderGraphPlot calls this
            // after every reset.
            IGraphPropertyManipulators manipulator = new MarkerPropertyManipulator();
            this.GraphModel.AddGraphPropertyManipulators(manipulator);
        }

        /// <summary>
        /// Fills measurementVals with one BiDirectionalValuePair per target index from
        /// startTargetIndex up to, but not including, endTargetIndex, for one run number. Both
        /// values start as "...", so a direction that a unidirectional test never measures shows
        /// "..." in the report.
        /// </summary>
        private void SetMeasurementToToResultSet(
            int targRes, 
            int measRes, 
            UnitService.Interface.IUnit targUnit, 
            UnitService.Interface.IUnit measuredUnit, 
            CultureInfo curCulture,
            int startTargetIndex, 
            int endTargetIndex, 
            int runNumber, 
            int bidirectionRunCount, 
            bool addActualPositions,
            RunValuesCollection measurementVals)
        {
            for (int j = startTargetIndex; j < endTargetIndex; j++)
            {
                var value = new BiDirectionalValuePair();
                ITestRun reverseRun = null;
                ITestRun forwardRun = null;
                value.NegValue = "...";
                value.PosValue = "...";
                IList<UnitService.Interface.Measurement> actualBwTargets, actualFwTargets;
                var targType = this.m_test.TestDoc.Method.TargetInfo.TargetType;

                // Picks the actual targets. Bidirectional tests take the runNumber-th reverse and
                // forward runs. Unidirectional ISO-10360 tests use the first run's nominal targets
                // for both directions. Other unidirectional tests use the runNumber-th run of
                // their single direction for both.
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    actualBwTargets = this.m_test.TestDoc.Result.GetRuns(ApproachDirectionKind.Reverse)[runNumber].ActualTargets;
                    actualFwTargets = this.m_test.TestDoc.Result.GetRuns(ApproachDirectionKind.Forward)[runNumber].ActualTargets;
                }
                else
                {
                    if (targType == "ISO-10360")
                    {
                        actualBwTargets = this.m_test.TestDoc.Result.Runs.First().NominalTargets;
                        actualFwTargets = actualBwTargets;
                    }
                    else
                    {
                        if (this.m_test.TestDoc.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Reverse)
                        {
                            actualFwTargets = this.m_test.TestDoc.Result.GetRuns(ApproachDirectionKind.Reverse)[runNumber].ActualTargets;
                            actualBwTargets = actualFwTargets;
                        }
                        else
                        {
                            actualBwTargets = this.m_test.TestDoc.Result.GetRuns(ApproachDirectionKind.Forward)[runNumber].ActualTargets;
                            actualFwTargets = actualBwTargets;
                        }
                    }
                }

                // The first run's direction decides which reading sits at
                // Runs[bidirectionRunCount]; the opposite direction, if measured, is at the next
                // index. Example: in a bidirectional test starting in reverse, run number 1 reads
                // reverse from Runs[2] and forward from Runs[3].
                if (this.m_test.TestDoc.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Reverse)
                {
                    reverseRun = this.m_test.TestDoc.Result.Runs[bidirectionRunCount];
                    var targNeg = reverseRun.ChannelMeasurements[this.m_channelName][j];
                    value.NegValue = targNeg.Value.Valid ? targNeg.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, curCulture) : string.Empty;
                    reverseRun = this.ReverseDirectionPositionSet(targRes, measRes, targUnit, measuredUnit, curCulture, actualFwTargets, actualBwTargets, bidirectionRunCount, addActualPositions, j, value, forwardRun, targNeg);
                }
                else
                {
                    forwardRun = this.m_test.TestDoc.Result.Runs[bidirectionRunCount];
                    var targPos = forwardRun.ChannelMeasurements[this.m_channelName][j];
                    value.PosValue = targPos.Value.Valid ? targPos.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, curCulture) : string.Empty;
                    forwardRun = this.ForwardDirectionPositionSet(targRes, measRes, targUnit, measuredUnit, curCulture, actualFwTargets, actualBwTargets, bidirectionRunCount, addActualPositions, j, value, forwardRun, targPos);
                }

                // Each pair is added in target order, so the report's columns follow the numbering
                // from GetFormattedTargets.
                measurementVals.Values.Add(value);
            }
        }

        /// <summary>
        /// Stores the current visible x range so a later RenderGraphPlot(true) can zoom back to it.
        /// Senders other than LinearAxis are ignored.
        /// </summary>
        private void XAxisChanged(object sender, AxisChangedEventArgs e)
        {
            var axisParam = sender as LinearAxis;
            if (axisParam != null)
            {
                this.m_minX = axisParam.ActualMinimum;
                this.m_maxX = axisParam.ActualMaximum;
            }
        }

        private void YAxisChanged(object sender, AxisChangedEventArgs e)
        {

        }
        #endregion
    }
}
