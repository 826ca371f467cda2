/*
 * Builds a table of environmental readings for a test document: start, end, minimum and maximum
 * per sensor key, converted to the units chosen in settings and formatted for the current culture.
 * The constructor runs PopulateTestConditionsData once. That method seeds per-key dictionaries in
 * SetStartAndEndTimeStampValues, then scans every reading in FindMinimumAndMaximum, and keeps the
 * results in m_envStamp, TestEnvironment and the two timestamp fields. Those fields feed the grid
 * views and the print model. When a locale or units setting changes, the same population runs
 * again and the bound properties are re-raised. The print and preview commands both run PrintDoc,
 * which copies the stored results into a print model.
 */
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Input;
using System.Windows.Data;
using System.Globalization;
using System.IO;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    /// <summary>
    /// An object that takes a TestEnvironment from the Xml file and will generate a data table from this data. The data table will
    /// convert the test environment into different units and will take it out of the xml format
    /// </summary>
    public class TestConditionsViewModel : BindableBase
    {
        /// <summary>
        /// Kept so the data can be rebuilt on a settings change and read again when printing.
        /// </summary>
        private ITestDocument m_analysisTestDocument;
        /// <summary>
        /// Formatted end time of the last key processed in SetStartAndEndTimeStampValues; it is
        /// shared by every row and by the printout.
        /// </summary>
        private string m_endTimeStamp;
        /// <summary>
        /// Stays null when the environmental log is empty, which PrintDoc checks before copying.
        /// </summary>
        private List<TestEnvironmentDataModel> m_envStamp;
        private string m_startTimeStamp;

        /// <summary>
        /// The event aggregator is optional; without it no SettingsChangedEvent subscription is
        /// made, so values keep the units and culture in force at construction.
        /// </summary>
        private TestConditionsViewModel(ITestDocument test, IEventAggregator eventAggregator = null)
        {
            m_analysisTestDocument = test;
            if (eventAggregator != null)
            {
                eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            }

            // Runs before the commands are created, so TestEnvironment is already filled (or left
            // null for an empty log) when the view first binds.
            PopulateTestConditionsData(m_analysisTestDocument);
            
            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);
        }

        /// <summary>
        /// Each get builds a new table from EnvConditionsDv, named with the localised title.
        /// </summary>
        public DataTable DataTableObject
        {
            get
            {
                return EnvConditionsDv.ToTable(TestConditionsTitle);
            }
        }

        #region Properties

        /// <summary>
        /// Returns a data view
        /// </summary>
        public DataView EnvConditionsDv
        {
            get
            {                    
                // Rebuilt on every read, so the view always reflects the current TestEnvironment
                // and column labels.
                return CreateDataGridViewModel();
            }
        }

        /// <summary>
        /// Returns null when no environment data was populated, otherwise a fresh view over a
        /// copied list.
        /// </summary>
        public ICollectionView EnvironmentalReadings
        {
            get
            {
                if (TestEnvironment == null)
                {
                    return null;
                }
                ListCollectionView collectionView = new ListCollectionView(TestEnvironment.ToList());

                // Position -1 leaves no item current, so a bound list starts with nothing
                // selected.
                collectionView.MoveCurrentToPosition(-1);
                return collectionView;
            }
        }

        /// <summary>
        /// Set to true only at the end of a successful population; an empty log leaves it false.
        /// </summary>
        public bool HasEnvironmentData { get; private set; }

        public String LblEndReading
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("LblEndReading");
            }
            // The value passed in is ignored; assigning anything only raises change notification
            // so bindings re-read the string in the current settings culture.
            set
            {
                OnPropertyChanged(() => LblEndReading);
            }
        }

        public String LblMaxReading
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("LblMaxReading");
            }
            set
            {
                OnPropertyChanged(() => LblMaxReading);
            }
        }

        public String LblMinReading
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("LblMinReading");
            }
            set
            {
                OnPropertyChanged(() => LblMinReading);
            }
        }

        public String LblSensor
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("LblSensor");
            }
            set
            {
                OnPropertyChanged(() => LblSensor);
            }
        }

        public String LblStartReading
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("LblStartReading");
            }
            set
            {
                OnPropertyChanged(() => LblStartReading);
            }
        }

        public String LblTimestamp
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("LblTimestamp");
            }
            set
            {
                OnPropertyChanged(() => LblTimestamp);
            }
        }

        /// <summary>
        /// When set, PrintDoc writes the generated HTML here instead of the temp folder.
        /// </summary>
        public string OutputFileName { get; set; }

        public ICommand PrintCommand { get; private set; }

        public string TestConditionsTitle
        {
            get
            {
                return LocalisedResourceService.Instance.GetString("TestEnvConditionsTitle");
            }
        }

        /// <summary>
        /// One entry per environmental log key, in the log's key order, filled by
        /// PopulateTestConditionsData.
        /// </summary>
        public IList<TestEnvironmentDataModel> TestEnvironment { get; set; }

        public ICommand ViewPdfCommand { get; private set; }

        //used to store the values that are included in the table//
        private DataTable EnvCondtionsDt { get; set; }

        #endregion

        /// <summary>
        /// Unwraps the inner TestDoc so the same private constructor serves both document types.
        /// </summary>
        public static TestConditionsViewModel CreateDefault(AnalysisTestDocument test, IEventAggregator eventAggregator)
        {
            return new TestConditionsViewModel(test.TestDoc, eventAggregator);
        }

        public static TestConditionsViewModel CreateDefault(ITestDocument test, IEventAggregator eventAggregator)
        {
            return new TestConditionsViewModel(test, eventAggregator);
        }

        /// <summary>
        /// Builds the view model the same way as CreateDefault for an AnalysisTestDocument.
        /// </summary>
        public static TestConditionsViewModel CreateWithTimestamps(AnalysisTestDocument test, IEventAggregator eventAggregator)
        {
            return new TestConditionsViewModel(test.TestDoc, eventAggregator);
        }

        /// <summary>
        /// Produces a read-only view with three string columns whose headers are the localised
        /// sensor, start and end labels.
        /// </summary>
        private DataView CreateDataGridViewModel()
        {
            var rtnVal = new DataView();

            EnvCondtionsDt = new DataTable();

            EnvCondtionsDt.Columns.Add(LocalisedResourceService.Instance.GetSettingsCultureString("LblSensor"), typeof(string));
            EnvCondtionsDt.Columns.Add(LocalisedResourceService.Instance.GetSettingsCultureString("LblStartReading"), typeof(string));
            EnvCondtionsDt.Columns.Add(LocalisedResourceService.Instance.GetSettingsCultureString("LblEndReading"), typeof(string));
           
            // With no data the table keeps its headers but has no rows.
            if (TestEnvironment != null && TestEnvironment.Count > 0)
            {
                DataRow dtrow;

                foreach (TestEnvironmentDataModel env in TestEnvironment)
                {
                    dtrow = EnvCondtionsDt.NewRow();
                    dtrow[0] = env.Name;
                    dtrow[1] = env.FormattedStartValue;
                    dtrow[2] = env.FormattedEndValue;
                    
                    EnvCondtionsDt.Rows.Add(dtrow);
                }

                // A final row holds the start and end timestamps; the first entry's values are
                // used because every entry was given the same pair.
                var dtrowtemp = EnvCondtionsDt.NewRow();
                dtrowtemp[0] = LocalisedResourceService.Instance.GetSettingsCultureString("LblTimestamp");
                dtrowtemp[1] = TestEnvironment[0].FormattedStartTimeStamp;
                dtrowtemp[2] = TestEnvironment[0].FormattedEndTimeStamp;

                EnvCondtionsDt.Rows.Add(dtrowtemp);
            }

            // The returned view is the table's DefaultView, so it stays tied to the new
            // EnvCondtionsDt.
            rtnVal = EnvCondtionsDt.DefaultView;

             // Editing, deleting and adding rows are all disabled in the grid.
             rtnVal.AllowDelete = false;
            rtnVal.AllowEdit = false;
            rtnVal.AllowNew = false;

            return rtnVal;
        }

        /// <summary>
        /// Requires minValues and maxValues to already hold every key of envLog, as
        /// SetStartAndEndTimeStampValues arranges; a missing key would throw. Only readings the
        /// validator reports as Okay take part. For example, readings 20.1, 20.4 and 19.9 give a
        /// minimum of 19.9 and a maximum of 20.4.
        /// </summary>
        private void FindMinimumAndMaximum(Dictionary<string, double> minValues, Dictionary<string, double> maxValues, IDictionary<string,List<ChannelReading>> envLog)
        {
            foreach (string key in envLog.Keys)
            {
                for (int readingIndex = 0; readingIndex < envLog[key].Count; readingIndex++)
                {
                    // The unit is looked up per key so that each reading is compared in the same
                    // converted unit as the start and end values.
                    IUnit currentUnit = GetCurrentUnitForMeasurement(key);

                    var reading = envLog[key];
                    double qty = GetVerifiedReading(key, envLog[key][readingIndex], currentUnit);
                    
                    string localisedString;
                    ChannelValidationCode code = ChannelValidator.GetValue(qty, out localisedString);
                    if (code == ChannelValidationCode.Okay) //if its a good reading
                    {
                        if (minValues[key] > qty)
                        {
                            minValues[key] = qty;
                        }

                        if (maxValues[key] < qty)
                        {
                            maxValues[key] = qty;
                        }
                    }

                }// for           
            }

        }

        /// <summary>
        /// Maps a log key to the unit chosen in settings; any key not matched below falls back to
        /// the temperature unit.
        /// </summary>
        private IUnit GetCurrentUnitForMeasurement(string key)
        {
            //set the temp unit depending on what measurement is being tested
            IUnit currentUnit = SettingsManager.Instance.GetTemperatureUnit();

            if (key.Equals("AirPressure"))
            {
                currentUnit = SettingsManager.Instance.GetPressureUnit();
            }
            else if (key.Equals("AirHumidity"))
            {
                currentUnit = SettingsManager.Instance.GetHumidtyUnit();
            }
            else if (key.Equals("CoeffOfExpansion"))
            {
                currentUnit = SettingsManager.Instance.GetCoeffOfExpansionUnit();
            }
            else if (key.Equals("EnvironmentFactor"))
            {
                currentUnit = SettingsManager.Instance.GetEnvironmentFactorUnit();
            }

            return currentUnit;
        }

        /// <summary>
        /// An Okay value equal to double.MaxValue or double.MinValue is printed as empty. These are
        /// the seeds set for minimum and maximum, so a key that never had a valid reading shows a
        /// blank.
        /// </summary>
        private string GetFormattedValue(double val)
        {
            CultureInfo currentCulture = SettingsManager.Instance.GetCurrentCulture();
            string formattedValue = "";
            string localisedString;
            ChannelValidationCode code = ChannelValidator.GetValue(val, out localisedString);
            if (code == ChannelValidationCode.Okay)
            {
                // The difference is exactly zero for the sentinel, so comparing with Epsilon
                // matches only that value.
                if (Math.Abs(val - Double.MaxValue) < Double.Epsilon)
                {
                    formattedValue = "";
                }
                else if (Math.Abs(val - Double.MinValue) < Double.Epsilon)
                {
                    formattedValue = "";
                }
                else
                {
                    formattedValue = val.ToString(currentCulture);
                }
            }
            else
            {
                // For an invalid reading the validator's out string is used as a resource key, so
                // the cell shows a localised status message instead of a number.
                formattedValue = LocalisedResourceService.Instance.GetSettingsCultureString(localisedString);
            }
            return formattedValue;
        }

        /// <summary>
        /// Returns the localised text when a resource exists for the value, the raw value when the
        /// lookup is empty, and an empty string for null or empty input.
        /// </summary>
        private string GetLocalisedString(string strValue)
        {
            if (!String.IsNullOrEmpty(strValue))
            {
                if (!String.IsNullOrEmpty(LocalisedResourceService.Instance.GetSettingsCultureString(strValue)))
                {
                    return LocalisedResourceService.Instance.GetSettingsCultureString(strValue);
                }
                return strValue;
            }
            return string.Empty;
        }

        /// <summary>
        /// Converts only when the key is not EnvironmentFactor and the raw quantity validates as
        /// Okay. Otherwise the stored quantity is returned unchanged. A converted value is rounded
        /// to the target unit's DefaultPrecision; with a precision of 1, 20.46 becomes 20.5.
        /// </summary>
        private double GetVerifiedReading(string key, ChannelReading channelReading, IUnit currentUnit)
        {
            double qty;
            // NOTE: stored in air pressure is in millibar
            // we need timestamps for the environmental conditions.  the reading is a qty, this is the first item in an array
            Measurement reading = channelReading.Value.ValueOf; ;
            qty = reading.Quantity;

            string localisedString;
            if (!key.Equals("EnvironmentFactor")) 
            if (ChannelValidator.GetValue(qty, out localisedString) == ChannelValidationCode.Okay) //if its a good reading
            {
                reading = channelReading.Value.ValueOf;


                //The Test Environment data is always stored in Celsius
                reading = reading.ToUnit(currentUnit);
                // Rounding happens after the conversion, so precision applies in the displayed
                // unit.
                qty = Math.Round(reading.Quantity, currentUnit.DefaultPrecision);
            }
            return qty;
        }

        private void OnSettingsChanged(SettingsModelPayload obj)
        {
            // Values and names depend on the unit and culture settings, so only those keys trigger
            // a rebuild.
            if (obj.SettingsKey.Contains("Locale") || obj.SettingsKey.Contains("Units"))
            {
                PopulateTestConditionsData(m_analysisTestDocument);

                OnPropertyChanged(() => TestConditionsTitle);
                OnPropertyChanged(() => TestEnvironment);
                OnPropertyChanged(() => EnvConditionsDv);
                OnPropertyChanged(() => DataTableObject);
            }
        }

        /// <summary>
        /// Fresh dictionaries are created on each call, so repopulating after a settings change
        /// does not hit duplicate keys in Dictionary.Add.
        /// </summary>
        private void PopulateTestConditionsData(ITestDocument test)
        {
            Dictionary<string, double> startValues = new Dictionary<string, double>();
            Dictionary<string, double> endValues = new Dictionary<string, double>();
            Dictionary<string, double> minValues = new Dictionary<string, double>();
            Dictionary<string, double> maxValues = new Dictionary<string, double>();

            //get the environmental log for the test
            var envLog = test.Result.EnvironmentalLog;
            // With no log keys nothing is built; TestEnvironment, m_envStamp and
            // HasEnvironmentData keep their previous values.
            if (test.Result.EnvironmentalLog.Count == 0)
                return;

            // Only the first key's list is checked for readings before the others are indexed.
            if (envLog.First().Value.Count == 0)
            {
                return;
            }

            // Set the start and end time label values
            SetStartAndEndTimeStampValues(startValues, endValues, minValues, maxValues, envLog);

            //Now get the min and max values out of the document
            FindMinimumAndMaximum(minValues, maxValues, envLog);

            //create the list 
            m_envStamp = new List<TestEnvironmentDataModel>();


            // the key being air temp, air humidity, etc
            foreach (string key in envLog.Keys)
            {
                // The unit's symbol is appended to the name in brackets, for example "Name
                // [unit]".
                IUnit currentUnit = GetCurrentUnitForMeasurement(key);

                // the list of readings where it says start of run/end of run
                TestEnvironmentDataModel envStamp = new TestEnvironmentDataModel();

                envStamp.Name = LocalisedResourceService.Instance.GetSettingsCultureString(key);
                envStamp.Name += " [" + currentUnit.Symbol + "]";

                envStamp.FormattedStartValue = GetFormattedValue(startValues[key]);
                envStamp.FormattedEndValue = GetFormattedValue(endValues[key]);

                envStamp.FormattedMinValue = GetFormattedValue(minValues[key]);
                envStamp.FormattedMaxValue = GetFormattedValue(maxValues[key]);


                // Every entry gets the same start and end timestamp strings.
                envStamp.FormattedStartTimeStamp = m_startTimeStamp;
                envStamp.FormattedEndTimeStamp = m_endTimeStamp;


                m_envStamp.Add(envStamp); // this is the list of keys with values
            }

            // The same list instance is shared by TestEnvironment and m_envStamp.
            TestEnvironment = m_envStamp;

            HasEnvironmentData = true;
        }

        /// <summary>
        /// Builds the print model from the stored document and the last populated results, then
        /// either previews or prints it in landscape.
        /// </summary>
        private void PrintDoc(bool previewOnly = false)
        {
            // A document with no channels is rejected with a localised message before any print
            // data is built.
            if (m_analysisTestDocument.Channels.Count == 0)
            {
                throw new ArgumentException(LocalisedResourceService.Instance.GetString("ChannelNotFoundException"));
            }

            // The analysis name joins the document name, software version and the year of the test
            // date. Axis data is always read from the first axis under test.
            var printDataModel = new TestConditionPrinting
            {
                AnalysisName = m_analysisTestDocument.Name + "-" + m_analysisTestDocument.SoftwareRecord.Version + " " + m_analysisTestDocument.Date.Year,
                MachineName = m_analysisTestDocument.AxesUnderTest.Machine.Name,
                SerialNumber = m_analysisTestDocument.AxesUnderTest.Machine.SerialNumber,
                TestDateValue = m_analysisTestDocument.Date,
                AxisName = m_analysisTestDocument.AxesUnderTest.Axes[0].Name,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                Title = m_analysisTestDocument.Name,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath
            };

            // The XML and HTML are written as fixed-name files in the user's temp folder, so each
            // print run overwrites the previous one.
            string xmlPath = Path.GetTempPath() + "\\EnvironmentCondition_Print.xml"; //temporary xml file path to create an xml file, from the document
            const string fileName = "EnvironmentCondition_Print.xslt";
            string htmlPath = Path.GetTempPath() + "\\EnvironmentCondition_Print.html"; //temporary file html file to be created, from the xml and xslt

            //If the output file is defined then save the file to the specified location
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                // Only the HTML path is replaced; the intermediate XML still goes to the temp
                // folder.
                htmlPath = OutputFileName;
            }

            // PrintDocument transforms the model through the stylesheet into the HTML file before
            // the PDF step.
            var printDocument = new PrintDocument<TestConditionPrinting>(fileName, xmlPath, htmlPath);

            // Each equipment item becomes a print row with its serial number and a localised model
            // name when a resource exists.
            foreach (EquipmentItem equip in m_analysisTestDocument.Result.Equipment)
            {
                var printEquipment = new TestEquipmentPrintItem
                {
                    SerialNumber = equip.DeviceInfo.SerialNumber,
                    Model = GetLocalisedString(equip.DeviceInfo.Model),
                };

                // The calibration date is filled in only for equipment that has calibration
                // details.
                if (equip.HasCalibrationDetails)
                {
                    printEquipment.CalibrationDateValue = equip.CalibrationInfo.CalibrationDate;
                }

                printDataModel.TestEquipment.Add(printEquipment);
            }

            // Fills the run and target text on the print model from the document's method.
            printDataModel.UpdateRunInformation(m_analysisTestDocument);
            printDataModel.EnvironmentCondition = new List<TestEnvironmentDataModel>();
            // Takes the list built at construction or last refresh; if the log was empty,
            // m_envStamp is null and the list stays empty.
            if (m_envStamp != null)
            {
                printDataModel.EnvironmentCondition.AddRange(m_envStamp);
            }
            // Same timestamp strings as the on-screen table, from the last population.
            printDataModel.StartTime = m_startTimeStamp;
            printDataModel.EndTime = m_endTimeStamp;
            // Replaces the default header created by PrintDocument, setting the title, logo, axis
            // kind and operator shown on each page.
            printDocument.Header = new PrintDocumentHeader
            {
                Title = LocalisedResourceService.Instance.GetSettingsCultureString("LblEnvironmentConditions") + ":" + m_analysisTestDocument.Name,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = "Axis : " + m_analysisTestDocument.AxesUnderTest.Axes[0].Kind,
                Author = LocalisedResourceService.Instance.GetSettingsCultureString("LblOperator") + " : " + m_analysisTestDocument.Result.Operator
            };
            
            // Preview opens the PDF through PrintDocument.ViewPdf; otherwise the PDF is sent to
            // the printer.
            if (previewOnly)
            {
                printDocument.ViewPdf(printDataModel, PrintLayout.Landscape);
            }
            else
            {
                printDocument.Print(printDataModel, PrintLayout.Landscape);
            }
        }

        private void PrintHandler()
        {
           PrintDoc();
        }

        private void PrintPreviewHandler()
        {
            PrintDoc(true);
        }

        /// <summary>
        /// Seeds the four dictionaries for every key: start and end from the first and last
        /// reading, minimum with double.MaxValue and maximum with double.MinValue, so any valid
        /// reading replaces them later.
        /// </summary>
        private void SetStartAndEndTimeStampValues(Dictionary<string, double> startValues, Dictionary<string, double> endValues, Dictionary<string, double> minValues, Dictionary<string, double> maxValues,
            IDictionary<string, List<ChannelReading>> envLog)
        {
            string startTimeStamp;
            string endTimeStamp;


            // Both timestamps stay empty if envLog has no keys.
            startTimeStamp = endTimeStamp = string.Empty;

            foreach (string key in envLog.Keys)
            {
                var list = envLog[key];
                IUnit currentUnit = GetCurrentUnitForMeasurement(key);
                // Start and end go through GetVerifiedReading, so they share the units and
                // rounding used for minimum and maximum.
                startValues.Add(key, GetVerifiedReading(key, list[0], currentUnit));
                endValues.Add(key, GetVerifiedReading(key, list[list.Count - 1], currentUnit));
                minValues.Add(key, double.MaxValue);
                maxValues.Add(key, double.MinValue);

                // Overwritten on each key, so the stored timestamps come from the last key in the
                // log's order.
                startTimeStamp = envLog[key][0].TimeStamp.ToString(SettingsManager.Instance.DateTimeFormat);
                endTimeStamp = envLog[key][list.Count - 1].TimeStamp.ToString(SettingsManager.Instance.DateTimeFormat);
            }

            // Assigned only after the loop, so the fields change once per population.
            m_startTimeStamp = startTimeStamp;
            m_endTimeStamp = endTimeStamp;
        }
    }
}
