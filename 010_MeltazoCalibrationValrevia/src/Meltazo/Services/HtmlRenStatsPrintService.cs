using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.EvvaRel;
using Meltazo.Calibration.Valrevia.Meltazo.ViewModels;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Meltazo.Services
{
    public class HtmlRenStatsPrintService
    {
        private const int NumberOfAddtionalColumn = 5;
        private static CultureInfo m_curCulture;
        private MeltazoStatisticsViewModel m_analysisResult;
        private string m_channelName;
        private readonly IStringService m_stringService;
        private ITestDocument m_test;
        private string m_testNotesValue;
        private readonly string m_xsltFileName = "MeltazoStatisticsPrint.xsl";

        public HtmlRenStatsPrintService(ITestDocument test, string channelName, MeltazoStatisticsViewModel analysisResult, IStringService stringService)
        {
            this.m_test = test;
            this.m_channelName = channelName;
            this.m_analysisResult = analysisResult;
            this.m_stringService = stringService;
        }

        /// <summary>
        /// Gets or sets the name of the output file.
        /// </summary>
        /// <value>The name of the output file.</value>
        public string OutputFileName { get; set; }

        public string TestNotesValue
        {
            get { return m_testNotesValue; }
            set
            {
                m_testNotesValue = value;
            }
        }

        /// <summary>
        /// Uses the Print Service provided to print the result.
        /// </summary>
        /// <param name="path">The path.</param>
        public void Print(string path)
        {
            if (this.m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("TestWithNoDataMessage"));
            }

            // Find Data Point Properties
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);

            int numberOfDecimalPlaces;
            int numberOfTargetDecimalPlaces;
            var unit = SettingsManager.Instance.GetMeasurementUnit(m_test.Channels[m_channelName], out numberOfDecimalPlaces);
            var targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out numberOfTargetDecimalPlaces);
            var slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            int slopeRes = SettingsManager.Instance.SlopePrecision;
            string xmlFilename = path + "\\analysisPrint.xml";
            string targetHtmlFilename = path + "\\AnalysisResult.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                targetHtmlFilename = this.OutputFileName;
            }

            PrintDocument<MeltazoStatisticsPrintModel> document = new PrintDocument<MeltazoStatisticsPrintModel>(m_xsltFileName, xmlFilename, targetHtmlFilename);
            IMachineInfo analysisMachine = m_test.AxesUnderTest.Machine;
            var curChannelName = m_channelName.ToString();
            var axisname = m_test.AxesUnderTest.Name;
            string removed_trend = "";

            if (m_test.Channels[m_channelName].Trend != null)
            {
                var slopeMeasurement = (Measurement)m_test.Channels[m_channelName].Trend;
                slopeMeasurement = slopeMeasurement.ToUnit(slopeUnit);
                removed_trend = slopeMeasurement.ToString(slopeRes, m_curCulture) + " " + slopeUnit.Symbol;
            }

            var channel = m_test.Channels[m_channelName];
            curChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            var printModel = new MeltazoStatisticsPrintModel
                                 {
                                     StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                                     TestNotes = TestNotesValue,
                                     CommentExistence = (TestNotesValue != null) & (TestNotesValue != String.Empty),
                                     AnalysisName = ((IAnalysisInfo)m_analysisResult.Analyser).Name,
                                     MachineName = analysisMachine.Name,
                                     SerialNumber = analysisMachine.SerialNumber,
                                     TestDateValue = m_test.Date,
                                     AxisName = axisname,
                                     CharacteristicName = curChannelName,
                                     AnalysisUnit = unit.Name,
                                     AnalysisUnitName = unit.ToString(),
                                     SlopeRemoved = removed_trend,
                                     IsBidirectional = m_test.Method.TargetInfo.IsBidirectional,
                                     NumTargets = m_test.Method.TargetInfo.NumberOfTargets,
                                     CompanyLogo = SettingsManager.Instance.LogoPath
                                 };

            this.PopulateTestEquipment(m_test, printModel);

            if (m_analysisResult.EnvironmentCondition != null)
            {
                var envList = m_analysisResult.EnvironmentCondition.ToList();
                printModel.EnvironmentCondition = envList;
            }


            printModel.UpdateRunInformation(this.m_test);

            this.PopulateAnalysisFeatures(this.m_analysisResult, numberOfDecimalPlaces, unit, printModel);
            PopulateStats(this.m_test, numberOfDecimalPlaces, numberOfTargetDecimalPlaces, unit, targetUnit, printModel, m_analysisResult);

            string currentAppDomain = AssemblyInformationProvider.GetApplicationPath();
            printModel.LogoPath = currentAppDomain + "\\logo.gif";

            this.SetDocHeader(document, curChannelName);

            document.CreateHtml(printModel, PrintLayout.Portrait);

            File.Create(path + "\\Portrait.txt").Dispose();
        }

        /// <summary>
        /// Prints the specified file from the specific test and channel ID.
        /// </summary>
        /// <param name="test">The test doc.</param>
        /// <param name="charId">The char id.</param>
        /// <param name="analysisResult">The analysis result.</param>
        /// <param name="previewOnly">if set to <c>true</c> [preview only].</param>
        public void Print(ITestDocument test, string charId, MeltazoStatisticsViewModel analysisResult, bool previewOnly = false)
        {
            if (test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(test);

            // Find Data Point Properties
            int numberOfDecimalPlaces;
            int numberOfTargetDecimalPlaces;
            var unit = SettingsManager.Instance.GetMeasurementUnit(test.Channels[charId], out numberOfDecimalPlaces);
            var targetUnit = SettingsManager.Instance.GetLocalTargetUnit(test, out numberOfTargetDecimalPlaces);
            var slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            int slopeRes = SettingsManager.Instance.SlopePrecision;
            string xmlFilename = Path.GetTempPath() + "analysisPrint.xml";
            string targetHtmlFilename = Path.GetTempPath() + "\\AnalysisResult.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                targetHtmlFilename = this.OutputFileName;
            }

            PrintDocument<MeltazoStatisticsPrintModel> document = new PrintDocument<MeltazoStatisticsPrintModel>(m_xsltFileName, xmlFilename, targetHtmlFilename);
            IMachineInfo analysisMachine = test.AxesUnderTest.Machine;
            var curChannelName = charId.ToString();
            var axisname = test.AxesUnderTest.Name;
            string removed_trend = "";

            if (test.Channels[charId].Trend != null)
            {
                var slopeMeasurement = (Measurement)test.Channels[charId].Trend;
                slopeMeasurement = slopeMeasurement.ToUnit(slopeUnit);
                removed_trend = slopeMeasurement.ToString(slopeRes, m_curCulture) + " " + slopeUnit.Symbol;
            }

            var channel = test.Channels[charId];
            curChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            var printModel = new MeltazoStatisticsPrintModel
                                 {
                                     StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                                     TestNotes = this.TestNotesValue,
                                     CommentExistence = (this.TestNotesValue != null) & (this.TestNotesValue != String.Empty),
                                     AnalysisName = ((IAnalysisInfo)analysisResult.Analyser).Name,
                                     MachineName = analysisMachine.Name,
                                     SerialNumber = analysisMachine.SerialNumber,
                                     TestDateValue = test.Date,
                                     AxisName = axisname,
                                     CharacteristicName = curChannelName,
                                     AnalysisUnit = unit.Name,
                                     AnalysisUnitName = unit.ToString(),
                                     SlopeRemoved = removed_trend,
                                     IsBidirectional = test.Method.TargetInfo.IsBidirectional,
                                     NumTargets = test.Method.TargetInfo.NumberOfTargets,
                                     CompanyLogo = SettingsManager.Instance.LogoPath
                                 };

            this.PopulateTestEquipment(test, printModel);

            if (analysisResult.EnvironmentCondition != null)
            {
                var envList = analysisResult.EnvironmentCondition.ToList();
                printModel.EnvironmentCondition = envList;
            }


            printModel.UpdateRunInformation(test);

            this.PopulateAnalysisFeatures(analysisResult, numberOfDecimalPlaces, unit, printModel);
            PopulateStats(test, numberOfDecimalPlaces, numberOfTargetDecimalPlaces, unit, targetUnit, printModel, analysisResult);

            string currentAppDomain = AssemblyInformationProvider.GetApplicationPath();
            printModel.LogoPath = currentAppDomain + "\\logo.gif";

            this.SetDocHeaderForAnalysisRes(test, charId, analysisResult, document, curChannelName);

            if (previewOnly)
            {
                document.ViewPdf(printModel, PrintLayout.Landscape);
            }
            else
            {
                document.Print(printModel, PrintLayout.Landscape);
            }
        }

        private static void PopulateStats(ITestDocument test, int measurementRes, int targetRes, IUnit unit, IUnit targUnit, MeltazoStatisticsPrintModel printModel, MeltazoStatisticsViewModel analysisResult)
        {
            var results = analysisResult.Analyser as MeltazoStatistics;
            if (results != null)
            {
                printModel.TargetUnit = targUnit.Symbol;
                printModel.ForwardDeviations = new List<DirStatisticData>();
                var NumberOfTargets = test.Method.TargetInfo.NumberOfTargets;
                var NumberOfRows = test.Method.TargetInfo.NumberOfRuns + NumberOfAddtionalColumn;
                var NumberOfRuns = test.Method.TargetInfo.NumberOfRuns;
                for (var i = 0; i < NumberOfTargets; i++)
                {
                    var forwardRow = new DirStatisticData { Index = (i + 1).ToString() };
                    forwardRow.Target = results.ForwardStatistics[0].Values[i].ToUnit(targUnit).ToString(targetRes, m_curCulture);
                    forwardRow.Mean = results.ForwardStatistics[NumberOfRows - 4].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    forwardRow.StdDeviation = results.ForwardStatistics[NumberOfRows - 3].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    forwardRow.MeanAdd3s = results.ForwardStatistics[NumberOfRows - 2].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    forwardRow.MeanSub3s = results.ForwardStatistics[NumberOfRows - 1].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);

                    SetStatisticDataForStatistics(measurementRes, unit, results.ForwardStatistics, NumberOfRuns, i, forwardRow);
                    printModel.ForwardDeviations.Add(forwardRow);

                    var summaryRow = new BidirStatisticData { Index = (i + 1).ToString() };
                    summaryRow.Target = results.BidirStatistics[0].Values[i].ToUnit(targUnit).ToString(targetRes, m_curCulture);
                    summaryRow.MaxFw = results.BidirStatistics[1].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    summaryRow.MinFw = results.BidirStatistics[2].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    summaryRow.FwRep = results.BidirStatistics[3].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    if (test.Method.TargetInfo.IsBidirectional)
                    {
                        var reverseRow = new DirStatisticData { Index = (i + 1).ToString() };
                        reverseRow.Target = results.ReverseStatistics[0].Values[i].ToUnit(targUnit).ToString(targetRes, m_curCulture);
                        reverseRow.Mean = results.ReverseStatistics[NumberOfRows - 4].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                        reverseRow.StdDeviation = results.ReverseStatistics[NumberOfRows - 3].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                        reverseRow.MeanAdd3s = results.ReverseStatistics[NumberOfRows - 2].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                        reverseRow.MeanSub3s = results.ReverseStatistics[NumberOfRows - 1].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);

                        SetStatisticDataForStatistics(measurementRes, unit, results.ReverseStatistics, NumberOfRuns, i, reverseRow);
                        printModel.ReverseDeviations.Add(reverseRow);

                        summaryRow.MaxBw = results.BidirStatistics[4].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                        summaryRow.MinBw = results.BidirStatistics[5].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                        summaryRow.BwRep = results.BidirStatistics[6].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                        summaryRow.BidirRep = results.BidirStatistics[7].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
                    }

                    printModel.BidirSummaries.Add(summaryRow);
                }
            }
        }

        /// <summary>
        /// Sets the dir statistic data for forward / backward statistics.
        /// </summary>
        /// <param name="measurementRes">The measurement res.</param>
        /// <param name="unit">The unit.</param>
        /// <param name="statistics">The statistics.</param>
        /// <param name="num_runs">The num_runs.</param>
        /// <param name="i">The i.</param>
        /// <param name="data">The data.</param>
        private static void SetStatisticDataForStatistics(int measurementRes, IUnit unit, List<MeasurementTableColumn> statistics, int num_runs, int i, DirStatisticData data)
        {
            data.Run1 = statistics[1].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);

            if (num_runs > 1)
            {
                data.Run2 = statistics[2].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
            }

            if (num_runs > 2)
            {
                data.Run3 = statistics[3].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
            }

            if (num_runs > 3)
            {
                data.Run4 = statistics[4].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
            }

            if (num_runs > 4)
            {
                data.Run5 = statistics[5].Values[i].ToUnit(unit).ToString(measurementRes, m_curCulture);
            }
        }

        /// <summary>
        /// Adds the analysis features.
        /// </summary>
        /// <param name="measurementRes">The measurement res.</param>
        /// <param name="unit">The unit.</param>
        /// <param name="printModel">The print model.</param>
        private void PopulateAnalysisFeatures(MeltazoStatisticsViewModel analysisResult, int measurementRes, IUnit unit, MeltazoStatisticsPrintModel printModel)
        {
            var analysisFeatures = new List<FormattedReading>();

            foreach (var aFeature in analysisResult.Analyser.AnalysisResult.Results.Values)
            {
                analysisFeatures.Add(new FormattedReading
                {
                    Name = this.m_stringService.GetSettingsCultureString(aFeature.Name), FormattedValue = aFeature.Value.ToUnit(unit).ToString(measurementRes, m_curCulture)
                });
            }

            printModel.AnalysisFeatures = analysisFeatures;
        }

        private void PopulateTestEquipment(ITestDocument test, MeltazoStatisticsPrintModel printModel)
        {
            foreach (EquipmentItem aItem in test.Result.Equipment)
            {
                var equipment = new TestEquipmentPrintItem();
                equipment.SerialNumber = aItem.DeviceInfo.SerialNumber;
                equipment.Model = this.m_stringService.TryGetLocalisedString(aItem.DeviceInfo.Model);

                if (aItem.HasCalibrationDetails)
                {
                    equipment.CalibrationDateValue = aItem.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(equipment);
            }
        }

        private void SetDocHeader(PrintDocument<MeltazoStatisticsPrintModel> document, string characName)
        {
            document.Header.Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.Result.Operator;
            document.Header.Title = ((IAnalysisInfo)this.m_analysisResult.Analyser).Name + "-" + ((IAnalysisInfo)this.m_analysisResult.Analyser).Version + " " + ((IAnalysisInfo)this.m_analysisResult.Analyser).Year + ":" + characName;
            document.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            document.Header.Information = this.m_test.Name + "   " + this.m_test.Method.Title;
            document.Header.ChannelName = characName;
        }

        /// <summary>
        /// Sets the doc header for analysis results.
        /// </summary>
        /// <param name="test">The test.</param>
        /// <param name="charId">The char id.</param>
        /// <param name="analysisResult">The analysis result.</param>
        /// <param name="document">The document.</param>
        /// <param name="characName">Name of the characteristic.</param>
        private void SetDocHeaderForAnalysisRes(ITestDocument test, string charId, MeltazoStatisticsViewModel analysisResult, PrintDocument<MeltazoStatisticsPrintModel> document, string characName)
        {
            document.Header.Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + test.Result.Operator;
            document.Header.Title = ((IAnalysisInfo)analysisResult.Analyser).Name + "-" + ((IAnalysisInfo)analysisResult.Analyser).Version + " " + ((IAnalysisInfo)analysisResult.Analyser).Year + ":" + characName;
            document.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            document.Header.Information = test.Name + "   " + test.Method.Title;
            document.Header.ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(test.Channels[charId].DisplayName);
        }
    }
}
