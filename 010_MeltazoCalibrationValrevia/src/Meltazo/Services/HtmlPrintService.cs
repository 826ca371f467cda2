/*
 * Builds an analysis report for one channel of a test and renders it through a stylesheet-driven
 * PrintDocument, either as an HTML file in a given folder or as a landscape print or preview. Both
 * Print overloads follow the same path: reject a test with zero runs, load the test notes into a
 * shared field, read the unit, resolution, slope unit and slope precision from the SettingsManager
 * singleton, format the slope, build an EvvaRelPrintModel through a helper, fill the header, then
 * render. The first overload uses the test, channel and analysis result given to the constructor,
 * while the second takes them as arguments and writes to the temp folder. OutputFileName, when
 * set, replaces the default output path in both.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;

using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Meltazo.ViewModels;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;


namespace Meltazo.Calibration.Valrevia.Meltazo.Services
{
    public class HtmlPrintService
    {
        /// <summary>
        /// Analysis result read only by the folder-based Print and its helper; the print/preview
        /// overload uses its own argument instead.
        /// </summary>
        private EvvaRelPlotViewModel m_analysisResult;
        /// <summary>
        /// Key into m_test.Channels; it must name an existing channel or the folder-based Print
        /// fails on its first lookup.
        /// </summary>
        private string m_channelName;
        private IStringService m_stringService;
        private ITestDocument m_test;
        /// <summary>
        /// Backing field for TestNotesValue, overwritten by each Print call before the model is
        /// built.
        /// </summary>
        private string m_testNotesValue;

        /// <summary>
        /// Stores its arguments without checking them; the folder-based Print dereferences every
        /// one of them.
        /// </summary>
        public HtmlPrintService(ITestDocument test, string channelName, EvvaRelPlotViewModel analysisResult, IStringService stringService)
        {
            m_test = test;
            m_channelName = channelName;
            m_analysisResult = analysisResult;
            this.m_stringService = stringService;
        }

        /// <summary>
        /// When null or empty, each Print writes to its default AnalysisResult.html; otherwise this
        /// full path is used instead, while the intermediate XML path is unchanged.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Any value set here is replaced at the start of Print, so it only shows the notes of the
        /// last printed test.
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
        /// <summary>
        /// To print the given test into specified path
        /// </summary>
        /// <param name="path"></param>
        public void Print(string path)
        {
            // A test with zero runs is rejected before any file is written, with a localised
            // message.
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("TestWithNoDataMessage"));
            }
            // Loaded here because both helpers read TestNotesValue; CommentExistence becomes true
            // for any non-null result, an empty string included.
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);
            int measurementResolution;
            // The resolution returned through the out parameter is later passed to the formatting
            // of each analysis feature value.
            IUnit unit = SettingsManager.Instance.GetMeasurementUnit(m_test.Channels[m_channelName], out measurementResolution);
            var slopePrecision = SettingsManager.Instance.SlopePrecision;
            IUnit slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            // The XML input and default HTML output both sit in the given folder, joined with a
            // backslash.
            string inputFileName = path + @"\analysisPrint.xml";
            string styleSheetName = "EvvaRelPrint.xsl";
            string outputFileName = path + @"\AnalysisResult.html";
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                outputFileName = OutputFileName;
            }

            PrintDocument<EvvaRelPrintModel> pd = new PrintDocument<EvvaRelPrintModel>(styleSheetName, inputFileName, outputFileName);
            IMachineInfo machine = m_test.AxesUnderTest.Machine;
            List<IAnalysisFeature> featureList = new List<IAnalysisFeature>();
            foreach (KeyValuePair<string, IAnalysisFeature> pair in m_analysisResult.Analyser.AnalysisResult.Results)
            {
                featureList.Add(pair.Value);
            }
            // Slope stays empty when the channel has no trend; otherwise it is converted to the
            // current slope unit and rounded, so 0.12346 with precision 3 becomes "0.123" followed
            // by a space and the unit symbol.
            var slope = "";
            if (m_test.Channels[m_channelName].Trend.HasValue)
            {
                var slopeMeasurement = m_test.Channels[m_channelName].Trend.Value;
                slopeMeasurement = slopeMeasurement.ToUnit(slopeUnit);
                slope = Math.Round(slopeMeasurement.Quantity, slopePrecision) + " " + slopeUnit.Symbol;
            }
            ChannelInfo characteristic = m_test.Channels[m_channelName];
            string axisName = m_test.AxesUnderTest.Name;
            // The ISO-decoded channel name feeds the model, the header title and the header
            // channel name.
            string characName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(characteristic.DisplayName);
            EvvaRelPrintModel analysis = GetPlotPrintModelDataForDocumentPath(measurementResolution, unit, machine, slope, axisName, characName);
            pd.Header.Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator;
            // The title takes the form analyser name, a dash, version, a space, year, a colon,
            // then the decoded channel name.
            pd.Header.Title = m_analysisResult.Analyser.Name + "-" + m_analysisResult.Analyser.Version + " " + m_analysisResult.Analyser.Year + ":" + characName;
            pd.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            pd.Header.Information = m_test.Name + "   " + m_test.Method.Title;
            pd.Header.ChannelName = characName;
            // This overload always renders HTML in portrait layout.
            pd.CreateHtml(analysis, PrintLayout.Portrait);

            // Creates or truncates an empty Portrait.txt in the folder and closes its handle at
            // once so the file is not left open.
            File.Create(path + @"\Portrait.txt").Dispose();
        }

        /// <summary>
        /// To print or preview the given test
        /// </summary>
        /// <param name="test"></param>
        /// <param name="charId"></param>
        /// <param name="analysisResult"></param>
        /// <param name="previewOnly"></param>
        public void Print(ITestDocument test, string charId, EvvaRelPlotViewModel analysisResult, bool previewOnly = false) 
        {
            // Same zero-run guard as the folder-based Print, but with a different message key;
            // from here on only the arguments are used, never the constructor fields.
            if (test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(test);
            
            int measurementResolution;           
            IUnit unit = SettingsManager.Instance.GetMeasurementUnit(test.Channels[charId], out measurementResolution);           
            var slopePrecision = SettingsManager.Instance.SlopePrecision;            
            IUnit slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();            
            // Without an OutputFileName, both files land in the user's temp folder.
            string inputFileName = Path.GetTempPath() + @"\analysisPrint.xml";
            string styleSheetName = "EvvaRelPrint.xsl";
            string outputFileName = Path.GetTempPath() + @"\AnalysisResult.html";
         
            if (string.IsNullOrEmpty(OutputFileName) == false)
            {
                outputFileName = OutputFileName;
            }

            PrintDocument<EvvaRelPrintModel> pd = new PrintDocument<EvvaRelPrintModel>(styleSheetName, inputFileName, outputFileName);
            IMachineInfo machine = test.AxesUnderTest.Machine;
            List<IAnalysisFeature> featureList = new List<IAnalysisFeature>();
            foreach (KeyValuePair<string, IAnalysisFeature> pair in analysisResult.Analyser.AnalysisResult.Results)
            {
                featureList.Add(pair.Value);
            }
            var slope = "";
            // Same slope formatting as the folder-based overload, applied to the channel named by
            // charId.
            if (test.Channels[charId].Trend.HasValue)
            {
                var slopeMeasurement = test.Channels[charId].Trend.Value;
                slopeMeasurement = slopeMeasurement.ToUnit(slopeUnit);
                slope = Math.Round(slopeMeasurement.Quantity, slopePrecision) + " " + slopeUnit.Symbol;
            }
            ChannelInfo characteristic = test.Channels[charId];
            string axisName = test.AxesUnderTest.Name;   
            string characName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(characteristic.DisplayName);
            EvvaRelPrintModel analysis = GetPlotPrintModelDataForTest(test,analysisResult,measurementResolution, unit, machine, slope, axisName, characName);                           
            pd.Header.Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + test.Result.Operator;
            pd.Header.Title = analysisResult.Analyser.Name  + "-"+ analysisResult.Analyser.Version + " " + analysisResult.Analyser.Year + ":" + characName;   
            pd.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            pd.Header.Information = test.Name + "   " + test.Method.Title;
            string channelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(test.Channels[charId].DisplayName);
            pd.Header.ChannelName = channelName;
            // Both branches use landscape layout; preview shows the document as PDF, the other
            // branch sends it to print.
            if (previewOnly)
            {
                pd.ViewPdf(analysis, PrintLayout.Landscape);
            }
            else
            {
                pd.Print(analysis, PrintLayout.Landscape);
            }            
        }

        /// <summary>
        /// Builds the print model from the given test and analysis result; the folder-based helper
        /// below repeats the same steps with the constructor fields, so changes must be made in
        /// both.
        /// </summary>
        private EvvaRelPrintModel GetPlotPrintModelDataForTest(ITestDocument test, EvvaRelPlotViewModel analysisResult, int measurementRes, IUnit unit, IMachineInfo machine, string slope, string axisName, string characName)
        {

            EvvaRelPrintModel analysis = new EvvaRelPrintModel
            {
                AnalysisName = analysisResult.Analyser.Name,
                TestNotes = TestNotesValue,
                CommentExistence = TestNotesValue != null ? true : false,
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDateValue = test.Date,
                AxisName = axisName,
                CharacteristicName = characName,
                AnalysisUnit = unit.ToString(),
                SlopeRemoved = slope,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
            };

            // One equipment row per device; CalibrationDateValue keeps its default when the device
            // has no calibration details.
            foreach (var eachEquipment in test.Result.Equipment)
            {
                TestEquipmentPrintItem item = new TestEquipmentPrintItem();
                var device = eachEquipment.DeviceInfo;
                item.SerialNumber = eachEquipment.DeviceInfo.SerialNumber;
                item.Model = m_stringService.TryGetLocalisedString(eachEquipment.DeviceInfo.Model);
                if (eachEquipment.HasCalibrationDetails)
                {
                    item.CalibrationDateValue = eachEquipment.CalibrationInfo.CalibrationDate;
                }
                analysis.TestEquipment.Add(item);
            }
            // Environment conditions are copied only when present; otherwise the model keeps its
            // own default.
            if (analysisResult.EnvironmentCondition != null)
            {
                analysis.EnvironmentCondition = analysisResult.EnvironmentCondition.ToList();
            }
            analysis.UpdateRunInformation(test);
            List<FormattedReading> featureList = new List<FormattedReading>();
            // Each feature name is localised, and its value is converted to the chosen measurement
            // unit and formatted with the resolution and the current culture.
            foreach (IAnalysisFeature value in analysisResult.Analyser.AnalysisResult.Results.Values)
            {
                featureList.Add(new FormattedReading
                {
                    Name = m_stringService.GetSettingsCultureString(value.Name),
                    FormattedValue = value.Value.ToUnit(unit).ToString(measurementRes, SettingsManager.Instance.GetCurrentCulture())
                });
            }
            string appPath = AssemblyInformationProvider.GetApplicationPath();
            // LogoPath points at logo.gif in the application folder, separate from CompanyLogo,
            // which comes from the settings.
            analysis.LogoPath = appPath + @"\logo.gif";
            analysis.AnalysisFeatures = featureList;
            return analysis;
        }


        /// <summary>
        /// Mirror of GetPlotPrintModelDataForTest reading m_test and m_analysisResult, used by the
        /// folder-based Print.
        /// </summary>
        private EvvaRelPrintModel GetPlotPrintModelDataForDocumentPath(int measurementRes, IUnit unit, IMachineInfo machine, string slope,string axisName,string characName)
        {
          
            EvvaRelPrintModel analysis = new EvvaRelPrintModel
            {
                AnalysisName = m_analysisResult.Analyser.Name,
                TestNotes = TestNotesValue,
                CommentExistence=  TestNotesValue !=null ? true : false,
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDateValue = m_test.Date,
                AxisName = axisName,
                CharacteristicName = characName,
                AnalysisUnit = unit.ToString(),
                SlopeRemoved = slope,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
            };

            foreach (var eachEquipment in m_test.Result.Equipment)
            {
                TestEquipmentPrintItem item = new TestEquipmentPrintItem();
                var device = eachEquipment.DeviceInfo;
                item.SerialNumber = eachEquipment.DeviceInfo.SerialNumber;
                item.Model = m_stringService.TryGetLocalisedString(eachEquipment.DeviceInfo.Model);
                if (eachEquipment.HasCalibrationDetails)
                {
                    item.CalibrationDateValue = eachEquipment.CalibrationInfo.CalibrationDate;
                }
                analysis.TestEquipment.Add(item);
            }
            // As in the test-based helper, a null environment condition leaves the model's default
            // unchanged.
            if (m_analysisResult.EnvironmentCondition != null)
            {
                analysis.EnvironmentCondition = m_analysisResult.EnvironmentCondition.ToList();
            }
            analysis.UpdateRunInformation(m_test);
            List<FormattedReading> featureList = new List<FormattedReading>();
            // Feature values are formatted exactly as in the other helper, so both outputs show
            // the same numbers.
            foreach (IAnalysisFeature value in m_analysisResult.Analyser.AnalysisResult.Results.Values)
            {
                featureList.Add(new FormattedReading
                {
                    Name = m_stringService.GetSettingsCultureString(value.Name),
                    FormattedValue = value.Value.ToUnit(unit).ToString(measurementRes, SettingsManager.Instance.GetCurrentCulture())
                });
            }
            string appPath = AssemblyInformationProvider.GetApplicationPath();          
            analysis.LogoPath = appPath + @"\logo.gif";
            analysis.AnalysisFeatures = featureList;
            return analysis;
        }
    }
}
