/*
 * Builds the statistics view for one channel of a test, both as an on-screen table and as a print
 * model. The table shows per-target readings, mean deviations, standard-deviation multiples,
 * reversal and repeatability. The constructor reads the slope settings, wires the print and
 * preview commands, subscribes to settings changes and builds the table at once. As a result, a
 * test whose method has zero runs throws during construction. A later Units or Locale change
 * rebuilds the table from the AnalysisService series. Printing goes through PrintDocument, which
 * fills a StatisticsPrintModel in sections of up to seven targets, using instance fields as
 * scratch rows that are reset per section and per target.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
using Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Printing;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;
using ITestRun = Meltazo.Calibration.Valrevia.Model.Interface.ITestRun;
using StatisticsPrintModel = Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Printing.StatisticsPrintModel;
using Results7Set = Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Printing.Results7Set;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.ViewModel
{
    public class StatisticsViewModel : ViewModelBase, IDisposable, IViewModel, IPrintableView
    {
        private readonly IEventAggregator m_eventAggregator;
        private readonly int m_slopePrecision;
        private readonly IUnit m_slopeUnit;
        private readonly SubscriptionToken m_subToken;
        private System.Uri m_filePath;
        /// <summary>
        /// The initial 3 is replaced by the constructor argument, whose default is also 3. The
        /// factor is used only for label text in PopulateStatsTables and for the print model's
        /// StandardDeviationFactor string. The series read by the deviation methods are fixed by
        /// name.
        /// </summary>
        private readonly int m_standardDeviationFactor = 3;
        /// <summary>
        /// Scratch state for the print result sets. Each of the six pairs holds one target's
        /// forward statistic in PosValue and its reverse statistic in NegValue. Each of the six
        /// collections gathers those pairs for the current section. The collections are recreated
        /// per section and the pairs per target, so each row entry is a separate object.
        /// </summary>
        private BidirectionalValuePair m_meanMinus2s;
        private RunValuesCollection m_meanMinus2sVals;
        private BidirectionalValuePair m_meanPlus2s;
        private RunValuesCollection m_meanPlus2sVals;
        private BidirectionalValuePair m_meanVal;
        private RunValuesCollection m_meanVals;
        private BidirectionalValuePair m_std2Val;
        private BidirectionalValuePair m_std4Val;
        private BidirectionalValuePair m_stdVal;
        private RunValuesCollection m_stdVals;
        private RunValuesCollection m_stdX2Vals;
        private RunValuesCollection m_stdX4Vals;
        /// <summary>
        /// Kept alongside the base class StringService; only AddingTestEquipmentDetails uses it, to
        /// localise equipment model names.
        /// </summary>
        private IStringService m_stringService;
        private string m_testNotesValue;

        /// <summary>
        /// Reads the slope settings, creates both commands and subscribes to SettingsChangedEvent
        /// before building the table. PopulateStatsTables at the end throws ArgumentException when
        /// the method has no runs, so such a test cannot produce an instance.
        /// </summary>
        public StatisticsViewModel(ITestDocument test, string channel, IAnalysisService analysis,
            IEventAggregator eventAggregator, IStringService stringService, int standardDeviationFactor = 3)
            : base(test, channel, analysis, stringService)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            m_standardDeviationFactor = standardDeviationFactor;
            m_eventAggregator = eventAggregator;
            m_stringService = stringService;

            // Get the slope settings for linear axes
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
            // Read once and held in readonly fields. OnSettingsChanged does not refresh them, so a
            // later slope unit or precision change does not reach GettingSlope for this instance.
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();

            // Create the print ICommand
            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);

            // Listen for settings changes from the user
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            //
            // Populate Tables
            //
            PopulateStatsTables();
        }

        #region Public Properties

        public Uri FilePath
        {
            get { return m_filePath; }
            set
            {
                m_filePath = value;
                OnPropertyChanged("FilePath");
            }
        }

        /// <summary>
        /// When non-empty, this replaces the HTML output path in both Print overloads. The XML data
        /// file still goes to its default location.
        /// </summary>
        public string OutputFileName { get; set; }

        public ICommand PrintCommand { private set; get; }
        public StatisticsTableViewModel StatsDataTable { private set; get; }

        /// <summary>
        /// PrintDocument overwrites the backing field with ModuleTestNoteProvider's notes before
        /// each print model is built, so a value assigned here does not reach the printout. The
        /// setter raises no change notification.
        /// </summary>
        public string TestNotesValue
        {
            get { return m_testNotesValue; }
            set { m_testNotesValue = value; }
        }

        public string ViewName
        {
            get { return StringService.GetString("StatisticsTableTitle"); }
        }

        public ICommand ViewPdfCommand { get; private set; }

        public int ViewRank
        {
            get { return 3; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Runs the managed cleanup in Dispose(true). It then suppresses finalisation, following
        /// the standard dispose pattern for derived types that may override Dispose(bool).
        /// </summary>
        public void Dispose()
        {
            Dispose(true);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Writes the report to a caller-chosen folder instead of the temp folder used by the
        /// private Print. The XML data file and, unless OutputFileName is set, the HTML file are
        /// named inside that folder by plain string concatenation with a backslash.
        /// </summary>
        public void Print(string path)
        {
            string dataPathForPrintingResults = path + "\\ISO230_2_StatsPrint.xml";
            string styleSheetName = "ISO230_2_88_Statistics.xsl";
            string outputPath = path + "\\ISO230_2_StatsPrint.html";

            if (!string.IsNullOrEmpty(OutputFileName)) outputPath = OutputFileName;

            var printer = new PrintDocument<StatisticsPrintModel>(styleSheetName, dataPathForPrintingResults,
                outputPath);

            var printItem = PrintDocument();
            printer.Header = new PrintDocumentHeader
            {
                Title = AnalysisService.Name + " " + AnalysisService.Year + " " +
                        StringService.GetSettingsCultureString("StatisticsTableTitle") + ":" +
                        SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName),
                Author = StringService.GetSettingsCultureString("LblOperator") + ": " + Test.Result.Operator,
                Information = Test.Name + "   " + Test.Method.Title,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Test.Channels[ChannelName].DisplayName)
            };
            printer.CreateHtml(printItem);
            // File.Create makes or truncates an empty Landscape.txt beside the output, and Dispose
            // closes the handle at once so the file is not left locked.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        #endregion

        /// <summary>
        /// Clears both commands and removes the settings subscription, so OnSettingsChanged no
        /// longer rebuilds tables after disposal. Calling it with false does nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;

                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Only Forward and Reverse add values. Any other direction kind leaves the list unchanged,
        /// so that column would be six rows shorter than the label column.
        /// </summary>
        private void AddDeviationValuesToList(int targetNumber, ApproachDirectionKind rundirection, ICollection<string> deviationsList)
        {
            if (rundirection == ApproachDirectionKind.Forward)
            {
                AddFwdDeviationValues(targetNumber, deviationsList);
            }
            else if (rundirection == ApproachDirectionKind.Reverse)
            {
                AddReverseDeviationValues(targetNumber, deviationsList);
            }
        }

        /// <summary>
        /// Adds six forward statistics in the same order as the label rows in PopulateStatsTables:
        /// mean deviation, Si, the two multiples, then mean minus and mean plus. The ?? "" puts an
        /// empty cell in place of a null string.
        /// </summary>
        private void AddFwdDeviationValues(int targetNumber, ICollection<string> deviationsList)
        {
            deviationsList.Add(AnalysisService.Series["Fw Mean Deviations"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Forward Repeatability"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Forward Repeatability X3"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Forward Repeatability X6"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Minus 3StdFw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Plus 3StdFw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
        }

        /// <summary>
        /// The first three entries of FeatureList always go to AnalysisFeatures. Entries from index
        /// 3 onward are copied only for bidirectional tests, each reduced to its name and
        /// bidirectional value.
        /// </summary>
        private void AddingAnalysisFeatures(StatisticsPrintModel printModel)
        {
            //
            // Analysis Features
            //
            printModel.AnalysisFeatures = new List<FeatureViewModel>();
            for (int f = 0; f < 3; f++)
            {
                var item = FeatureList[f];
                printModel.AnalysisFeatures.Add(item as FeatureViewModel);
            }
            if (Test.Method.TargetInfo.IsBidirectional)
            {
                //
                // Singular items are unidir / bidir 
                //
                printModel.AnalysisFeaturesSingular = new List<FormattedReading>();
                for (var f = 3; f < FeatureList.Count; f++)
                {
                    var item = FeatureList[f] as FeatureViewModel;
                    printModel.AnalysisFeaturesSingular.Add(new FormattedReading
                    {
                        Name = item.Name,
                        FormattedValue = item.BidirectionalValue
                    });
                }
            }
        }

        private void AddingResultSet(int targRes, int measRes, IUnit targUnit, IUnit measuredUnit, StatisticsPrintModel printModel)
        {
            // Splits the targets into sections of seven, rounding the section count up. For
            // example, 17 targets give 17 / 7 = 2 with remainder 3, so three sections cover
            // targets 0–6, 7–13 and 14–16.
            int maxone_table = 7;
            int totalNumSections = NumberOfTargets / maxone_table;
            if (NumberOfTargets % maxone_table > 0) totalNumSections++;
            // The numSections parameter of CreateResultSetForCurrentSection receives the section
            // size of seven, and totalNumSections receives the section count.
            CreateResultSetForCurrentSection(targRes, measRes, targUnit, measuredUnit, printModel, maxone_table, totalNumSections);
        }

        /// <summary>
        /// Adds exactly one Reversal, IntermediateValue and RepeatabilityBoth entry per target, so
        /// the three lists stay aligned with Targets. Unidirectional tests get a dash in all three.
        /// Bidirectional single-run tests still get a reversal but dashes for the other two.
        /// </summary>
        private void AddingReversalSetonResultSet(int measRes, IUnit measuredUnit, Results7Set resultSet, int t)
        {
            if (Test.Method.TargetInfo.IsBidirectional)
            {
                //
                // Reversal - 1 value Per target
                //
                resultSet.Reversal.Add(AnalysisService.Series["Reversals"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture));
                if (Test.Method.TargetInfo.NumberOfRuns > 1)
                {
                    //
                    // Intermediate value - 1 value Per target
                    //
                    resultSet.IntermediateValue.Add(AnalysisService.Series["3Sj+ + 3Sj- + |Bj|"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture));
                    //
                    // Repeatability - 1 value Per target
                    //
                    resultSet.RepeatabilityBoth.Add(AnalysisService.Series["Bidirectional Repeatability"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture));
                }
                else
                {
                    //
                    // No run data so show a single dash
                    //
                    resultSet.IntermediateValue.Add("-");
                    resultSet.RepeatabilityBoth.Add("-");
                }
            }
            else
            {
                //
                // No run data so show a single dash
                //
                resultSet.Reversal.Add("-");
                resultSet.IntermediateValue.Add("-");
                resultSet.RepeatabilityBoth.Add("-");
            }
        }

        /// <summary>
        /// Builds one print item per equipment entry, with the model name passed through
        /// TryGetLocalisedString. Items without calibration details keep the print item's default
        /// calibration date.
        /// </summary>
        private void AddingTestEquipmentDetails(StatisticsPrintModel printModel)
        {
            foreach (EquipmentItem item in Test.Result.Equipment)
            {
                var printItem = new TestEquipmentPrintItem();
                printItem.SerialNumber = item.DeviceInfo.SerialNumber;
                printItem.Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);

                if (item.HasCalibrationDetails)
                {
                    printItem.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }
                printModel.TestEquipment.Add(printItem);
            }
        }

        /// <summary>
        /// RepeatabilityName starts as the unidirectional label and switches to bidirectional only
        /// when TargetInfo exists and is bidirectional. When TargetInfo is null, the run and target
        /// fields are left unset.
        /// </summary>
        private void AddingTestParameters(StatisticsPrintModel printModel)
        {
            string dir = "unidir";
            //
            // Test Info
            //
            printModel.RepeatabilityName = StringService.GetSettingsCultureString("UnidirectionalRepeatability") + " Ri";
            if (Test.Method.TargetInfo != null)
            {
                if (Test.Method.TargetInfo.IsBidirectional)
                {
                    dir = "bidir";
                    printModel.RepeatabilityName = StringService.GetSettingsCultureString("BidirectionalRepeatability") + " Ri";
                }
                printModel.NumberOfRuns = Test.Method.TargetInfo.NumberOfRuns;
                // For example, 5 runs on a bidirectional method give "5 " followed by the run
                // sequence kind and " bidir".
                printModel.RunInfo = Test.Method.TargetInfo.NumberOfRuns + " " + Test.Method.TargetInfo.RunSequenceKind + " " + dir;
                printModel.TargetInfo = NumberOfTargets + " " + Test.Method.TargetInfo.TargetSequenceKind;
            }
            // LogoPath comes from the application folder. This is separate from CompanyLogo, which
            // InitializingPrintModel takes from the settings.
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            printModel.LogoPath = applicationPath + "\\logo.gif";
        }

        /// <summary>
        /// Each of the six per-section collections is added as a single row. They must already hold
        /// one pair per target, so this runs after AddResultSetForTargets.
        /// </summary>
        private void AddMeansOnResultSet(Results7Set resultSet)
        {
            resultSet.MeanDeviations.Add(m_meanVals);
            resultSet.StdDeviations.Add(m_stdVals);
            resultSet.StdDeviations_X2.Add(m_stdX2Vals);
            resultSet.StdDeviations_X4.Add(m_stdX4Vals);
            resultSet.MeanPlusStdX2.Add(m_meanPlus2sVals);
            resultSet.MeanMinusStdX2.Add(m_meanMinus2sVals);
           
        }

        /// <summary>
        /// For each target in the half-open range from startTarget to endTarget, this adds a
        /// numbered target position, one statistics pair to each of the six section collections,
        /// and the reversal entries. Target numbers shown are one-based.
        /// </summary>
        private void AddResultSetForTargets(int targRes, int measRes, IUnit targUnit, IUnit measuredUnit,
                                    Results7Set resultSet, int startTarget, int endTarget)
        {
            for (int t = startTarget; t < endTarget; t++)
            {
                //
                // Target: Axis Position
                //
                Measurement targetPosition = Test.Method.TargetInfo.Targets[t];
                var targetPositions = new FormattedTarget()
                {
                    Number = t + 1,
                    Position = targetPosition.ToUnit(targUnit).ToString(targRes, CurCulture),
                };
                resultSet.Targets.Add(targetPositions);
                // Fresh pair objects per target are needed because the same references are then
                // stored in the collections. Reusing them would make every entry in the section
                // show the last target's values.
                InitialisingTheMeanVarables();
                GetMeanForFwdValues(measRes, measuredUnit, t);
                GetMeanForRevValues(measRes, measuredUnit, t);
                
                m_meanVals.Values.Add(m_meanVal);
                m_stdVals.Values.Add(m_stdVal);
                m_stdX2Vals.Values.Add(m_std2Val);
                m_stdX4Vals.Values.Add(m_std4Val);
                m_meanPlus2sVals.Values.Add(m_meanPlus2s);
                m_meanMinus2sVals.Values.Add(m_meanMinus2s);
                AddingReversalSetonResultSet(measRes, measuredUnit, resultSet, t);
            }
        }

        /// <summary>
        /// This is the reverse counterpart of AddFwdDeviationValues, reading the Bw and Reverse
        /// series in the same six-row order.
        /// </summary>
        private void AddReverseDeviationValues(int targetNumber, ICollection<string> deviationsList)
        {
            deviationsList.Add(AnalysisService.Series["Bw Mean Deviations"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Reverse Repeatability"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Reverse Repeatability X3"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Reverse Repeatability X6"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Minus 3StdBw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Plus 3StdBw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
        }

        /// <summary>
        /// Builds one table column for a target and direction. The column holds the formatted
        /// target position, the direction symbol, one reading per run returned by GetRuns for that
        /// direction (in that order), then the six deviation values.
        /// </summary>
        private List<string> AddRunStatsToDataColumn(ApproachDirectionKind rundirection, int targetPosition, string directionsymbol)
        {
            var dataRow = new List<string>();

            //
            // Target Position
            //
            Measurement targetMeasurement = Test.Method.TargetInfo.Targets[targetPosition];
            dataRow.Add(targetMeasurement.ToUnit(TargetUnit).ToString(TargetResolution, CurCulture) ?? "");

            //
            // Direction
            //
            dataRow.Add(directionsymbol);

            //
            // Readings
            //
            foreach (var testRun in Test.Result.GetRuns(rundirection))
            {
                // The reading is taken from this channel's measurement list at the target's index,
                // so every run is expected to hold a reading for each target.
                var channelMeasurement = testRun.ChannelMeasurements[ChannelName][targetPosition];
                dataRow.Add(channelMeasurement.Value.ValueOf.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            }
            //
            // Means and deviations
            //
            AddDeviationValuesToList(targetPosition, rundirection, dataRow);
            return dataRow;
        }

        /// <summary>
        /// Advances the index into Test.Result.Runs past one run-loop iteration: two runs for a
        /// bidirectional method and one otherwise.
        /// </summary>
        private int CalculatingRunCount(int bidirRunCount)
        {
            if (Test.Method.TargetInfo.IsBidirectional) bidirRunCount = bidirRunCount + 2;
            else bidirRunCount++;

            return bidirRunCount;
        }

        /// <summary>
        /// Stores one run's row in the result set and returns the next run index for the caller to
        /// keep.
        /// </summary>
        private int CreateResultSet(Results7Set resultSet, int bidirRunCount, RunValuesCollection measurementVals)
        {
            resultSet.Measurements.Add(measurementVals);
            bidirRunCount = CalculatingRunCount(bidirRunCount);

            return bidirRunCount;
        }

        /// <summary>
        /// For each section, this builds a Results7Set with its targets and statistics rows, then
        /// one row per run. Each row pairs the forward reading (PosValue) with the reverse reading
        /// (NegValue) for every target in the section. The do-while body runs at least once, so
        /// zero targets still yield one empty section.
        /// </summary>
        private void CreateResultSetForCurrentSection(int targRes, int measRes, IUnit targUnit, IUnit measuredUnit, StatisticsPrintModel printModel, int numSections, int totalNumSections)
        {
            int sect = 0;
            do
            {
                var resultSet = new Results7Set();
                int startTarget = sect*numSections;
                int endTarget = startTarget + numSections;
                // calclulate end of section
                if (endTarget > NumberOfTargets) {endTarget = NumberOfTargets;}
                // Resets the six collections so statistics rows from earlier sections do not carry
                // into this result set.
                InitialsingTheVariables();
                AddResultSetForTargets(targRes, measRes, targUnit, measuredUnit, resultSet, startTarget, endTarget);
                AddMeansOnResultSet(resultSet);
                // Restarts at the first run in every section, because each section shows all runs
                // for its own subset of targets.
                int bidirRunCount = 0;
                //
                // individual runs for current section
                //
                for (int r = 0; r < Test.Method.TargetInfo.NumberOfRuns; r++)
                {
                    //
                    // show each of the runs
                    //
                    var runVals = new RunValuesCollection {Index = r + 1};

                    for (int t = startTarget; t < endTarget; t++)
                    {
                        // A direction with no reading for this run keeps the "..." placeholder.
                        var bidir = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};

                        // The direction of Runs[0] decides the layout of Test.Result.Runs. For a
                        // bidirectional method starting forward, loop r reads forward from
                        // Runs[2r] and reverse from Runs[2r+1]; for example, r = 1 uses Runs[2]
                        // and Runs[3]. A unidirectional method reads only Runs[r].
                        ITestRun reverseRun = null;
                        ITestRun forwardRun = null;

                        //
                        // Single runs
                        //
                        if (Test.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Reverse)
                        {
                            reverseRun = Test.Result.Runs[bidirRunCount];
                            var ch = reverseRun.ChannelMeasurements[ChannelName][t];
                            bidir.NegValue = ch.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, CurCulture);

                            //
                            // Get the forward run from run result
                            //
                            if (Test.Method.TargetInfo.IsBidirectional)
                            {
                                forwardRun = Test.Result.Runs[bidirRunCount + 1];
                                GetFwdValue(measRes, measuredUnit, t, bidir, forwardRun);
                            }
                        }
                        else
                        {
                            forwardRun = Test.Result.Runs[bidirRunCount];
                            var ch = forwardRun.ChannelMeasurements[ChannelName][t];
                            bidir.PosValue = ch.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, CurCulture);

                            //
                            // Bi directional
                            //
                            if (Test.Method.TargetInfo.IsBidirectional)
                            {
                                reverseRun = Test.Result.Runs[bidirRunCount + 1];
                                GetReverseValue(measRes, measuredUnit, t, bidir, reverseRun);
                            }
                        }
                        // add bidirectional value to collection
                        runVals.Values.Add(bidir);
                    }
                    //
                    // input measurement into result set 
                    //
                    bidirRunCount = CreateResultSet(resultSet, bidirRunCount, runVals);
                }
                // Sections are appended in target order, so the print model's ResultSet list
                // follows the on-screen target numbering.
                printModel.ResultSet.Add(resultSet);
                sect = sect + 1;
            } while (sect < totalNumSections);
        }

        /// <summary>
        /// Builds two data columns per target, reverse then forward, skipping a direction that has
        /// no runs. For example, two targets on a bidirectional test give the headers "1 (-)", "1
        /// (+)", "2 (-)" and "2 (+)".
        /// </summary>
        private IList<StatisticsColumn> GetAnalysisValueColumns()
        {
            var table = new List<StatisticsColumn>();

            const string fwd = "+";
            const string rev = "-";
            int numFwdRuns = 0;
            int numRevRuns = 0;
            bool bidir = Test.Method.TargetInfo.IsBidirectional;
            numFwdRuns = Test.Result.GetRuns(ApproachDirectionKind.Forward).Count;
            numRevRuns = Test.Result.GetRuns(ApproachDirectionKind.Reverse).Count;
            //
            // Get the data for all targets from the analysis service
            //
            for (int j = 0; j < NumberOfTargets; j++)
            {
                // First list is a forward run and second is reverse
                List<string> reading1 = null;
                List<string> reading2 = null;

                //
                // Collect the readings and deviations for each direction
                //
                reading1 = AddRunStatsToDataColumn(ApproachDirectionKind.Forward, j, fwd);
                reading2 = AddRunStatsToDataColumn(ApproachDirectionKind.Reverse, j, rev);
                //
                // Then reversal type may be added if required
                //
                reading1.Add("-");
                reading1.Add("-");
                reading1.Add("-");
                // For bidirectional tests, the reverse column carries the reversal, the
                // intermediate value (a dash for single-run methods) and the bidirectional
                // repeatability. Unidirectional reverse columns get none of these three rows.
                if (bidir)
                {
                    reading2.Add(AnalysisService.Series["Reversals"][j].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
                    if (Test.Method.TargetInfo.NumberOfRuns > 1)
                    {
                        reading2.Add(AnalysisService.Series["3Sj+ + 3Sj- + |Bj|"][j].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
                    }
                    else
                    {
                        reading2.Add("-");
                    }
                    reading2.Add(AnalysisService.Series["Bidirectional Repeatability"][j].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
                }

                var fwdCol = new StatisticsColumn((j + 1) + " (" + fwd + ")", reading1);
                var revCol = new StatisticsColumn((j + 1) + " (" + rev + ")", reading2);
                //
                // Finally, add data items to the table which will handle converting to arrays of items
                // Only directions that have runs are added.
                //
                if (numRevRuns > 0) table.Add(revCol);
                if (numFwdRuns > 0) table.Add(fwdCol);
            }
            return table;
        }

        /// <summary>
        /// Reads the forward run's reading for target t into PosValue, using the print units and
        /// resolution rather than the screen ones.
        /// </summary>
        private void GetFwdValue(int measRes, IUnit measuredUnit, int t, BidirectionalValuePair val,
            ITestRun forwardRun)
        {
            ChannelReading ch = forwardRun.ChannelMeasurements[ChannelName][t];
            val.PosValue = ch.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, CurCulture);
        }

        /// <summary>
        /// Fills the forward half of the six scratch pairs for target t. These must have been
        /// recreated by InitialisingTheMeanVarables for this target first.
        /// </summary>
        private void GetMeanForFwdValues(int measRes, IUnit measuredUnit, int t)
        {
            //
            // Now add Mean - Fw Run
            //
            m_meanVal.PosValue = AnalysisService.Series["Fw Mean Deviations"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_stdVal.PosValue = AnalysisService.Series["Forward Repeatability"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_std2Val.PosValue = AnalysisService.Series["Forward Repeatability X3"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_std4Val.PosValue = AnalysisService.Series["Forward Repeatability X6"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_meanPlus2s.PosValue = AnalysisService.Series["Mean Plus 3StdFw"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_meanMinus2s.PosValue = AnalysisService.Series["Mean Minus 3StdFw"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
        }

        /// <summary>
        /// Fills the reverse half of the same six scratch pairs from the Bw and Reverse series, so
        /// after both calls every pair holds both directions.
        /// </summary>
        private void GetMeanForRevValues(int measRes, IUnit measuredUnit, int t)
        {
            //
            // Now add Mean - Bw Run
            //
            m_meanVal.NegValue = AnalysisService.Series["Bw Mean Deviations"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_stdVal.NegValue = AnalysisService.Series["Reverse Repeatability"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_std2Val.NegValue = AnalysisService.Series["Reverse Repeatability X3"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_std4Val.NegValue = AnalysisService.Series["Reverse Repeatability X6"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_meanPlus2s.NegValue = AnalysisService.Series["Mean Plus 3StdBw"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
            m_meanMinus2s.NegValue = AnalysisService.Series["Mean Minus 3StdBw"][t].ToUnit(measuredUnit).ToString(measRes, CurCulture);
        }

        /// <summary>
        /// Reads the reverse run's reading for target t into NegValue, mirroring GetFwdValue.
        /// </summary>
        private void GetReverseValue(int measRes, IUnit measuredUnit, int t, BidirectionalValuePair val,
            ITestRun reverseRun)
        {
            ChannelReading ch = reverseRun.ChannelMeasurements[ChannelName][t];
            val.NegValue = ch.Value.ValueOf.ToUnit(measuredUnit).ToString(measRes, CurCulture);
        }

        /// <summary>
        /// Returns an empty string when the channel has no trend. Otherwise it returns the trend
        /// rounded to the configured slope precision, followed by the slope unit symbol.
        /// </summary>
        private string GettingSlope()
        {
            string slope = "";
            if (Test.Channels[ChannelName].Trend.HasValue)
            {
                // Math.Round uses banker's rounding, so with precision 2 a trend of 0.125 becomes
                // 0.12. The rounded number is turned into text by string concatenation with the
                // thread's current culture, not CurCulture.
                slope = Math.Round(Test.Channels[ChannelName].Trend.Value.ToUnit(m_slopeUnit).Quantity, m_slopePrecision) +
                        " " + m_slopeUnit.Symbol;
            }

            return slope;
        }

        /// <summary>
        /// Each pair starts as "..." in both directions, so a statistic that is never filled shows
        /// a placeholder instead of an empty cell.
        /// </summary>
        private void InitialisingTheMeanVarables()
        {
            m_meanVal = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};
            m_stdVal = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};
            m_std2Val = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};
            m_std4Val = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};
            m_meanPlus2s = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};
            m_meanMinus2s = new BidirectionalValuePair {NegValue = "...", PosValue = "..."};
        }

        private StatisticsPrintModel InitializingPrintModel(IUnit targUnit, IUnit measuredUnit, IMachineInfo machine, string slope, string axisName)
        {
            // CommentExistence is true whenever the notes are non-null, including an empty string.
            // The notes come from TestNotesValue, which PrintDocument sets just before calling
            // this.
            var print_item = new StatisticsPrintModel
            {
                AnalysisName = AnalysisService.Name + "-" + AnalysisService.Version + " " + AnalysisService.Year,
                TestNotes = TestNotesValue,
                CommentExistence = TestNotesValue != null,
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDateValue = Test.Date,
                AxisName = axisName,
                CharacteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName),
                AnalysisUnit = measuredUnit.Symbol,
                AnalysisUnitName = measuredUnit.Name,
                TargetUnit = targUnit.Symbol,
                SlopeRemoved = slope,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                Title = Test.Method.Title,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                StandardDeviationFactor = m_standardDeviationFactor.ToString(CultureInfo.InvariantCulture)
            };
            return print_item;
        }

        /// <summary>
        /// New collections per section. Without this, AddResultSetForTargets would keep appending
        /// to the previous section's rows.
        /// </summary>
        private void InitialsingTheVariables()
        {
            m_meanVals = new RunValuesCollection();
            m_stdVals = new RunValuesCollection();
            m_stdX2Vals = new RunValuesCollection();
            m_stdX4Vals = new RunValuesCollection();
            m_meanPlus2sVals = new RunValuesCollection();
            m_meanMinus2sVals =new  RunValuesCollection();
        }

        /// <summary>
        /// Only reacts when a test is loaded and the settings key contains "Units" or "Locale" as a
        /// substring. The key is matched case-sensitively, so any key including either word
        /// anywhere triggers a rebuild.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            if (Test != null)
            {
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    // The culture is updated before both rebuilds so that the ISO results and the
                    // table are reformatted with the new locale.
                    CurCulture = SettingsManager.Instance.GetCurrentCulture();
                    PopulateIsoResults();
                    PopulateStatsTables();
                }
            }
        }

        /// <summary>
        /// Builds the row-label column and then the data columns, and replaces StatsDataTable as a
        /// whole. Because change notification is raised only after that, the view never sees a
        /// half-built table. The label column has NumberOfRuns + 11 rows; for example, 5 runs give
        /// 16.
        /// </summary>
        private void PopulateStatsTables()
        {
            // This throws before any column is built, so neither a constructor call nor a settings
            // change can produce a table for a test without runs.
            if (Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(StringService.GetString("TestWithNoData"));
            }

            var tableCols = new List<StatisticsColumn>();
            //Create stats data columns

            var dataitems = new List<string>();
            dataitems.Add(StringService.GetSettingsCultureString("Position") + " (" + TargetUnit.Symbol + ")");
            dataitems.Add(StringService.GetSettingsCultureString("LblDirection"));
            // One reading row per run, labelled "Xij | j=1" onward. The data columns supply one
            // value per run of their direction in the same place.
            for (int i = 0; i < Test.Method.TargetInfo.NumberOfRuns; i++)
            {
                dataitems.Add("Xij | j=" + (i + 1));
            }
            dataitems.Add(StringService.GetSettingsCultureString("MeanDeviations"));
            dataitems.Add(StringService.GetSettingsCultureString("LblStandard") + " " + StringService.GetSettingsCultureString("LblDeviations") + " Si");
            // These labels follow the factor. With the default of 3 they read "3 x Si", "6 x Si",
            // "Mean - 3Si" and "Mean + 3Si".
            dataitems.Add(string.Format("{0} x Si", m_standardDeviationFactor.ToString(CultureInfo.InvariantCulture)));
            dataitems.Add(string.Format("{0} x Si", (2 * m_standardDeviationFactor).ToString(CultureInfo.InvariantCulture)));
            dataitems.Add(StringService.GetSettingsCultureString("LblMean") + " - " + m_standardDeviationFactor.ToString(CultureInfo.InvariantCulture) + "Si");
            dataitems.Add(StringService.GetSettingsCultureString("LblMean") + " + " + m_standardDeviationFactor.ToString(CultureInfo.InvariantCulture) + "Si");

            // The last three labels are always present. Forward columns fill them with dashes, and
            // reverse columns of bidirectional tests fill them with values.
            dataitems.Add(StringService.GetSettingsCultureString("LblReversal") + " Bi");
            dataitems.Add("3Sj+ + 3Sj- + |Bj|");
            if (Test.Method.TargetInfo.IsBidirectional)
            {
                dataitems.Add(StringService.GetSettingsCultureString("BidirectionalRepeatability") + " Ri");
            }
            else
            {
                dataitems.Add(StringService.GetSettingsCultureString("UnidirectionalRepeatability") + " Ri");
            }

            var statisticsColumn = new StatisticsColumn(StringService.GetSettingsCultureString("LblTargetNumber") + " (i)", dataitems);
            tableCols.Add(statisticsColumn);

            // The data columns follow the label column directly, so their row order must match the
            // labels added above.
            tableCols.AddRange(GetAnalysisValueColumns());

            StatsDataTable = new StatisticsTableViewModel(StringService.GetSettingsCultureString("StatisticsTableTitle") + " (" + ChannelUnit.Name + ")", tableCols);

            OnPropertyChanged(() => StatsDataTable);
        }

        /// <summary>
        /// Writes the XML data and HTML output into the system temp folder, then hands the model
        /// either to the PDF viewer or to the printer. OutputFileName, when set, replaces only the
        /// HTML path.
        /// </summary>
        private void Print(bool previewOnly = false)
        {
            string dataPathForPrintingResults = Path.GetTempPath() + "ISO230_2_StatsPrint.xml";
            string styleSheetName = "ISO230_2_88_Statistics.xsl";
            string outputPath = Path.GetTempPath() + "ISO230_2_StatsPrint.html";

            if (!string.IsNullOrEmpty(OutputFileName)) outputPath = OutputFileName;

            var printer = new PrintDocument<StatisticsPrintModel>(styleSheetName, dataPathForPrintingResults,
                outputPath);

            var printItem = PrintDocument();
            printer.Header = new PrintDocumentHeader
            {
                Title = AnalysisService.Name + " " + AnalysisService.Year + " " +
                        StringService.GetSettingsCultureString("StatisticsTableTitle") + ":" +
                        SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName),
                Author = StringService.GetSettingsCultureString("LblOperator") + ": " + Test.Result.Operator,
                Information = Test.Name + "   " + Test.Method.Title,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Test.Channels[ChannelName].DisplayName)
            };
            if (previewOnly)
            {
                printer.ViewPdf(printItem);
            }
            else
            {
                printer.Print(printItem);
            }
        }

        private StatisticsPrintModel PrintDocument()
        {
            int targRes;
            int measRes;

            //
            // First, get the best resolution for this measurement value / target position data
            //
            IUnit targUnit = SettingsManager.Instance.GetLocalTargetUnit(Test, out targRes);
            // Each call returns a unit and, through its out parameter, the resolution to format
            // with. These print units can differ from the TargetUnit and ChannelUnit used by the
            // on-screen table.
            IUnit measuredUnit = SettingsManager.Instance.GetMeasurementUnit(Channel, out measRes);

            // This check comes after the unit lookups but before any model building. A test
            // without runs throws here with a different message key than the one
            // PopulateStatsTables uses.
            if (Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(StringService.GetString("NullTestDocumentMessage"));
            }

            IMachineInfo machine = Test.AxesUnderTest.Machine;
            string slope = GettingSlope();
            string axisName = Test.AxesUnderTest.Name;
            // The notes must be loaded before InitializingPrintModel, which reads TestNotesValue
            // for TestNotes and CommentExistence.
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(Test);
            // The model is created first, and then equipment, parameters, features and result sets
            // are appended to it. AddingResultSet needs the resolutions obtained above to format
            // every reading.
            StatisticsPrintModel printModel = InitializingPrintModel(targUnit, measuredUnit, machine, slope, axisName);
            AddingTestEquipmentDetails(printModel);
            AddingTestParameters(printModel);
            AddingAnalysisFeatures(printModel);
            AddingResultSet(targRes, measRes, targUnit, measuredUnit, printModel);
            return printModel;
        }

        /// <summary>
        /// Bound to PrintCommand; sends the report to the printer without a preview.
        /// </summary>
        private void PrintHandler()
        {
            Print();
        }

        /// <summary>
        /// Bound to ViewPdfCommand; builds the same report but only opens it through ViewPdf.
        /// </summary>
        private void PrintPreviewHandler()
        {
            Print(true);
        }
    }
}
