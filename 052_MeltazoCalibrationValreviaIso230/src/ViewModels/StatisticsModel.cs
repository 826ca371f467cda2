/*
 * Builds the statistics view for one channel of a test in two forms: a table of string columns for
 * a list view, and a print model that an XSL stylesheet turns into HTML to print, preview as PDF
 * or write into a chosen folder. The constructor reads slope settings, wires the print and preview
 * commands, subscribes to settings changes and fills StatsDataTable at once, so a test with zero
 * runs makes construction throw. Both forms walk the targets and read per-target statistics by
 * name from AnalysisService.Series, formatting each value in the channel unit and the current
 * culture. PrintDocument builds the print model, splitting targets into sections of seven and
 * reusing six value-pair fields as per-target scratch. Dispose drops the commands and the settings
 * subscription.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq.Expressions;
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
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    /// <summary>
    /// Exposes statistics data tables onto a list view
    /// </summary>
    public class StatisticsModel : ViewModelBase, IDisposable, IViewModel, IPrintableView
    {
        #region Private Fields

        /// <summary>
        /// Multiplier k in the "k x Si", "Mean - kSi" and "Mean + kSi" headings and in the print
        /// model's StandardDeviationFactor, always written with the invariant culture. The "4 x Si"
        /// heading uses its own literal instead.
        /// </summary>
        private const int StandardDeviationFactor = 2;
        private IEventAggregator m_eventAggregator;
        private Uri m_filePath;
        /// <summary>
        /// These six fields are per-target scratch for CreateResultSetForCurrentSection.
        /// InitialisingVariables replaces them with fresh "..." pairs before each target and
        /// AddResultSetForFwdRun/AddResultSetForRevRun fill them, so no two targets share a pair
        /// object.
        /// </summary>
        private BidirectionalValuePair m_meanMinus2s;
        private BidirectionalValuePair m_meanPlus2s;
        private BidirectionalValuePair m_meanVal;
        /// <summary>
        /// Slope precision and unit are read once in the constructor and used only by GettingSlope.
        /// </summary>
        private int m_slopePrecision;
        private IUnit m_slopeUnit;
        private BidirectionalValuePair m_std2Val;
        private BidirectionalValuePair m_std4Val;
        private BidirectionalValuePair m_stdVal;
        private IStringService m_stringService;
        /// <summary>
        /// Token from the SettingsChangedEvent subscription, which Dispose(bool) needs in order to
        /// unsubscribe.
        /// </summary>
        private SubscriptionToken m_subToken;
        /// <summary>
        /// Backing field for TestNotesValue. PrintDocument overwrites it with the test comments
        /// before each print model is built.
        /// </summary>
        private string m_testNotesValue;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// The suppression is needed because PopulateStatsTables, called at the end of the
        /// constructor, calls the virtual InitialiseStatisticsHeadings, so an override runs before
        /// any derived constructor body.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public StatisticsModel(ITestDocument test, string channel, IAnalysisService analysis, IEventAggregator eventAggregator, IStringService stringService)
            : base(test, channel, analysis, stringService)
        {
            // The base constructor receives stringService first, so these guards run only after
            // the base has used it.
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(stringService, "StringService");

            m_eventAggregator = eventAggregator;
            m_stringService = stringService;

            // Only the slope line of the print output uses these values.
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();

            // Stylesheet for the command-driven Print path. Derived classes may replace it through
            // the protected setter.
            XsltFile = "ISO230_2_Statistics.xsl";

            // Initialise commands on this page
            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);

            // The subscription comes before the table is built, so later unit or locale changes
            // rebuild StatsDataTable through OnSettingsChanged.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            // Throws ArgumentException when the test method has zero runs.
            PopulateStatsTables();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets/Sets the data file path
        /// </summary>
        public Uri FilePath
        {
            get
            {
                return m_filePath;
            }

            set
            {
                m_filePath = value;
                OnPropertyChanged("FilePath");
            }
        }

        /// <summary>
        /// When set to a non-empty value, both Print overloads write the HTML here instead of to
        /// the generated file name.
        /// </summary>
        public string OutputFileName
        {
            get;
            set;
        }

        /// <summary>
        /// Print Command used for when user clicks print button
        /// </summary>
        public ICommand PrintCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the statistics data
        /// </summary>
        public StatisticsTableViewModel StatsDataTable
        {
            get;
            private set;
        }

        /// <summary>
        /// The setter raises no change notification, and PrintDocument replaces the value with the
        /// test comments each time it runs.
        /// </summary>
        public string TestNotesValue
        {
            get
            {
                return m_testNotesValue;
            }

            set
            {
                m_testNotesValue = value;
            }
        }

        public string ViewName
        {
            get
            {
                return StringService.GetString("StatisticsTableTitle");
            }
        }

        public ICommand ViewPdfCommand
        {
            get;
            private set;
        }

        /// <summary>
        /// Fixed rank used to order this view among other printable views.
        /// </summary>
        public int ViewRank
        {
            get
            {
                return 3;
            }
        }

        public string XsltFile
        {
            get;
            protected set;
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Standard dispose pattern: managed cleanup runs only through this call, and finalization
        /// is then suppressed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Print the document in Landscape mode
        /// </summary>
        public void Print(string path)
        {
            // Files are named under the caller's folder, joined with a backslash. This overload
            // uses its own literal stylesheet name instead of XsltFile.
            string xmlFileName = path + "\\ISO230_2_StatsPrint.xml";
            string xslFileName = "ISO230_2_Statistics.xsl";
            string htmlFileName = path + "\\ISO230_2_StatsPrint.html";

            if (!String.IsNullOrEmpty(OutputFileName))
            {
                htmlFileName = OutputFileName;
            }

            PrintDocument<StatisticsPrintModel> printDoc = new PrintDocument<StatisticsPrintModel>(xslFileName, xmlFileName, htmlFileName);
            // Runs the whole print-model build, including the zero-run check and the
            // ModifyPrintModel hook.
            StatisticsPrintModel printModel = PrintDocument();

            printDoc.Header.Author = StringService.GetSettingsCultureString("LblOperator") + ": " + Test.Result.Operator;
            printDoc.Header.Title = AnalysisService.Name + " " + AnalysisService.Year + " " + StringService.GetSettingsCultureString("StatisticsTableTitle") + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName);
            printDoc.Header.Information = Test.Name + "   " + Test.Method.Title;
            printDoc.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            // Here the raw channel display name goes into the header, while the title passes its
            // display name through DecodeChannelNamesToIsoStandard.
            printDoc.Header.ChannelName = Test.Channels[ChannelName].DisplayName;

            // Print portrait - errors in IE as of Win8
            printDoc.CreateHtml(printModel, PrintLayout.Portrait);

            // Create the empty, dummy file that signals the print layout
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        #endregion

        #region Methods

        /// <summary>
        /// Clears the command properties and unsubscribes with the stored token. It does nothing
        /// when disposing is false.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;

                // Unsubscribe
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Builds the first column's row labels. Their order must match the rows
        /// AddRunStatsToDataColumn, the deviation helpers and AddReversalStatistics produce for
        /// each target. With 5 runs there are 2 + 5 + 6 + 3 = 16 labels.
        /// </summary>
        protected virtual List<string> InitialiseStatisticsHeadings()
        {
            var statsDataHeadings = new List<string>();

            // Position row, labelled with the target unit symbol, then the direction-symbol row.
            statsDataHeadings.Add(StringService.GetSettingsCultureString("Position") + " (" + TargetUnit.Symbol + ")");
            statsDataHeadings.Add(StringService.GetSettingsCultureString("LblDirection"));

            // Insert a column for each run, with headings
            for (int run = 0; run < Test.Method.TargetInfo.NumberOfRuns; run++)
            {
                // Run labels are 1-based, so three runs give "Xij | j=1", "Xij | j=2" and "Xij |
                // j=3".
                statsDataHeadings.Add("Xij | j=" + (run + 1));
            }

            // Insert rows for Deviations outputs
            statsDataHeadings.Add(StringService.GetSettingsCultureString("MeanDeviations"));
            // The six deviation labels follow in the same order as AddDeviationForFwdDir and
            // AddDeviationForRevDir add values: mean, Si, 2Si, 4Si, mean-2Si, mean+2Si.
            statsDataHeadings.Add(StringService.GetSettingsCultureString("LblStandard") + " " + StringService.GetSettingsCultureString("LblUncertainty") + " Si");
            statsDataHeadings.Add(StandardDeviationFactor.ToString(System.Globalization.CultureInfo.InvariantCulture) + " x Si");
            statsDataHeadings.Add(4.ToString(System.Globalization.CultureInfo.InvariantCulture) + " x Si");
            statsDataHeadings.Add(StringService.GetSettingsCultureString("LblMean") + " - " + StandardDeviationFactor.ToString(System.Globalization.CultureInfo.InvariantCulture) + "Si");
            statsDataHeadings.Add(StringService.GetSettingsCultureString("LblMean") + " + " + StandardDeviationFactor.ToString(System.Globalization.CultureInfo.InvariantCulture) + "Si");

            // Insert rows for Reversals
            statsDataHeadings.Add(StringService.GetSettingsCultureString("LblReversal") + " Bi");
            // The last three labels line up with the three values AddReversalStatistics adds, or
            // with the three "-" padding entries in the forward column.
            statsDataHeadings.Add(StringService.GetSettingsCultureString("BidirectionalRepeatability") + " Ri");
            statsDataHeadings.Add(StringService.GetSettingsCultureString("MeanDeviations") + " (" + StringService.GetSettingsCultureString("RunTypeBidirectional") + ")");

            return statsDataHeadings;
        }

        /// <summary>
        /// Serializes printModel to XML and transforms it with the stylesheet into the HTML file.
        /// No method shown here calls it; derived classes can override it.
        /// </summary>
        protected virtual void SerializePrintModel(string xmlFileName, string xsltFile, string htmlFileName, StatisticsPrintModel printModel)
        {
            PdfPrintService.TransformXsl(xmlFileName, xsltFile, htmlFileName, typeof(StatisticsPrintModel), printModel);
        }

        private void AddDeviationForFwdDir(int targetNumber, List<string> deviationsList)
        {
            // Values are converted to the channel unit and formatted to MeasurementResolution. A
            // null string becomes "" so every row keeps its position in the column.
            deviationsList.Add(AnalysisService.Series["Fw Mean Deviations"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Forward Repeatability"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Forward Repeatability X2"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Forward Repeatability X4"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Minus 2StdFw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Plus 2StdFw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
        }

        private void AddDeviationForRevDir(int targetNumber, List<string> deviationsList)
        {
            // Same six rows as the forward helper, drawn from the reverse-direction series, so
            // forward and reverse columns have the same length.
            deviationsList.Add(AnalysisService.Series["Bw Mean Deviations"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Reverse Repeatability"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Reverse Repeatability X2"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Reverse Repeatability X4"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Minus 2StdBw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            deviationsList.Add(AnalysisService.Series["Mean Plus 2StdBw"][targetNumber].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
        }

        /// <summary>
        /// Only Forward and Reverse add rows. Any other direction adds nothing and leaves the
        /// column six rows short.
        /// </summary>
        private void AddDeviationValuesToList(int targetNumber, ApproachDirectionKind rundirection, List<string> deviationsList)
        {
            if (rundirection == ApproachDirectionKind.Forward)
            {
                AddDeviationForFwdDir(targetNumber, deviationsList);
            }
            else if (rundirection == ApproachDirectionKind.Reverse)
            {
                AddDeviationForRevDir(targetNumber, deviationsList);
            }
        }

        /// <summary>
        /// The first three FeatureList entries go into AnalysisFeatures in full, so FeatureList
        /// must hold at least three. An entry that is not a FeatureViewModel is added as null.
        /// </summary>
        private void AddingAnalysisFeatures(StatisticsPrintModel printModel)
        {
            printModel.AnalysisFeatures = new List<FeatureViewModel>();
            for (int i = 0; i < 3; i++)
            {
                object repeatability = FeatureList[i];
                printModel.AnalysisFeatures.Add(repeatability as FeatureViewModel);
            }

            // For bidirectional tests each later feature is reduced to its name and bidirectional
            // value. Unidirectional tests leave AnalysisFeaturesSingular unset.
            if (Test.Method.TargetInfo.IsBidirectional)
            {
                printModel.AnalysisFeaturesSingular = new List<FormattedReading>();
                for (int i = 3; i < FeatureList.Count; i++)
                {
                    FeatureViewModel analysisFeature = FeatureList[i] as FeatureViewModel;
                    printModel.AnalysisFeaturesSingular.Add(new FormattedReading() { Name = analysisFeature.Name, FormattedValue = analysisFeature.BidirectionalValue });
                }
            }
        }

        /// <summary>
        /// Adds one entry per target to each per-target list of the section. Unidirectional tests
        /// get "-" in all four lists.
        /// </summary>
        private void AddingMeanDeviation(Results7Set resultSet, int t)
        {
            if (Test.Method.TargetInfo.IsBidirectional)
            {
                resultSet.Reversal.Add(AnalysisService.Series["Reversals"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture));
                // The interval series 2Sj+ + 2Sj- + |Bj| is read only when there are at least two
                // runs. With one run, "-" keeps the list aligned with the targets.
                if (Test.Method.TargetInfo.NumberOfRuns > 1)
                {
                    resultSet.IntermediateValue.Add(AnalysisService.Series["2Sj+ + 2Sj- + |Bj|"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture));
                }
                else
                {
                    resultSet.IntermediateValue.Add("-");
                }

                resultSet.MeanDeviationBoth.Add(AnalysisService.Series["Repeatability"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture));
            }
            else
            {
                resultSet.Reversal.Add("-");
                resultSet.IntermediateValue.Add("-");
                resultSet.MeanDeviationBoth.Add("-");
                resultSet.RepeatabilityBoth.Add("-");
            }
        }

        /// <summary>
        /// Builds one RunValuesCollection per run, with a forward/reverse pair for each target in
        /// [start_targ, end_targ).
        /// </summary>
        private void AddingMeasurementToResultSet(Results7Set resultSet, int start_targ, int end_targ)
        {
            int reverserRunCount = 0;
            // reverserRunCount is the index in Test.Result.Runs where this run's data starts.
            // Bidirectional tests store each run as two adjacent entries, so three runs start at
            // indices 0, 2 and 4, and CalculatingTargetValues reads the partner at 1, 3 and 5.
            for (int run = 0; run < Test.Method.TargetInfo.NumberOfRuns; run++)
            {
                RunValuesCollection runValuesCollection = new RunValuesCollection();
                // Run index in the print model is 1-based.
                runValuesCollection.Index = run + 1;
                for (int t = start_targ; t < end_targ; t++)
                {
                    BidirectionalValuePair resultCombinedValues = CalculatingTargetValues(reverserRunCount, t);
                    runValuesCollection.Values.Add(resultCombinedValues);
                }

                resultSet.Measurements.Add(runValuesCollection);
                if (Test.Method.TargetInfo.IsBidirectional == true)
                {
                    reverserRunCount += 2;
                }
                else
                {
                    reverserRunCount += 1;
                }
            }
        }

        /// <summary>
        /// Rounds the section count up so a partial last section is still printed. For 16 targets:
        /// 16 / 7 = 2 with remainder 2, giving 3 sections that cover targets 0-6, 7-13 and 14-15.
        /// </summary>
        private void AddingResultSet(StatisticsPrintModel printModel)
        {
            const int numSections = 7;
            int totalNumSections = Test.Method.TargetInfo.NumberOfTargets / numSections;
            if (Test.Method.TargetInfo.NumberOfTargets % numSections > 0)
            {
                totalNumSections++;
            }

            CreateResultSetForCurrentSection(printModel, numSections, totalNumSections);
        }

        private void AddingTestEquipmentDetails(StatisticsPrintModel printModel)
        {
            // One print item per piece of equipment in the test result, in result order. The model
            // name passes through TryGetLocalisedString.
            foreach (var testEquip in Test.Result.Equipment)
            {
                // Add this item to the print model
                var testEquipmentPrintItem = new TestEquipmentPrintItem();

                testEquipmentPrintItem.SerialNumber = testEquip.DeviceInfo.SerialNumber;

                testEquipmentPrintItem.Model = m_stringService.TryGetLocalisedString(testEquip.DeviceInfo.Model);

                // Add calibration info about this test equip too
                if (testEquip.HasCalibrationDetails)
                {
                    // Without calibration details, CalibrationDateValue keeps its default.
                    testEquipmentPrintItem.CalibrationDateValue = testEquip.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(testEquipmentPrintItem);
            }
        }

        private void AddingTestParameters(StatisticsPrintModel printModel)
        {
            // Marker appended to RunInfo. It stays "unidir" unless TargetInfo reports a
            // bidirectional test.
            string bidir = "unidir";
            if (Test.Method.TargetInfo != null)
            {
                if (Test.Method.TargetInfo.IsBidirectional)
                {
                    bidir = "bidir";
                }

                printModel.NumberOfRuns = Test.Method.TargetInfo.NumberOfRuns;
                // For example, 5 bidirectional runs give "5 <RunSequenceKind> bidir", and 21
                // targets give "21 <TargetSequenceKind>".
                printModel.RunInfo = Test.Method.TargetInfo.NumberOfRuns + " " + Test.Method.TargetInfo.RunSequenceKind + " " + bidir;
                printModel.TargetInfo = Test.Method.TargetInfo.NumberOfTargets + " " + Test.Method.TargetInfo.TargetSequenceKind;
            }

            string appPath = AssemblyInformationProvider.GetApplicationPath();
            // The logo path is built from the application folder, separate from the CompanyLogo
            // setting copied in InitializingPrintModel.
            printModel.LogoPath = appPath + "\\logo.gif";
        }

        /// <summary>
        /// Writes the forward statistics for target t into the PosValue side of the scratch pairs.
        /// The NegValue side keeps whatever it held before.
        /// </summary>
        private void AddResultSetForFwdRun(int t)
        {
            m_meanVal.PosValue = AnalysisService.Series["Fw Mean Deviations"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_stdVal.PosValue = AnalysisService.Series["Forward Repeatability"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_std2Val.PosValue = AnalysisService.Series["Forward Repeatability X2"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_std4Val.PosValue = AnalysisService.Series["Forward Repeatability X4"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_meanPlus2s.PosValue = AnalysisService.Series["Mean Plus 2StdFw"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_meanMinus2s.PosValue = AnalysisService.Series["Mean Minus 2StdFw"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
        }

        /// <summary>
        /// Mirror of AddResultSetForFwdRun for the reverse direction, filling only NegValue.
        /// </summary>
        private void AddResultSetForRevRun(int t)
        {
            m_meanVal.NegValue = AnalysisService.Series["Bw Mean Deviations"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_stdVal.NegValue = AnalysisService.Series["Reverse Repeatability"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_std2Val.NegValue = AnalysisService.Series["Reverse Repeatability X2"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_std4Val.NegValue = AnalysisService.Series["Reverse Repeatability X4"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_meanPlus2s.NegValue = AnalysisService.Series["Mean Plus 2StdBw"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
            m_meanMinus2s.NegValue = AnalysisService.Series["Mean Minus 2StdBw"][t].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
        }

        /// <summary>
        /// Appends the three rows that sit under the reversal headings: Bi, the interval value (or
        /// "-" with a single run) and the bidirectional repeatability.
        /// </summary>
        private void AddReversalStatistics(int targetPosition, List<string> bwd_Statistics)
        {
            bwd_Statistics.Add(AnalysisService.Series["Reversals"][targetPosition].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");

            // Add a column for the reversal intervals.  This is only possible when more than 1 value is in the dataset
            if (Test.Method.TargetInfo.NumberOfRuns > 1)
            {
                bwd_Statistics.Add(AnalysisService.Series["2Sj+ + 2Sj- + |Bj|"][targetPosition].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            }
            else
            {
                bwd_Statistics.Add("-");
            }

            bwd_Statistics.Add(AnalysisService.Series["Repeatability"][targetPosition].ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
        }

        /// <summary>
        /// Builds one table column for one target and direction. The rows are the target position
        /// in the target unit, the direction symbol, one reading per run returned by GetRuns for
        /// that direction, and the six deviation rows.
        /// </summary>
        private List<string> AddRunStatsToDataColumn(ApproachDirectionKind rundirection, int targetPosition, string directionsymbol)
        {
            List<string> stats = new List<string>();
            var targetDistance = Test.Method.TargetInfo.Targets[targetPosition];

            // Format values
            stats.Add(targetDistance.ToUnit(TargetUnit).ToString(TargetResolution, CurCulture) ?? "");
            stats.Add(directionsymbol);

            foreach (var run in Test.Result.GetRuns(rundirection))
            {
                // Reads the measurement at targetPosition for this view's channel. Each run must
                // hold at least NumberOfTargets readings for the channel.
                var reading = run.ChannelMeasurements[ChannelName][targetPosition];
                stats.Add(reading.Value.ValueOf.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture) ?? "");
            }

            AddDeviationValuesToList(targetPosition, rundirection, stats);

            return stats;
        }

        private void AddTargets(Results7Set resultSet, int t)
        {
            var targetDistance = Test.Method.TargetInfo.Targets[t];
            // Target numbers are 1-based, and the position is formatted in the target unit and
            // resolution.
            var targetItem = new FormattedTarget { Number = t + 1, Position = targetDistance.ToUnit(TargetUnit).ToString(TargetResolution, CurCulture) };
            resultSet.Targets.Add(targetItem);
        }

        /// <summary>
        /// Returns the forward and reverse readings for target t in one stored run. Any side with
        /// no measurement keeps "..." as its text.
        /// </summary>
        private BidirectionalValuePair CalculatingTargetValues(int reverserRunCount, int t)
        {
            BidirectionalValuePair resultCombinedValues = new BidirectionalValuePair();
            resultCombinedValues.NegValue = "...";
            resultCombinedValues.PosValue = "...";

            // The direction of the first stored run decides the order within every pair: if it is
            // Reverse, the entry at reverserRunCount is reverse and the next one is forward.
            // Otherwise the order is swapped.
            if (Test.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Reverse)
            {
                var reverseMeasurement = Test.Result.Runs[reverserRunCount].ChannelMeasurements[ChannelName][t];
                resultCombinedValues.NegValue = reverseMeasurement.Value.ValueOf.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                if (Test.Method.TargetInfo.IsBidirectional == true)
                {
                    var forwardMeasurement = Test.Result.Runs[reverserRunCount + 1].ChannelMeasurements[ChannelName][t];
                    resultCombinedValues.PosValue = forwardMeasurement.Value.ValueOf.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                }
            }
            else
            {
                var forwardMeasurement = Test.Result.Runs[reverserRunCount].ChannelMeasurements[ChannelName][t];
                resultCombinedValues.PosValue = forwardMeasurement.Value.ValueOf.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                if (Test.Method.TargetInfo.IsBidirectional == true)
                {
                    var reverseMeasurement = Test.Result.Runs[reverserRunCount + 1].ChannelMeasurements[ChannelName][t];
                    resultCombinedValues.NegValue = reverseMeasurement.Value.ValueOf.ToUnit(ChannelUnit).ToString(MeasurementResolution, CurCulture);
                }
            }

            return resultCombinedValues;
        }

        /// <summary>
        /// Fills one Results7Set per section of up to numSections targets. The do/while always
        /// produces at least one set, so zero targets still gives one empty section.
        /// </summary>
        private void CreateResultSetForCurrentSection(StatisticsPrintModel printModel, int numSections, int totalNumSections)
        {
            int section = 0;
            do
            {
                Results7Set resultSet = new Results7Set();

                int start_targ = section * numSections;
                int end_targ = start_targ + numSections;
                // The last section is clamped: with 16 targets the third pass covers 14 to 16
                // instead of 14 to 21.
                if (end_targ > Test.Method.TargetInfo.NumberOfTargets)
                {
                    end_targ = Test.Method.TargetInfo.NumberOfTargets;
                }

                RunValuesCollection mean = new RunValuesCollection();
                RunValuesCollection std = new RunValuesCollection();
                RunValuesCollection stdx2 = new RunValuesCollection();
                RunValuesCollection stdx4 = new RunValuesCollection();
                RunValuesCollection mpStdx2 = new RunValuesCollection();
                RunValuesCollection mmStdx2 = new RunValuesCollection();
                for (int t = start_targ; t < end_targ; t++)
                {
                    AddTargets(resultSet, t);
                    // Fresh pair objects are needed here, because the collections below store
                    // references. Reusing the pairs would make every target show the last target's
                    // values.
                    InitialisingVariables();

                    // Do this for a unidirectional
                    if (ForwardRunCount > 0)
                    {
                        AddResultSetForFwdRun(t);
                    }

                    // Do this for the reverse 
                    if (ReverseRunCount > 0)
                    {
                        AddResultSetForRevRun(t);
                    }

                    mean.Values.Add(m_meanVal);
                    std.Values.Add(m_stdVal);
                    stdx2.Values.Add(m_std2Val);
                    stdx4.Values.Add(m_std4Val);
                    mpStdx2.Values.Add(m_meanPlus2s);
                    mmStdx2.Values.Add(m_meanMinus2s);

                    AddingMeanDeviation(resultSet, t);
                }

                resultSet.MeanDeviations.Add(mean);
                resultSet.StdDeviations.Add(std);
                resultSet.StdDeviations_X2.Add(stdx2);
                resultSet.StdDeviations_X4.Add(stdx4);
                resultSet.MeanPlusStdX2.Add(mpStdx2);
                resultSet.MeanMinusStdX2.Add(mmStdx2);

                // Raw per-run readings are added after the statistics rows for the same target
                // range.
                AddingMeasurementToResultSet(resultSet, start_targ, end_targ);

                printModel.ResultSet.Add(resultSet);
                section++;
            }
            while (section < totalNumSections);
        }

        /// <summary>
        /// Produces two candidate columns per target. The reverse column is added before the
        /// forward one, and either is dropped when its direction has no runs.
        /// </summary>
        private IList<StatisticsColumn> GetAnalysisValueColumns()
        {
            var statsDataColumns = new List<StatisticsColumn>();

            string directionsymbol_fwd = "+";
            string directionsymbol_bwd = "-";
            bool statsAreBidirectional = Test.Method.TargetInfo.IsBidirectional;
            for (int targetPosition = 0; targetPosition < NumberOfTargets; targetPosition++)
            {
                var fwd_Statistics = new List<string>();
                var bwd_Statistics = new List<string>();

                fwd_Statistics = AddRunStatsToDataColumn(ApproachDirectionKind.Forward, targetPosition, directionsymbol_fwd);
                bwd_Statistics = AddRunStatsToDataColumn(ApproachDirectionKind.Reverse, targetPosition, directionsymbol_bwd);

                // Pads the forward column with three "-" to stand under the three reversal
                // headings, because reversal values appear only in the reverse column.
                fwd_Statistics.Add("-");
                fwd_Statistics.Add("-");
                fwd_Statistics.Add("-");

                // Unidirectional tests add no reversal rows, so the reverse column stays three
                // rows shorter than the headings.
                if (statsAreBidirectional)
                {
                    AddReversalStatistics(targetPosition, bwd_Statistics);
                }

                // Column titles combine the 1-based target number with the direction symbol, for
                // example "3 (+)" and "3 (-)".
                var column = new StatisticsColumn((targetPosition + 1) + " (" + directionsymbol_fwd + ")", fwd_Statistics);
                var column2 = new StatisticsColumn((targetPosition + 1) + " (" + directionsymbol_bwd + ")", bwd_Statistics);

                if (ReverseRunCount > 0)
                {
                    statsDataColumns.Add(column2);
                }

                if (ForwardRunCount > 0)
                {
                    statsDataColumns.Add(column);
                }
            }

            return statsDataColumns;
        }

        private string GettingSlope()
        {
            // Returns "" when the channel has no trend value, which leaves the slope line blank in
            // the print model.
            string slope = "";
            if (Test.Channels[ChannelName].Trend.HasValue == true)
            {
                // The value is rounded to m_slopePrecision decimals, so 0.012345 with precision 3
                // becomes 0.012, followed by the slope unit symbol.
                slope = Math.Round(Test.Channels[ChannelName].Trend.Value.ToUnit(m_slopeUnit).Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            return slope;
        }

        /// <summary>
        /// Resets all six scratch pairs to new objects with "..." on both sides. Each target of a
        /// printed section needs its own set.
        /// </summary>
        private void InitialisingVariables()
        {
            m_meanVal = new BidirectionalValuePair { NegValue = "...", PosValue = "..." };
            m_stdVal = new BidirectionalValuePair { NegValue = "...", PosValue = "..." };
            m_std2Val = new BidirectionalValuePair { NegValue = "...", PosValue = "..." };
            m_std4Val = new BidirectionalValuePair { NegValue = "...", PosValue = "..." };
            m_meanPlus2s = new BidirectionalValuePair { NegValue = "...", PosValue = "..." };
            m_meanMinus2s = new BidirectionalValuePair { NegValue = "...", PosValue = "..." };
        }

        private StatisticsPrintModel InitializingPrintModel(IMachineInfo machine, string slope, string axisName)
        {
            var printModel = new StatisticsPrintModel
                                 {
                                     AnalysisName = AnalysisService.Name + "-" + AnalysisService.Version + " " + AnalysisService.Year,
                                     TestNotes = TestNotesValue,
                                     CommentExistence = (TestNotesValue != null) ? true : false,
                                     MachineName = machine.Name,
                                     SerialNumber = machine.SerialNumber,
                                     TestDateValue = Test.Date,
                                     AxisName = axisName,
                                     CharacteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName),
                                     AnalysisUnit = ChannelUnit.Symbol,
                                     AnalysisUnitName = ChannelUnit.Name,
                                     TargetUnit = TargetUnit.Symbol,
                                     SlopeRemoved = slope,
                                     CompanyLogo = SettingsManager.Instance.LogoPath,
                                     Title = Test.Method.Title,
                                     StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                                     StandardDeviationFactor = StandardDeviationFactor.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                 };

            return printModel;
        }

        /// <summary>
        /// Only settings keys that contain "Units" or "Locale" trigger work, and only while a test
        /// is attached. The culture is refreshed first so both rebuilds format with it.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            if (Test != null)
            {
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    CurCulture = SettingsManager.Instance.GetCurrentCulture();
                    PopulateIsoResults();
                    PopulateStatsTables();
                }
            }
        }

        private void PopulateStatsTables()
        {
            // A test with zero runs cannot be tabulated. Because the constructor calls this
            // method, such a test makes construction fail with ArgumentException.
            if (Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(StringService.GetString("TestWithNoData"));
            }

            var statsTableColumns = new List<StatisticsColumn>();
            var statsDataHeadings = InitialiseStatisticsHeadings();

            // The first column holds the row labels, titled with the target-number caption. The
            // per-target data columns follow it.
            var statsTableColumn = new StatisticsColumn(StringService.GetSettingsCultureString("LblTargetNumber") + " (i)", statsDataHeadings);
            statsTableColumns.Add(statsTableColumn);

            statsTableColumns.AddRange(GetAnalysisValueColumns());

            StatsDataTable = new StatisticsTableViewModel(StringService.GetSettingsCultureString("StatisticsTableTitle") + " (" + ChannelUnit.Name + ")", statsTableColumns);
            // The property is assigned through a private setter that raises nothing, so the change
            // is announced here for bound views.
            OnPropertyChanged<StatisticsTableViewModel>(() => StatsDataTable);
        }

        private void Print(bool previewOnly = false)
        {
            // Path.GetTempPath ends with a directory separator, so the file names are joined by
            // plain concatenation.
            string xmlFileName = Path.GetTempPath() + "ISO230_2_StatsPrint.xml";
            string htmlFileName = Path.GetTempPath() + "ISO230_2_StatsPrint.html";

            if (!String.IsNullOrEmpty(OutputFileName))
            {
                htmlFileName = OutputFileName;
            }

            PrintDocument<StatisticsPrintModel> printDoc = new PrintDocument<StatisticsPrintModel>(XsltFile, xmlFileName, htmlFileName);
            StatisticsPrintModel printModel = PrintDocument();

            printDoc.Header.Author = StringService.GetSettingsCultureString("LblOperator") + ": " + Test.Result.Operator;
            printDoc.Header.Title = AnalysisService.Name + " " + AnalysisService.Year + " " + StringService.GetSettingsCultureString("StatisticsTableTitle") + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName);
            printDoc.Header.Information = Test.Name + "   " + Test.Method.Title;
            printDoc.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            // Unlike the public Print(string), this header's channel name also passes through
            // DecodeChannelNamesToIsoStandard.
            printDoc.Header.ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Test.Channels[ChannelName].DisplayName);

            // Print portrait
            if (previewOnly == true)
            {
                printDoc.ViewPdf(printModel, PrintLayout.Portrait);
            }
            else
            {
                printDoc.Print(printModel, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Order matters: TestNotesValue must be loaded before InitializingPrintModel reads it, and
        /// the sections are added before ModifyPrintModel so a derived class sees the complete
        /// model.
        /// </summary>
        private StatisticsPrintModel PrintDocument()
        {
            if (Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(StringService.GetString("NullTestDocumentMessage"));
            }

            // Variables to be displayed on the page.
            IMachineInfo machine = Test.AxesUnderTest.Machine;
            string slope = GettingSlope();
            string axisName = Test.AxesUnderTest.Name;
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(Test);

            StatisticsPrintModel printModel = InitializingPrintModel(machine, slope, axisName);
            AddingTestEquipmentDetails(printModel);
            AddingTestParameters(printModel);
            AddingAnalysisFeatures(printModel);
            AddingResultSet(printModel);

            // Allows derived class modification of the print model.
            ModifyPrintModel(printModel);

            return printModel;
        }

        /// <summary>
        /// Bound to PrintCommand. It prints to the temp folder, or to OutputFileName when that is
        /// set.
        /// </summary>
        private void PrintHandler()
        {
            Print();
        }

        /// <summary>
        /// Bound to ViewPdfCommand. It runs the same build as printing but only opens the PDF view.
        /// </summary>
        private void PrintPreviewHandler()
        {
            Print(true);
        }
        #endregion
    }
}
