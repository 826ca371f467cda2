/*
 * Builds a statistics table for one channel of an ISO 10360 test document, exposes the analysis'
 * maximum permissible error and maximum repeatability range as a bindable list, and renders the
 * same data into a print model for printing, preview or file output. The constructor subscribes to
 * settings changes and then runs PopulateIso10360Stats, which loads units, builds
 * SummaryStatistics and StatisticsTables, reads Results and fills the feature list. A settings
 * change touching units or locale reruns that whole sequence. Printing reads SummaryStatistics by
 * column position: Length first, one column per run, repeatability range last. Dispose releases
 * the settings subscription.
 */
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Analysis.Iso10360.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using Measurement = Meltazo.Calibration.UnitService.Interface.Measurement;

namespace Meltazo.Calibration.Analysis.Iso10360
{
    public class Iso10360_Statistics_ViewModel : BindableBase, IDisposable, IViewModel, IPrintableView
    {
        private const int NumberOfAddtionalColumn = 5;
        /// <summary>
        /// View over m_characteristicValues, recreated by UpdateFeatures each time the values are
        /// rebuilt and exposed as AnalysisFeatures.
        /// </summary>
        private ListCollectionView m_analysisFeatures;
        private ChannelInfo m_channel;
        private string m_channelName;
        /// <summary>
        /// Holds NameValuePair entries, filled by UpdateFeatures with the two analysis results in
        /// display form.
        /// </summary>
        private ArrayList m_characteristicValues;
        /// <summary>
        /// Culture used to format every displayed and printed value; reread from settings whenever
        /// units or locale change.
        /// </summary>
        private CultureInfo m_curCulture;
        /// <summary>
        /// Decimal places for error values, written through the out parameter in LoadCurrentUnits.
        /// </summary>
        private int m_errRes;
        private IUnit m_errUnit;
        private IEventAggregator m_eventAggregator;
        private IAnalysisService m_iso10360Analysis;
        /// <summary>
        /// Decimal places used to round the channel trend shown as the removed slope in print.
        /// </summary>
        private int m_slopePrecision;
        private IUnit m_slopeUnit;
        private IStringService m_stringService;
        /// <summary>
        /// Kept so Dispose can unsubscribe the handler registered in the constructor.
        /// </summary>
        private SubscriptionToken m_subToken;
        /// <summary>
        /// Decimal places used to round nominal targets before lengths are taken from them.
        /// </summary>
        private int m_targRes;
        private IUnit m_targUnit;
        private ITestDocument m_test;
        private string m_testNotesValue;

        /// <summary>
        /// The field assignments must precede PopulateIso10360Stats: LoadCurrentUnits reads
        /// m_channel, PopulateTables reads the analysis Series, and UpdateFeatures formats with
        /// m_curCulture.
        /// </summary>
        public Iso10360_Statistics_ViewModel(ITestDocument test, string channelName, ISO_10360_Analysis analysisService, IEventAggregator eventAggregator, IStringService stringService)
        {
            m_iso10360Analysis = analysisService;
            m_test = test;
            m_channelName = channelName;
            m_channel = test.Channels[m_channelName];
            m_stringService = stringService;
            m_eventAggregator = eventAggregator;
            // The aggregator holds this subscription until Dispose removes it through the token.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            PrintCommand = new DelegateCommand(Print);
            ViewPdfCommand = new DelegateCommand(PrintPreviewCommand);
            PopulateIso10360Stats();
            m_testNotesValue = GetTestComments(m_test);
        }

        public ICollectionView AnalysisFeatures
        {
            get
            {
                // Replaced by UpdateFeatures on each rebuild.
                return m_analysisFeatures;
            }
        }

        public ArrayList CharacteristicValues
        {
            get
            {
                return m_characteristicValues;
            }
            set
            {
                m_characteristicValues = value;
            }
        }

        public string DataColumnHeaderName
        {
            get
            {
                return m_stringService.GetSettingsCultureString("LblName");
            }
        }

        public int ErrRes
        {
            get
            {
                return m_errRes;
            }
        }

        public string FeatureHeading
        {
            get
            {
                // Unit is set to the error unit by LoadCurrentUnits, so the heading shows the
                // label followed by that unit's symbol in brackets; without a unit only the label
                // is returned.
                if (Unit != null)
                {
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + Unit.Symbol + "]";
                }

                return (m_stringService.GetSettingsCultureString("LblValue"));
            }
        }

        public string OutputFileName { get; set; }

        public ICommand PrintCommand { get; private set; }

        private IDictionary<string, IAnalysisFeature> Results { get; set; }

        public ObservableCollection<MeasurementTableViewModel> StatisticsTables { get; set; }

        public List<MeasurementTableColumn> SummaryStatistics { get; set; }

        /// <summary>
        /// The setter ignores the assigned value and rereads the notes from the test document's
        /// comments.
        /// </summary>
        public string TestNotesValue
        {
            get
            {
                return m_testNotesValue;
            }
            set
            {
                m_testNotesValue = GetTestComments(m_test);
            }
        }

        public IUnit Unit { get; private set; }

        public string ViewName
        {
            get
            {
                return m_stringService.GetString("StatisticsTableTitle");
            }
        }

        public ICommand ViewPdfCommand { get; private set; }

        public int ViewRank
        {
            get { return 3; }
        }

        /// <summary>
        /// Standard dispose pattern; the class has no finalizer work, so suppression only skips
        /// finalization.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Writes the print model XML and HTML into the given folder, unless OutputFileName
        /// redirects the output, then creates the HTML with CreateHtml. It throws ArgumentException
        /// when the method defines zero runs. Results and SummaryStatistics must already be filled,
        /// which the constructor does.
        /// </summary>
        public void Print(string path)
        {
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("ErrorViewTest"));
            }

            string printModelXmlPath = path + "\\ISO10360_Stats_Print.xml";
            string stylesheet = @"ISO10360_StatsPrint.xslt";
            string outputPdfPath = path + "\\ISO10360_Stats_Print.html";
            
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                outputPdfPath = OutputFileName;
            }

            PrintDocument<StatisticsPrintModel> printDoc = new PrintDocument<StatisticsPrintModel>(stylesheet, printModelXmlPath, outputPdfPath);

            StatisticsPrintModel printModel = GetStatisticsPrintModelData();
            AddAnalysisFeatures(printModel);

            // Summary rows and run counters are only added when the analysis info is an
            // ISO_10360_Analysis; otherwise the model carries just the header fields and the two
            // features.
            if ((m_iso10360Analysis.AnalysisResult.AnalysisInfo) is ISO_10360_Analysis)
            {
                LoadStatisticsSummaryData(printModel);
                // One counter per run with a 1-based index, so three runs give indexes 1, 2 and 3.
                for (int ii = 0; ii < m_test.Method.TargetInfo.NumberOfRuns; ii++)
                {
                    RunValuesCollection runValues = new RunValuesCollection();
                    runValues.Index = ii + 1;
                    printModel.RunCounter.Add(runValues);
                }
            }

            PdfPrintService.TransformXsl(printModelXmlPath, stylesheet, outputPdfPath, typeof(StatisticsPrintModel), printModel);
            // Here ChannelName is the raw display name, while PrintDoc passes it through
            // DecodeChannelNamesToIsoStandard.
            printDoc.Header = new PrintDocumentHeader()
                                  {
                                      Title =
                                          m_iso10360Analysis.Name + "-" + m_iso10360Analysis.Year + " "
                                          + m_stringService.GetSettingsCultureString("StatisticsTableTitle") + " : " + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                                      Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                                      LogoImagePath = SettingsManager.Instance.LogoPath,
                                      Information = m_test.Name + "   " + m_test.Method.Title,
                                      ChannelName = m_test.Channels[m_channelName].DisplayName
                                  };

            printDoc.CreateHtml(printModel, PrintLayout.Portrait);

            // File.Create returns an open stream; disposing it at once leaves an empty
            // Landscape.txt in the same folder.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // After this the aggregator no longer calls OnSettingsChanged for this instance.
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Formats the same two results as UpdateFeatures, converted to the error unit with
        /// m_errRes decimals and the current culture. Both keys must be present in Results, which
        /// PopulateIso10360Stats sets.
        /// </summary>
        private void AddAnalysisFeatures(StatisticsPrintModel printModel)
        {
            List<FormattedReading> analysisValues = new List<FormattedReading>();
            analysisValues.Add(new FormattedReading() { Name = m_stringService.GetSettingsCultureString("MaxPermissibleError"), FormattedValue = Results["MaxPermissibleError"].Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture) });
            analysisValues.Add(new FormattedReading() { Name = m_stringService.GetSettingsCultureString("MaxRepeatabilityRange"), FormattedValue = Results["MaxRepeatabilityRange"].Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture) });

            printModel.AnalysisFeatures = analysisValues;
        }

        /// <summary>
        /// Collects header data for the print model. Units are fetched from settings here as well
        /// as from the cached fields, and the out precision errRes is not used, only the unit's
        /// name.
        /// </summary>
        private StatisticsPrintModel GetStatisticsPrintModelData()
        {
            ChannelInfo channelInfo = m_test.Channels[m_channelName];
            int errRes;
            IUnit errUnit = SettingsManager.Instance.GetMeasurementUnit(channelInfo, out errRes);
            IMachineInfo machine = m_test.AxesUnderTest.Machine;
            string removedSlope = string.Empty;
            // The removed slope stays empty unless the channel has a trend; the trend is converted
            // to the slope unit and rounded with Math.Round, which rounds midpoints to even, then
            // suffixed with the unit symbol.
            if (channelInfo.Trend != null)
            {
                var actualTrend = channelInfo.Trend.Value.ToUnit(m_slopeUnit);
                removedSlope = Math.Round(actualTrend.Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            string axisUnderTestName = m_test.AxesUnderTest.Name;

            // CommentExistence is true only for non-empty notes. TestDate uses the "G" pattern,
            // which formats with the thread's current culture rather than m_curCulture.
            StatisticsPrintModel printModel = new StatisticsPrintModel()
            {
                AnalysisName = m_iso10360Analysis.Name + " _ " + m_iso10360Analysis.Year,
                TestNotes = TestNotesValue,
                CommentExistence = (TestNotesValue != null && TestNotesValue != "") ? true : false,
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDate = m_test.Date.ToString("G"),
                AxisName = axisUnderTestName,
                CharacteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channelInfo.DisplayName),
                ApplicaitonNameVersion = AssemblyInformationProvider.GetLonsbroughVersion(),
                PrintDate = DateTime.Now.ToShortDateString(),
                AnalysisUnit = Unit.ToString(),
                AnalysisUnitName = errUnit.Name,
                SlopeRemoved = removedSlope,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                NumberOfRuns = m_test.Method.TargetInfo.NumberOfRuns
            };

            PopulatePrintTestEquipment(printModel);

            // RunInfo joins the run count, run sequence kind and direction, for example five
            // bidirectional runs give "5 <kind> bidir"; Targets joins the target count and target
            // sequence kind.
            string direction = "unidir";
            if (m_test.Method.TargetInfo != null)
            {
                if (m_test.Method.TargetInfo.IsBidirectional)
                {
                    direction = "bidir";
                }
                printModel.RunInfo = m_test.Method.TargetInfo.NumberOfRuns + " " + m_test.Method.TargetInfo.RunSequenceKind + " " + direction;
                printModel.Targets = (m_test.Method.TargetInfo.NumberOfTargets + " " + m_test.Method.TargetInfo.TargetSequenceKind);
            }

            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            // Separate from CompanyLogo, which comes from settings; this path is built from the
            // application folder.
            printModel.LogoPath = applicationPath + "\\logo.gif";

            return printModel;
        }

        /// <summary>
        /// A test-notes entry is returned when present; otherwise every entry overwrites the result,
        /// so the value of the last comment is returned. With no comments the result is an empty string.
        /// </summary>
        private string GetTestComments(ITestDocument test)
        {
            string comment = "";
            foreach (KeyValuePair<string, string> entry in test.Comments)
            {
                // Prefixing both sides with "_" does not change the result, so this is a match of
                // the lowercased key against "testnotes"; ToLower uses the current culture.
                if (("_" + entry.Key.ToLower()).Equals("_testnotes"))
                {
                    comment = entry.Value;                  
                    break;
                }
                else
                {
                    comment = entry.Value.ToString();
                }
            }
            return comment;
        }

        private void LoadCurrentUnits()
        {
            // Must run before PopulateTables, which converts targets and measurements with these
            // units and resolutions.
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
            m_errUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_channel, out m_errRes);
            m_targUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test, out m_targRes);

            // The displayed unit is the error unit; FeatureHeading and the print model read it
            // from here.
            Unit = m_errUnit;
        }

        /// <summary>
        /// Adds one summary row per length in SummaryStatistics[0]. Each row takes its Length from
        /// column 0 in the target unit, its repeatability range from the last column, and run
        /// errors from columns 1 to NumberOfRuns. Every column is expected to hold at least as many
        /// values as the Length column.
        /// </summary>
        private void LoadStatisticsSummaryData(StatisticsPrintModel printModel)
        {
            ChannelInfo channelInfo = m_test.Channels[m_channelName];
            int repeatityPrecision;
            IUnit repeatabilityUnit = SettingsManager.Instance.GetMeasurementUnit(channelInfo, out repeatityPrecision);
            int targetPrecision;
            IUnit targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out targetPrecision);

            printModel.TargetUnit = targetUnit.Symbol;
            printModel.ErrorUnit = Unit.Symbol;

            int measurementColumns = m_test.Method.TargetInfo.NumberOfRuns;

            // With three runs there are five columns: 0 is Length, 1 to 3 are the runs, 4 is the
            // repeatability range. Row ii reads Values[ii] from each of them.
            for (int ii = 0; ii < SummaryStatistics[0].Values.Count; ii++)
            {
                StatisticsPrintModel.Summary summaryRow = new StatisticsPrintModel.Summary();
                summaryRow.Index = "" + (ii + 1);
                summaryRow.Length = SummaryStatistics[0].Values[ii].ToUnit(targetUnit).ToString(targetPrecision, m_curCulture);
                summaryRow.RepeatabilityRange = (SummaryStatistics[SummaryStatistics.Count - 1].Values[ii].ToUnit(repeatabilityUnit).ToString(repeatityPrecision, m_curCulture));

                RunValuesCollection runCollection = new RunValuesCollection();
                // All run errors for a row go into one RunValuesCollection, so each summary row
                // holds a single Measurements entry.
                for (int jj = 1; jj <= measurementColumns; jj++)
                {
                    Iso10360Error error = new Iso10360Error();
                    error.ErrorValue = (SummaryStatistics[jj].Values[ii].ToUnit(repeatabilityUnit).ToString(repeatityPrecision, m_curCulture));
                    runCollection.Values.Add(error);
                }
                summaryRow.Measurements.Add(runCollection);

                printModel.Summaries.Add(summaryRow);
            }
        }

        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            //So check that we have a document currently open.
            if (m_test != null)
            {
                //Only refresh when the units or the locale have changed.
                if ((evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale")))
                {
                    // The key test uses Contains, so any settings key with "Units" or "Locale"
                    // anywhere in it triggers a full rebuild.
                    m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                    this.PopulateIso10360Stats();
                    // The rebuild replaces StatisticsTables and the feature list with new
                    // instances, so the bindings are told to re-read them.
                    this.OnPropertyChanged(() => this.StatisticsTables);
                    this.OnPropertyChanged(() => FeatureHeading);
                    this.OnPropertyChanged(() => DataColumnHeaderName);
                    this.OnPropertyChanged(() => this.CharacteristicValues);
                }
            }
        }

        private void PopulateIso10360Stats()
        {
            // Units come first because the tables and features are converted with them. A fresh
            // StatisticsTables collection is created before PopulateTables adds to it, so a
            // rebuild does not keep the old table.
            this.LoadCurrentUnits();

            // Create the run date collections.
            StatisticsTables = new ObservableCollection<MeasurementTableViewModel>();

            // Populte the statistics tables.
            this.PopulateTables();

            // Must be set before UpdateFeatures, which looks up both result keys in it.
            Results = m_iso10360Analysis.AnalysisResult.Results;

            this.UpdateFeatures();
        }

        private void PopulatePrintTestEquipment(StatisticsPrintModel printModel)
        {
            // Add equipment
            foreach (EquipmentItem equipment in m_test.Result.Equipment)
            {
                // The model name is passed through TryGetLocalisedString; the calibration date is
                // set only when the equipment has calibration details and uses the "d" short-date
                // pattern of the current culture.
                TestEquipmentPrintItem printItem = new TestEquipmentPrintItem();
                printItem.SerialNumber = equipment.DeviceInfo.SerialNumber;
                printItem.Model = m_stringService.TryGetLocalisedString(equipment.DeviceInfo.Model);

                if (equipment.HasCalibrationDetails)
                {
                    printItem.CalibrationDate = equipment.CalibrationInfo.CalibrationDate.ToString("d");
                }

                printModel.TestEquipment.Add(printItem);
            }
        }

        private void PopulateTables()
        {
            // Nominal targets are taken from run 0 only, converted to the target unit and rounded
            // to m_targRes decimals, and the same target count is assumed for every run.
            List<Double> targlocal = new List<Double>();

            // Load target readings
            for (int ii = 0; ii < m_test.Result.Runs[0].NominalTargets.Count; ii++)
            {
                Measurement measurement = m_test.Result.Runs[0].NominalTargets[ii];
                Measurement localMeasurement = measurement.ToUnit(m_targUnit);
                double roundedMeasurement = Math.Round(localMeasurement.Quantity, m_targRes);
                targlocal.Add(roundedMeasurement);
            }

            // Allocating length of target.
            List<Double> length = new List<Double>();
            // Targets are consumed in pairs: length k is target 2k+1 minus target 2k. For six
            // targets the loop yields t1-t0, t3-t2 and t5-t4, then stops when the count equals 2i;
            // an even number of targets is expected, and with fewer than two no lengths are
            // produced.
            List<Double> rangeValues = new List<Double>();
            for (int i = 1; i < targlocal.Count; i++)
            {
                length.Add(targlocal.ElementAt((2 * i) - 1) - targlocal.ElementAt((2 * i) - 2));
                if (targlocal.Count == (2 * i))
                {
                    break;
                }
            }

            // Carrying out calculations.
            this.SummaryStatistics = new List<MeasurementTableColumn>();
            // Column 0 is Length, in the target unit; LoadStatisticsSummaryData depends on this
            // position.
            this.SummaryStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("Length"), new MeasurementCollection(length, m_targUnit), m_targRes));

            for (int runsColumn = 0; runsColumn < m_test.Method.TargetInfo.NumberOfRuns; runsColumn++)
            {
                List<Measurement> runMeasurements = new List<Measurement>();
                // Readings of this channel for one run, read in target order, one per nominal
                // target of run 0.
                for (int i = 0; i < m_test.Result.Runs[0].NominalTargets.Count; i++)
                {
                    var t = m_test.Result.Runs[runsColumn].ChannelMeasurements[m_channelName][i].Value.ValueOf;
                    runMeasurements.Add(t);
                }

                // Each pair of readings gives one error, reading i minus reading i-1 in the error
                // unit and not rounded. For four readings this yields m1-m0 and m3-m2, matching
                // the pairing of the lengths above.
                for (int i = 1; i <= targlocal.Count; i += 2)
                {
                    Measurement measurement;
                    measurement = runMeasurements.ElementAt(i);
                    Measurement localMeasurement = measurement.ToUnit(m_errUnit);
                    var measured1 = localMeasurement.Quantity;
                    measurement = runMeasurements.ElementAt(i - 1);
                    localMeasurement = measurement.ToUnit(m_errUnit);
                    var measured2 = localMeasurement.Quantity;
                    var val = measured1 - measured2;
                    rangeValues.Add(val);
                }
                // One column per run, labelled with a 1-based run number. The rangeValues list is
                // reused and cleared for the next run.
                this.SummaryStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("LblRuns") + " " + (runsColumn + 1), new MeasurementCollection(rangeValues, m_errUnit), m_errRes));
                rangeValues.Clear();
            }

            // The last column comes straight from the analysis Series rather than from the
            // readings; printing reads it as the repeatability range.
            this.SummaryStatistics.Add(new MeasurementTableColumn(m_stringService.GetSettingsCultureString("RepeatabilityRange"), m_iso10360Analysis.Series["RepeatabilityRangeError"], m_errRes));

            // The table gets the error unit as its display unit plus the target unit and both
            // resolutions.
            MeasurementTableViewModel lengthsViewModel = new MeasurementTableViewModel("ISO 10360-1 2000", this.SummaryStatistics, this.Unit, m_targUnit, m_errRes, m_targRes);

            this.StatisticsTables.Add(lengthsViewModel);
        }

        /// <summary>
        /// Command handler for PrintCommand; sends the document to the printer without preview.
        /// </summary>
        private void Print()
        {
            PrintDoc();
        }

        /// <summary>
        /// Builds the same model as Print(string), but writes the intermediate XML and HTML to the
        /// temp folder unless OutputFileName is set. It ends with ViewPdf when previewOnly is true
        /// and Print otherwise, and it throws ArgumentException when the method defines zero runs.
        /// </summary>
        private void PrintDoc(bool previewOnly = false)
        {
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            string printModelXmlPath = Path.GetTempPath() + "\\ISO10360_Stats_Print.xml";
            string stylesheet = @"ISO10360_StatsPrint.xslt";
            string outputPdfPath = Path.GetTempPath() + "\\ISO10360_Stats_Print.html";

            if (!string.IsNullOrEmpty(OutputFileName))
            {
                outputPdfPath = OutputFileName;
            }

            PrintDocument<StatisticsPrintModel> printDoc = new PrintDocument<StatisticsPrintModel>(stylesheet, printModelXmlPath, outputPdfPath);

            StatisticsPrintModel printModel = GetStatisticsPrintModelData();
            AddAnalysisFeatures(printModel);

            if ((m_iso10360Analysis.AnalysisResult.AnalysisInfo) is ISO_10360_Analysis)
            {
                LoadStatisticsSummaryData(printModel);
                for (int ii = 0; ii < m_test.Method.TargetInfo.NumberOfRuns; ii++)
                {
                    RunValuesCollection runValues = new RunValuesCollection();
                    runValues.Index = ii + 1;
                    printModel.RunCounter.Add(runValues);
                }
            }
            
            PdfPrintService.TransformXsl(printModelXmlPath, stylesheet, outputPdfPath, typeof(StatisticsPrintModel), printModel);
            printDoc.Header = new PrintDocumentHeader()
                                  {
                                      Title =
                                          m_iso10360Analysis.Name + "-" + m_iso10360Analysis.Year + " "
                                          + m_stringService.GetSettingsCultureString("StatisticsTableTitle") + " : " + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                                      Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                                      LogoImagePath = SettingsManager.Instance.LogoPath,
                                      Information = m_test.Name + "   " + m_test.Method.Title,
                                      ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_test.Channels[m_channelName].DisplayName)
                                  };

            if (previewOnly)
            {
                printDoc.ViewPdf(printModel, PrintLayout.Portrait);
            }
            else
            {
                printDoc.Print(printModel, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Command handler for ViewPdfCommand; the same output is shown as a preview instead of
        /// printed.
        /// </summary>
        private void PrintPreviewCommand()
        {
           PrintDoc(true);
        }

        /// <summary>
        /// Creates a new list with the two formatted results and a new view over it, so bindings to
        /// AnalysisFeatures see the new values only after they re-read the property. Only
        /// CharacteristicValues raises a change notification here.
        /// </summary>
        private void UpdateFeatures()
        {
            m_characteristicValues = new ArrayList();
            NameValuePair ert = new NameValuePair() { Name = m_stringService.GetSettingsCultureString("MaxPermissibleError"), Value = Results["MaxPermissibleError"].Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture) };
            m_characteristicValues.Add(ert);
            NameValuePair erts = new NameValuePair() { Name = m_stringService.GetSettingsCultureString("MaxRepeatabilityRange"), Value = Results["MaxRepeatabilityRange"].Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture) };
            m_characteristicValues.Add(erts);

            m_analysisFeatures = new ListCollectionView(m_characteristicValues);
            this.OnPropertyChanged(() => CharacteristicValues);
        }
    }
}
