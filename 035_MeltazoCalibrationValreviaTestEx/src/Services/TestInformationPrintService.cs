using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Serialization;
using Microsoft.Practices.Unity;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;

using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Services
{
    /// <summary>
    /// Reponsible to print out the test result details
    /// </summary>
    public class TestInformationPrintService
    {
        /// <summary>
        /// Stores the time information of Local/Target/Pseudo Target
        /// </summary>
        private static IOrderedEnumerable<DateTime> m_captureTimeInOrder;

        /// <summary>
        /// The Measurement Unit Change service
        /// </summary>
        private MeasurementUnitChangeService m_measurementUnitChangeService;

        /// <summary>
        ///  The string service
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// The test used for print info
        /// </summary>
        private CalibrationTestDocument m_test;

        /// <summary>
        /// The test notes value
        /// </summary>
        private string m_testNotesValue;

        /// <summary>
        /// The machine information list
        /// </summary>
        private List<NameValuePair> m_machineInformationList = new List<NameValuePair>();

        /// <summary>
        /// The test information list
        /// </summary>
        private List<NameValuePair> m_testInformationList = new List<NameValuePair>();

        /// <summary>
        /// Test Method list
        /// </summary>
        private List<NameValuePair> m_testMethodList = new List<NameValuePair>();

        /// <summary>
        /// The stand alone list for comments
        /// </summary>
        private List<NameValuePair> m_testNotes = new List<NameValuePair>();

        /// <summary>
        /// Initializes a new instance of the <see cref="TestInformationPrintService" /> class
        /// </summary>
        /// <param name="container">The prism container parameter</param>
        /// <param name="test">The calibration test document</param>
        /// <param name="stringService">The stringService</param>
        public TestInformationPrintService(IUnityContainer container, CalibrationTestDocument test, IStringService stringService)
        {
            this.m_measurementUnitChangeService = container.Resolve<MeasurementUnitChangeService>();
            this.m_test = test;
            this.m_stringService = stringService;
            // The capture times are kept in a static field, so every instance shares the sequence
            // built by the most recent constructor call. SetTestInformationDetails reads start and
            // stop times from this field.
            m_captureTimeInOrder = TestInformationPrintService.GetTargetsCaptureTime(this.m_test);
        }

        #region Public attributes & Methods

        /// <summary>
        ///  Gets a value indicating whether Angst converted Data.
        /// </summary>
        /// <value>An indicator to check whether the test is converted angst data</value>
        public static bool IsAngstConvertedData { get; private set; }

        /// <summary>
        /// Gets the TestNotes Value.
        /// </summary>
        /// <value>The test notes value is the notes added by the user</value>
        public string TestNotesValue
        {
            get
            {
                return this.m_testNotesValue;
            }
        }

        #region Static methods

        /// <summary>
        /// Get the time details used to calculated the total time taken to calibrate
        /// </summary>
        /// <param name="test">The calibration test document</param>
        /// <returns>The targets captured time stamp</returns>
        public static IOrderedEnumerable<DateTime> GetTargetsCaptureTime(CalibrationTestDocument test)
        {
            List<DateTime> captureTime = new List<DateTime>();

            for (int i = 0; i < test.Result.Runs.Count; i++)
            {
                for (int j = 0; j < test.Result.Runs[i].ChannelMeasurements.Count; j++)
                {
                    int count = 0;
                    // ElementAt(j) walks the channel collection from the start on every pass. This
                    // relies on the collection keeping a stable order between calls.
                    while (count < test.Result.Runs[i].ChannelMeasurements.ElementAt(j).Value.Count())
                    {
                        DateTime targetCaptureTime = test.Result.Runs[i].ChannelMeasurements.ElementAt(j).Value[count].TimeStamp;

                        // Measurements with an unset timestamp (default DateTime) are skipped, so
                        // they cannot pull the start time back to the minimum date.
                        if (targetCaptureTime != default(DateTime))
                        {
                            captureTime.Add(targetCaptureTime);
                        }

                        count++;
                    }
                }
            }

            // OrderBy is deferred, but it works over the local list built above, so later changes
            // to the test do not alter the result. For example, stamps 10:05, 10:01 and 10:03 give
            // 10:01 as the start and 10:05 as the stop.
            return captureTime.OrderBy(t => t);
        }

        #endregion
        #endregion

        #region Print origninal capture data

        /// <summary>
        /// Print the test result file to the disk
        /// </summary>
        /// <param name="path">Directory in the disk to store document, file name is determined automatically</param>
        public void Print(string path)
        {
            // The Angst flag must be set before GetTestComments runs, because that method reads
            // the static flag to decide whether to append the Angst note.
            TestInformationPrintService.IsAngstConvertedData = AngstHelperService.IsAngstData(this.m_test);
            // A test with zero runs is rejected before anything is written, so no XML or HTML file
            // is produced for it.
            if (this.m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(GetLocalizedTestInfo("TestWithNoDataMessage"));
            }

            // The notes are computed before SerialiseTest, because SerialiseTest reads
            // TestNotesValue to fill TestNotes and CommentExistence. The capture times are
            // rebuilt from this test, since another instance may have replaced them.
            m_captureTimeInOrder = TestInformationPrintService.GetTargetsCaptureTime(this.m_test);
            this.m_testNotesValue = GetTestComments(this.m_test);
            TestInformation test = this.SerialiseTest(this.m_test);

            // The path is joined with a backslash, so the folder path must not end in a separator.
            // The XML, XSLT and HTML names are fixed, so each call overwrites the previous report
            // in that folder.
            string xmlFileName = path + @"\testInfo.xml";
            string xsltFileName = @"testInfo.xsl";
            string htmlFileName = path + @"\testInfo.html";
            PrintDocument<TestInformation> doc = new PrintDocument<TestInformation>(xsltFileName, xmlFileName, htmlFileName);
            doc.Header.Title = this.m_test.Name;
            doc.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            doc.Header.Information = this.m_test.Name;
            doc.Header.Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + this.m_test.Result.Operator;

            //// PrintLayout orientation is always PimUtilities.PrintLayout.Portrait
            doc.CreateHtml(test, PrintLayout.Portrait);
            // An empty marker file is created next to the report, and any existing file with that
            // name is truncated. Dispose releases the handle that File.Create returns.
            System.IO.File.Create(path + @"\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Print or preview the test result
        /// </summary>
        /// <param name="test">The calibration test congaing test and result information</param>
        /// <param name="previewOnly">Whether or not to print or show the report</param>
        public void PrintDoc(CalibrationTestDocument test, bool previewOnly = false)
        {
            // This sets the same static flag as Print does, so whichever call ran last decides the
            // Angst note for every instance.
            TestInformationPrintService.IsAngstConvertedData = AngstHelperService.IsAngstData(test);
            if (test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(GetLocalizedTestInfo("NullTestDocumentMessage"));
            }

            // The instance test is replaced before the notes and the serialisation run. The
            // capture times are rebuilt from this test.
            this.m_test = test;
            m_captureTimeInOrder = TestInformationPrintService.GetTargetsCaptureTime(this.m_test);
            this.m_testNotesValue = GetTestComments(this.m_test);

            TestInformation testInfo = this.SerialiseTest(test);

            // GetTempPath ends with a separator, so the file name is appended directly. The fixed
            // names mean that concurrent previews share the same temp files.
            string xmlFileName = System.IO.Path.GetTempPath() + @"testInfo.xml";
            string xsltFileName = @"testInfo.xsl";
            string htmlFileName = System.IO.Path.GetTempPath() + @"testInfo.html";
            PrintDocument<TestInformation> doc = new PrintDocument<TestInformation>(xsltFileName, xmlFileName, htmlFileName);
            doc.Header.Title = test.Name;
            doc.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            doc.Header.Information = test.Name;
            doc.Header.Author = this.m_stringService.GetSettingsCultureString("LblOperator") + ": " + test.Result.Operator;

            // Preview and print both serialise the same TestInformation. Only the output route
            // differs.
            if (previewOnly)
            {
                // PrintLayout orientation is always PimUtilities.PrintLayout.Portrait
                doc.ViewPdf(testInfo, PrintLayout.Portrait);
            }
            else
            {
                // PrintLayout orientation is always PimUtilities.PrintLayout.Portrait
                doc.Print(testInfo, PrintLayout.Portrait);
            }
        }

        #endregion

        #region Private

        /// <summary>
        /// Method to convert True to Yes and False to No
        /// </summary>
        /// <returns>Test to Yes or No</returns>
        private string ConvertBoolToYesNo()
        {
            if (this.m_test.Method.TargetInfo.ContainsPseudoTargets)
            {
                return this.GetLocalizedTestInfo("Yes");
            }
            else
            {
                return this.GetLocalizedTestInfo("No");
            }
        }

        /// <summary>
        /// Method to create list of equipment details
        /// </summary>
        /// <param name="test">The intance of Calibration Test Document</param>
        /// <returns>List of equipment details</returns>
        private List<EquipmentDetails> CreateEquipmentDetails(CalibrationTestDocument test)
        {
            List<EquipmentDetails> equipments = new List<EquipmentDetails>();
            foreach (EquipmentItem item in test.Result.Equipment)
            {
                EquipmentDetails equipment = new EquipmentDetails();
                equipment.Name = this.m_stringService.TryGetLocalisedString(item.Kind);
                equipment.Details = new List<NameValuePair>();
                equipment.Details.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblManufacturer"), Value = item.DeviceInfo.Manufacturer });
                string itemModel = string.Empty;
              
                    itemModel = this.m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);
               
                equipment.Details.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblModel"), Value = itemModel });
                equipment.Details.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblSerialNumber"), Value = item.DeviceInfo.SerialNumber });
                // The calibration rows are added only when the item has calibration details. The
                // date uses the short-date pattern of the current thread culture.
                if (item.HasCalibrationDetails)
                {
                    equipment.Details.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblCalibrationDate"), Value = item.CalibrationInfo.CalibrationDate.ToString("d") });
                    equipment.Details.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblCertificateNo"), Value = item.CalibrationInfo.CertificateNumber });
                    equipment.Details.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblOrganization"), Value = item.CalibrationInfo.Organization });
                }

                equipments.Add(equipment);
            }

            return equipments;
        }

        /// <summary>
        /// Method to create list of Name Value pair for Instrument settings
        /// </summary>
        /// <param name="test">The test Document</param>
        /// <param name="dynamicCulture">The dynamic Culture</param>
        /// <returns>List of Name Value pair of Instrument Settings</returns>
        private List<NameValuePair> CreateInstrumentSettings(CalibrationTestDocument test, CultureInfo dynamicCulture)
        {
            List<NameValuePair> instrumentSettings = new List<NameValuePair>();

            foreach (KeyValuePair<string, object> param in test.Method.Instrument.Settings)
            {
                // Measurement settings put the unit symbol in the row name and show the raw
                // quantity, with no change of unit and no resolution formatting.
                if (param.Value is Measurement)
                {
                    Measurement value = (Measurement)param.Value;
                    instrumentSettings.Add(new NameValuePair { Name = GetLocalizedTestInfo(param.Key) + " [" + value.Unit.Symbol + "]", Value = value.Quantity.ToString(dynamicCulture) });
                }
                else
                {
                    // Non-measurement setting values are passed through the resource lookup, so
                    // enum-like values get translated. Text with no translation appears unchanged.
                    instrumentSettings.Add(new NameValuePair { Name = GetLocalizedTestInfo(param.Key), Value = GetLocalizedTestInfo(param.Value.ToString()) });
                }
            }

            return instrumentSettings;
        }

        /// <summary>
        /// Set the multimeter intrument param
        /// </summary>
        /// <param name="param">The parameter that needs the value to be set</param>
        /// <param name="format">The Format for the value</param>
        /// <param name="unit">The unit of the value</param>
        /// <returns>THe measurement object</returns>
        private Measurement CreateMeasurementParam(KeyValuePair<string, object> param, out string format, out IUnit unit)
        {
            Measurement value = (Measurement)param.Value;
            // The resolution sets the number of decimals in a fixed-point format. For example, a
            // resolution of 3 gives "f3", so 12.5 is shown as "12.500".
            format = string.Format("f{0}", value.Resolution);

            // Only dimensions in the unit-change list are converted to the unit the user selected.
            // Any other measurement keeps its stored unit.
            if (this.m_measurementUnitChangeService.IsMesurementInUnitChangeSupportedList(value))
            {
                unit = this.m_measurementUnitChangeService.UnitNameUnitServiceMapping[value.Unit.ParentDimension.Name].Invoke();
            }
            else
            {
                unit = value.Unit;
            }

            return value;
        }

        /// <summary>
        /// method to create list of Name Value pair for software record
        /// </summary>
        /// <param name="test">The test Document</param>
        /// <returns>List of Name Value pair of software record</returns>
        private List<NameValuePair> CreateSoftwareRecord(CalibrationTestDocument test)
        {
            List<NameValuePair> softwareRecords = new List<NameValuePair>();

            // With no software record, an empty list is returned rather than null.
            if (test.SoftwareRecord != null)
            {
                softwareRecords.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblName"), Value = test.SoftwareRecord.Name });
                softwareRecords.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblAuthor"), Value = test.SoftwareRecord.Manufacturer });
                softwareRecords.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblVersion"), Value = test.SoftwareRecord.FormattedVersion });
            }

            return softwareRecords;
        }

        /// <summary>
        /// Method to create list of Name Value pair for Test Parameters
        /// </summary>
        /// <param name="test">The test Document</param>
        /// <param name="parameters">The parameters list</param>
        /// <param name="dynamicCulture">The dynamic culture</param>
        private void CreateTestParameters(CalibrationTestDocument test, List<NameValuePair> parameters, CultureInfo dynamicCulture)
        {
            foreach (KeyValuePair<string, object> param in test.Result.TestParameters)
            {
                double parseValue = 0;
                if (param.Value is Measurement)
                {
                    string format;
                    IUnit localSelectedUnit;
                    Measurement value = this.CreateMeasurementParam(param, out format, out localSelectedUnit);
                    parameters.Add(new NameValuePair { Name = GetLocalizedTestInfo(param.Key), Value = value.ToUnit(localSelectedUnit).Quantity.ToString(format, dynamicCulture) + " " + localSelectedUnit.Symbol });
                }
                else
                {
                    // Non-measurement values are parsed with the invariant culture, then shown in
                    // the display culture. For example, "0.5" shows as "0,5" in a culture that
                    // uses a comma decimal separator. Text that does not parse is treated as a
                    // resource key.
                    if (double.TryParse(param.Value.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out parseValue) == true)
                    {
                        parameters.Add(new NameValuePair { Name = GetLocalizedTestInfo(param.Key), Value = parseValue.ToString(dynamicCulture) });
                    }
                    else
                    {
                        parameters.Add(new NameValuePair { Name = GetLocalizedTestInfo(param.Key), Value = GetLocalizedTestInfo(param.Value.ToString()) });
                    }
                }
            }

            // A dwell of zero is treated as not set, so no row is added for it.
            if (test.Method.Dwell != 0)
            {
                parameters.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblDwell"), Value = test.Method.Dwell.ToString(dynamicCulture) });
            }

            // A null unit marks the overrun as not set, so the row is left out. The same rule
            // applies to the nominal feedrate below.
            if (test.Method.Overrun.Unit != null)
            {
                parameters.Add(new NameValuePair { Name = GetLocalizedTestInfo("LblOverrun") + " [" + test.Method.Overrun.Unit.Symbol + "]", Value = test.Method.Overrun.Quantity.ToString(dynamicCulture) });
            }

            if (test.Method.NominalFeedrate.Unit != null)
            {
                parameters.Add(new NameValuePair { Name = GetLocalizedTestInfo("LblNominalFeedrate") + " [" + test.Method.NominalFeedrate.Unit.Symbol + "]", Value = test.Method.NominalFeedrate.Quantity.ToString(dynamicCulture) });
            }

            this.CreateTriggerMethodParams(test, parameters, dynamicCulture);
        }

        /// <summary>
        /// Method to create list of Name Value pair for Trigger Methods
        /// </summary>
        /// <param name="test">The test Document</param>
        /// <param name="parameters">The list of parameters</param>
        /// <param name="dynamicCulture">The dynamic culture</param>
        private void CreateTriggerMethodParams(CalibrationTestDocument test, List<NameValuePair> parameters, CultureInfo dynamicCulture)
        {
            if (test.Method.TriggerMethod != null)
            {
                foreach (KeyValuePair<string, object> property in test.Method.TriggerMethod.Properties)
                {
                    string value = string.Empty;

                    if (property.Value is Measurement)
                    {
                        var measurementObject = (Measurement)property.Value;
                        // Null measurements are skipped entirely, so they add no row rather than
                        // an empty one.
                        if (measurementObject == Measurement.Null)
                        {
                            continue;
                        }

                        int precision;

                        IUnit targetUnit = SettingsManager.Instance.GetLocalTargetUnit(test, out precision);

                        // Trigger measurements are converted to the local target unit only when
                        // their dimension matches that unit. Otherwise they keep their own unit
                        // and default formatting.
                        if (targetUnit.ParentDimension.Equals(measurementObject.Unit.ParentDimension))
                        {
                            value = measurementObject.ToUnit(targetUnit).ToString(precision, dynamicCulture) + " " + targetUnit.Symbol;
                        }
                        else
                        {
                            value = measurementObject.ToString(dynamicCulture) + " " + measurementObject.Unit.Symbol;
                        }
                    }

                    // Property types other than Measurement, string or double produce a row with
                    // an empty value.
                    if (property.Value is string)
                    {
                        value = this.m_stringService.TryGetLocalisedString(property.Value.ToString());
                    }

                    if (property.Value is double)
                    {
                        value = ((double)property.Value).ToString(dynamicCulture);
                    }

                    parameters.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString(property.Key), Value = value });
                }
            }
        }
        /// <summary>
        /// Method to search the Axis under test from the machine
        /// </summary>
        /// <returns> axis of travel name</returns>
        private string GetAxisOfTravel()
        {
            string axisOfTravel = string.Empty;
            // With a move vector, the first matching axis in list order wins. With no move vector,
            // the first axis is used. If nothing matches, or there are no axes, the result is an
            // empty string.
            if (this.m_test.Method.MoveVector != null && this.m_test.Method.MoveVector.Count > 0)
            {
                foreach (IMachineAxis aAxis in m_test.AxesUnderTest.Axes)
                {
                    if (this.IsAxisOfTravel(aAxis, ref axisOfTravel))
                    {
                            break;
                    }
                }
            }
            else if (this.m_test.AxesUnderTest.Axes.Count > 0)
            {
                axisOfTravel = this.m_test.AxesUnderTest.Axes[0].Name;
            }

            return axisOfTravel;
        }

        /// <summary>
        /// gets the string from our resource dictionary
        /// </summary>
        /// <param name="strValue">the string ID we need to translate</param>
        /// <returns>a string value, empty if we could not find this from our resources</returns>
        private string GetLocalizedTestInfo(string strValue)
        {
            // Lookup rule: an empty key gives an empty string, a key with no translation comes
            // back unchanged, and otherwise the settings-culture string is returned.
            if (!string.IsNullOrEmpty(strValue))
            {
                if (!string.IsNullOrEmpty(this.m_stringService.GetSettingsCultureString(strValue)))
                {
                    return this.m_stringService.GetSettingsCultureString(strValue);
                }
                else
                {
                    return strValue;
                }
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Method to Get the Test comments done by the user
        /// </summary>
        /// <param name="test">contains the comments done by the user</param>
        /// <returns>Test comments resource</returns>
        private string GetTestComments(CalibrationTestDocument test)
        {
            string stand_aloneComments = "";
            // Every loop pass overwrites the result, so only the last qualifying comment in
            // dictionary order reaches the report. With no qualifying comments, the result is an
            // empty string.
            foreach (KeyValuePair<string, string> comment in test.Comments)
            {
                // The Angst conversion marker is kept out of the notes text.
                if (!comment.Key.Equals("AngularToStraightnesConverted"))
                {
                    // The key is matched case-insensitively against "testnotes" by adding an
                    // underscore and lower-casing it. When the Angst flag is set, the Angst note
                    // is appended only if it is not already present in the text.
                    if (("_" + comment.Key.ToLower(CultureInfo.InvariantCulture)).Equals("_testnotes"))
                    {
                        stand_aloneComments = comment.Value;
                        if (IsAngstConvertedData & (!stand_aloneComments.Contains(m_stringService.GetString("LblAngstCommentValue"))))
                        {
                            stand_aloneComments = stand_aloneComments + " ; " + GetLocalizedTestInfo("LblAngstCommentValue");
                        }
                    }
                    else
                    {
                        if (IsAngstConvertedData)
                        {
                            // For keys other than test notes, the Angst note is always appended
                            // here, with no check for whether it is already in the text.
                            stand_aloneComments = comment.Value + " ; " + GetLocalizedTestInfo("LblAngstCommentValue");
                        }
                        else
                        {
                            stand_aloneComments = comment.Value;
                        }
                    }
                }
            }

            return stand_aloneComments;
        }

        /// <summary>
        /// Method to determine the axis of travel from the given axis
        /// </summary>
        /// <param name="axis">the axis from which a is to be found</param>
        /// <param name="axisOftravel">the axis of travel is assigned as the aixs definition matches with move vector definition</param>
        /// <returns>whether the given axis is a axis of travel</returns>
        private bool IsAxisOfTravel(IMachineAxis axis, ref string axisOftravel)
        {
            bool firstMatch = true;
            // An axis with no definition counts as a match, so it becomes the axis of travel if it
            // is reached before any axis whose definition matches.
            if (axis.Definition != null)
            {
                int count = axis.Definition.Count;
                // Vectors of different lengths never match, whatever their values are.
                if(count != this.m_test.Method.MoveVector.Count)
                {
                    firstMatch=false;
                }
                else
                {
                    for (int i = 0; i < count; i++)
                    {
                        // Axis components must match the move vector exactly: any difference
                        // larger than the smallest positive double counts as a mismatch. For
                        // example, 1.0 and 0.9999999 do not match.
                        if (Math.Abs(axis.Definition[i] - this.m_test.Method.MoveVector[i]) > Double.Epsilon)
                        {
                            firstMatch = false;
                            break;
                        }
                    }
                }
            }

            if (firstMatch)
            {
                axisOftravel = axis.Name;
                return true;
            }

            return false;
        }

        /// <summary>
        /// the test to print
        /// </summary>
        /// <param name="test">The test to be serialized</param>
        /// <returns>The resultant test information</returns>
        private TestInformation SerialiseTest(CalibrationTestDocument test)
        {
            CultureInfo dynamicCulture = SettingsManager.Instance.GetCurrentCulture();

            List<NameValuePair> parameters = new List<NameValuePair>();
            // The member lists are cleared first, because they persist between calls on the same
            // instance and would otherwise collect duplicate rows.
            this.m_testInformationList.Clear();
            this.m_testNotes.Clear();
            this.m_machineInformationList.Clear();
            this.m_testMethodList.Clear();
            // Test information must be set before the machine information and the method rows,
            // because each of these appends to its own list in report order.
            this.SetTestInformationDetails();
            this.SetMachineInformation();
            // Flatness tests have no test-method section, so the method list stays empty for them.
            if (!test.Channels.ContainsKey("Flatness"))
            {
                this.SetTestMethod();
            }

            this.CreateTestParameters(test, parameters, dynamicCulture);
            List<NameValuePair> instrumentSettings = this.CreateInstrumentSettings(test, dynamicCulture);
            List<EquipmentDetails> equipments = this.CreateEquipmentDetails(test);
            List<NameValuePair> softwareRecords = this.CreateSoftwareRecord(test);
            List<string> axesConfiguration = new List<string>();
            foreach (IMachineAxis axis in test.AxesUnderTest.Axes)
            {
                // Each axis is described by its name and its localised kind, followed by each
                // definition component in brackets. For example: "X Linear [1][0][0]".
                string axisDetail = axis.Name + " " + GetLocalizedTestInfo(axis.Kind) + " ";
                if (axis.Definition != null)
                {
                    foreach (double axisDef in axis.Definition)
                    {
                        axisDetail = axisDetail + "[" + axisDef.ToString(dynamicCulture) + "]";
                    }
                }

                axesConfiguration.Add(axisDetail);
            }

            TestInformation testInfo = new TestInformation
            {
                Name = test.Name,
                TestInformationList = this.m_testInformationList,
                TestNotes = this.TestNotesValue,

                // Test notes not consider as null
                CommentExistence = !string.IsNullOrEmpty(this.TestNotesValue),
                MachineInformationList = this.m_machineInformationList,
                TestMethodList = this.m_testMethodList,
                AxesConfiguration = axesConfiguration,
                InstrumentSettings = instrumentSettings,
                SoftwareInformation = softwareRecords,
                TestParameters = parameters,
               
                Equipments = equipments,
                Tags = test.Tags as List<string>
            };

            string assemblyPath = AssemblyInformationProvider.GetApplicationPath();
            testInfo.LogoPath = assemblyPath + @"\logo.gif";
            testInfo.CompanyLogo = SettingsManager.Instance.LogoPath;
            // The print date uses the short-date pattern of the current thread culture, not the
            // display culture used elsewhere.
            testInfo.PrintDate = DateTime.Now.ToShortDateString();
            testInfo.ApplicationNameVersion = AssemblyInformationProvider.GetApplicationPath();

            return testInfo;
        }

        /// <summary>
        /// Set the Machine information
        /// </summary>
        private void SetMachineInformation()
        {
            this.m_machineInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblName"), Value = m_test.AxesUnderTest.Machine.Name });
            this.m_machineInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblSerialNumber"), Value = m_test.AxesUnderTest.Machine.SerialNumber });
            this.m_machineInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblAxisUnderTest"), Value = this.GetAxisOfTravel() });
        }
        
        /// <summary>
        /// Set the Targets
        /// </summary>
        /// <param name="targets">The target information</param>
        /// <param name="localTargetUnit">The local Target unit</param>
        /// <param name="targetRes">Target Resolution</param>
        /// <param name="dynamicCulture">The cultureInfo of the data displayed</param>
        /// <returns>String details of target</returns>
        private string SetTargets(string targets, IUnit localTargetUnit, int targetRes, CultureInfo dynamicCulture)
        {
            // With pseudo targets, the target list is not built. Only a yes or no row is added,
            // and the text passed in comes back unchanged.
            if (m_test.Method.TargetInfo.ContainsPseudoTargets)
            {
                this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("PseudoTargets"), Value = this.ConvertBoolToYesNo() });
            }
            else
            {
                for (int i = 0; i < m_test.Method.TargetInfo.Targets.Count; ++i)
                {
                    Measurement target = m_test.Method.TargetInfo.Targets[i];
                    targets += target.ToUnit(localTargetUnit).ToString(targetRes, dynamicCulture);
                    // Targets are separated by single spaces, with no trailing space. For example,
                    // three targets give "0.000 100.000 200.000".
                    if (i < m_test.Method.TargetInfo.Targets.Count - 1)
                    {
                        targets += " ";
                    }
                }
            }

            return targets;
        }

        /// <summary>
        /// Method to set Test Information Details
        /// </summary>
        private void SetTestInformationDetails()
        {
            // The method title is used when there is one, and the test name otherwise.
            if (this.m_test.Method.Title != null)
            {
                this.m_testInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblTitle"), Value = this.m_test.Method.Title });
            }
            else
            {
                this.m_testInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblTitle"), Value = this.m_test.Name });
            }

            m_testInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblOperator"), Value = this.m_test.Result.Operator });
            m_testInformationList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblDate"), Value = this.m_test.Date.ToString(SettingsManager.Instance.DateTimeFormat) });
            try
            {
                // With no recorded capture times, ElementAt(0) throws and both the start and stop
                // rows are left out of the report; the empty catch makes that the expected
                // outcome, not an error.
                this.m_testInformationList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTestStartTime"), Value = TestInformationPrintService.m_captureTimeInOrder.ElementAt(0).ToString(SettingsManager.Instance.DateTimeFormat) });
                // The stop time is the last element of the ascending sort, so it is the latest
                // capture across all runs and channels, not the last capture of the last run. Each
                // Count and ElementAt call re-runs the deferred OrderBy over the captured list.
                this.m_testInformationList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblTestStopTime"), Value = TestInformationPrintService.m_captureTimeInOrder.ElementAt(TestInformationPrintService.m_captureTimeInOrder.Count() - 1).ToString(SettingsManager.Instance.DateTimeFormat) });
            }
            catch
            {
                //Catching the capture time related exception here no need to log the exception. 
            }
          
            foreach (KeyValuePair<string, string> comment in this.m_test.Comments)
            {
                // Comment keys are lower-cased and prefixed with an underscore to form the
                // resource key. For example, "TestNotes" becomes "_testnotes".
                string key = "_" + comment.Key.ToLower(CultureInfo.InvariantCulture);
                this.m_testNotes.Add(new NameValuePair { Name = this.GetLocalizedTestInfo(key), Value = comment.Value });
            }
        }

        /// <summary>
        /// Method to set Test Method
        /// </summary>
        private void SetTestMethod()
        {
            string first = "0";
            string last = "0";
            string targets = string.Empty;
            string standard = string.Empty;
            string travelDirection = string.Empty;

            int targetRes;

            IUnit localTargetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out targetRes);
            CultureInfo dynamicCulture = SettingsManager.Instance.GetCurrentCulture();

            var strUnit = localTargetUnit.Symbol;

            // With no targets, the first and last targets both show as "0" in the local target
            // unit.
            if (m_test.Method.TargetInfo.NumberOfTargets > 0)
            {
                Measurement measurement1 = this.m_test.Method.TargetInfo.Targets[0];
                first = measurement1.ToUnit(localTargetUnit).ToString(targetRes, dynamicCulture);
                // The last target is indexed with NumberOfTargets, so that count must not be
                // larger than the length of the Targets list.
                Measurement measurement2 = this.m_test.Method.TargetInfo.Targets[this.m_test.Method.TargetInfo.NumberOfTargets - 1];
                last = measurement2.ToUnit(localTargetUnit).ToString(targetRes, dynamicCulture);
            }

            if (this.m_test.Method.Standard != null)
            {
                standard = this.m_test.Method.Standard.ToString();
            }

            travelDirection = GetLocalizedTestInfo("RunTypeUnidirectional");
            if (this.m_test.Method.TargetInfo.IsBidirectional)
            {
                travelDirection = GetLocalizedTestInfo("RunTypeBidirectional");
            }

            targets = SetTargets(targets, localTargetUnit, targetRes, dynamicCulture);

            if (!string.IsNullOrEmpty(standard))
            {
                this.m_testMethodList.Add(new NameValuePair { Name = GetLocalizedTestInfo("LblTargetSpecification"), Value = standard });
            }

            // The sequence kinds are localised through keys formed by an underscore and the
            // lower-case enum name.
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblTargetSequence"), Value = this.GetLocalizedTestInfo("_" + this.m_test.Method.TargetInfo.TargetSequenceKind.ToString().ToLower(CultureInfo.InvariantCulture)) });
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblRunSequence"), Value = this.GetLocalizedTestInfo("_" + this.m_test.Method.TargetInfo.RunSequenceKind.ToString().ToLower(CultureInfo.InvariantCulture)) });
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("RunType"), Value = travelDirection });
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblFirstTarget"), Value = first + " " + strUnit });
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblLastTarget"), Value = last + " " + strUnit });

            if (!m_test.Method.TargetInfo.ContainsPseudoTargets)
            {
                this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblTargets") + " [" + strUnit + "]", Value = targets });
            }

            // Counts are formatted with the invariant culture, so they never pick up
            // culture-specific digits or grouping.
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblTargetsPerRun"), Value = m_test.Method.TargetInfo.NumberOfTargets.ToString(CultureInfo.InvariantCulture) });
            this.m_testMethodList.Add(new NameValuePair { Name = this.GetLocalizedTestInfo("LblNoOfRuns"), Value = m_test.Method.TargetInfo.NumberOfRuns.ToString(CultureInfo.InvariantCulture) });

            // Average Period
            try
            {
                // An averaging period that cannot be formatted raises InvalidOperationException,
                // and then the row is simply left out.
                string name = m_test.Method.AveragingPeriod.ToString(CultureInfo.InvariantCulture);
                string symbol = m_test.Method.AveragingPeriod.Unit.Symbol;
                this.m_testMethodList.Add(new NameValuePair { Name = this.m_stringService.TryGetLocalisedString("LblAveragingPeriod"), Value = name + " " + symbol });
            }
            catch (System.InvalidOperationException)
            {
            }
        }

        #endregion
    }
}
