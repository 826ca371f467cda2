using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using Meltazo.Calibration.Valrevia.Persistence.Properties;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    /// <summary>
    /// Defines the XLDocumentFormatter
    /// </summary>
    public abstract class XLDocumentFormatterBase
    {
        #region Constants

        /// <summary>Version number for formatter.</summary>
        protected const int VersionCode = 100;
        /// <summary>String containing zero length for a null deviation.</summary>
        protected const string NullDeviation = "-100000000000000000000.000";
        /// <summary>String containing zero length for a null target.</summary>
        protected const string NullTarget = "";
        /// <summary>String to represent undefined deviation.</summary>
        protected const string UndefinedDeviation = "0.0000";
        
        #endregion Constants

        #region Public Interface

        /// <summary>
        /// Deserializes a previously serialized XL test document.
        /// </summary>
        /// <param name="serializationStream">The stream containing the XML to read from.</param>
        /// <returns>The test document populated from the serialization stream.</returns>
        public abstract ITestDocument Deserialize(Stream serializationStream);

        /// <summary>
        /// Deserializes a previously serialized XL test document.
        /// </summary>
        /// <param name="serializationStream">The stream containing the XML to read from.</param>
        /// <param name="e">The encoding of the data in the stream.</param>
        /// <returns>The test document populated from the serialization stream.</returns>
        public abstract ITestDocument Deserialize(Stream serializationStream, Encoding e);
        /// <summary>
        /// Deserializes a previously serialized XL test document.
        /// </summary>
        /// <param name="serializationStream">The stream containing the XML to read from.</param>
        /// <param name="name">The Name of the data in the stream.</param>
        /// <returns>The test document populated from the serialization stream.</returns>
        public abstract ITestDocument Deserialize(Stream serializationStream, string name);
        /// <summary>
        /// Deserializes a previously serialized XL test document.
        /// </summary>
        /// <param name="serializationStream">The stream containing the XML to read from.</param>
        /// <param name="e">The encoding of the data in the stream.</param>
        /// <param name="name">The Name of the data in the stream.</param>
        /// <returns>The test document populated from the serialization stream.</returns>
        public abstract ITestDocument Deserialize(Stream serializationStream, Encoding e, string name);

        /// <summary>
        /// Serializes the test document and writes it to the given stream.
        /// </summary>
        /// <param name="serializationStream">The stream to write the XML to.</param>
        /// <param name="document">The XL test document to serialize.</param>
        public abstract void Serialize(Stream serializationStream, ITestDocument document);

        #endregion Public Interface

        #region Protected Interface

        #region Properties

        /// <summary>
        /// Gets or sets the encoding.
        /// </summary>
        /// <value>The encoding.</value>
        protected Encoding Encoding { get; set; }

        /// <summary>
        /// Gets or sets the machine service.
        /// </summary>
        /// <value>The machine service.</value>
        protected IMachineRepository MachineService { get; set; }

        /// <summary>
        /// Gets or sets the unit service.
        /// </summary>
        /// <value>The unit service.</value>
        protected IUnitService UnitService { get; set; }

        /// <summary>
        /// Gets or sets the type of the file.
        /// </summary>
        /// <value>The type of the file.</value>
        protected string FileType { get; set; }
        /// <summary>
        /// Gets or sets the owner.
        /// </summary>
        /// <value>The owner.</value>
        protected string Owner { get; set; }
        /// <summary>
        /// Gets or sets the analysis standard.
        /// </summary>
        /// <value>The analysis standard.</value>
        protected string AnalysisStandard { get; set; }
        /// <summary>
        /// Gets or sets the test standard.
        /// </summary>
        /// <value>The test standard.</value>
        protected string TestStandard { get; set; }
        /// <summary>
        /// Gets or sets the version.
        /// </summary>
        /// <value>The version.</value>
        protected Version Version { get; set; }
        /// <summary>
        /// Gets or sets the run count.
        /// </summary>
        /// <value>The run count.</value>
        protected int RunCount { get; set; }

        /// <summary>
        /// Gets or sets the user text.
        /// </summary>
        /// <value>The user text.</value>
        protected IDictionary<string, string> UserText { get; set; }

        protected IDictionary<string, string> InstrumentSettings { get; set; }

        /// <summary>
        /// Gets or sets the target count.
        /// </summary>
        /// <value>The target count.</value>
        protected int TargetCount { get; set; }

        /// <summary>
        /// Gets or sets the targets.
        /// </summary>
        /// <value>The targets.</value>
        protected IList<double> Targets { get; set; }

        /// <summary>
        /// Gets or sets the flags.
        /// </summary>
        /// <value>The flags.</value>
        protected IList<int> Flags { get; set; }

        /// <summary>
        /// Gets or sets the kind of the target sequence.
        /// </summary>
        /// <value>The kind of the target sequence.</value>
        protected TargetSequenceKind TargetSequenceKind { get; set; }

        /// <summary>
        /// Gets or sets the kind of the run sequence.
        /// </summary>
        /// <value>The kind of the run sequence.</value>
        protected RunSequenceKind RunSequenceKind { get; set; }

        /// <summary>
        /// Gets or sets the target unit.
        /// </summary>
        /// <value>The target unit.</value>
        protected IUnit TargetUnit { get; set; }

        /// <summary>
        /// Gets or sets the name of the measuring instrument.
        /// </summary>
        /// <value>The name of the measuring instrument.</value>
        protected string MeasuringInstrumentName { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        protected string Name { get; set; }

        /// <summary>
        /// Gets or sets the measurement unit.
        /// </summary>
        /// <value>The measurement unit.</value>
        protected IUnit MeasurementUnit { get; set; }

        protected RTFileParser Parser { get; set; }

        protected bool PseudoTargetsAdded { get; set; }

        protected double SingleTargetPosition { get; set; }

        #endregion Properties     

        #region Methods

        /// <summary>
        /// Gets the direction.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <param name="devList">The dev list.</param>
        /// <param name="targetSet">The target set.</param>
        /// <param name="prevTarget">The prev target.</param>
        /// <param name="targetNum">The target num.</param>
        /// <param name="targCount">The targ count.</param>
        /// <param name="direction">The direction.</param>
        /// <returns>returned .</returns>
        protected static ApproachDirectionKind GetApproachDirection(ITestMethod method, IEnumerable<XElement> devList, int targetSet, double prevTarget, int targetNum, int targCount, ApproachDirectionKind direction)
        {
            // Only the second target set derives its direction from data; the direction passed in
            // is returned unchanged unless one of the two comparisons below sets PositiveApproach.
            // Nothing here ever sets a negative approach, so a caller that wants a reset must pass
            // it in.
            if (targetSet == 1)
            {
                // With no targets counted yet, the previous set's target is unknown and the
                // incoming direction is kept.
                if (targCount > 0)
                {
                    // mark the direction as up or down depending on the previous target 
                    // if the target was not prev targ then this is down and will remain down.
                    int targIndex = int.Parse((devList.ElementAt(1).Value.Split(new[] { ' ', '\t' }).Where(
                                                               token => token.Length > 0).ElementAt(1))) - 1;
                    // The target index is taken from the second whitespace-separated token of the
                    // second deviation element, converted from 1-based to 0-based. For example, a
                    // line "3 5 0.012" gives index 4. This throws if devList has fewer than two
                    // elements, the line has fewer than two tokens, or the token is not an
                    // integer.
                    double prevTargetInPreviousSet = method.TargetInfo.Targets[targIndex].Quantity;
                    // targetNum is 1-based, so targetNum 1 reads Targets[0]. A targetNum of 0 or
                    // above the target count throws.
                    if (method.TargetInfo.Targets[targetNum - 1].Quantity > prevTargetInPreviousSet)
                    {
                        direction = ApproachDirectionKind.Forward;
                    }
                }
            }
            else if (prevTarget < method.TargetInfo.Targets[targetNum - 1].Quantity)
            {
                direction = ApproachDirectionKind.Forward;
            }

            return direction;
        }

        /// <summary>
        /// Parses the env reading list.
        /// </summary>
        /// <param name="timeStampList">The time stamp list.</param>
        /// <param name="fieldValue">The field value.</param>
        /// <param name="unit">The unit.</param>
        /// <returns></returns>
        protected static List<ChannelReading> ParseEnvReadingList(List<DateTime> timeStampList, string fieldValue, IUnit unit)
        {
            // Splitting on both space and quote would leave empty tokens between adjacent
            // delimiters. Those are removed, so each reading keeps its position relative to the
            // timestamp list.
            string[] readings = fieldValue.Split(m_splitTokens, StringSplitOptions.RemoveEmptyEntries);
            List<ChannelReading> channelReadingList = new List<ChannelReading>();
            int timestampIdx = 0;
            foreach (var s in readings)
            {
                // Readings beyond the number of timestamps are dropped, so the result never has
                // more entries than timeStampList.
                if (timestampIdx > timeStampList.Count - 1)
                {
                    break;
                }
                double d = 0;
                // Values are parsed with the "en" culture so that '.' is always the decimal
                // separator, whatever the machine's culture is. A token that does not parse is
                // skipped, but its timestamp slot is still used.
                if (double.TryParse(s, NumberStyles.Float, CultureInfo.GetCultureInfo("en"), out d))
                {
                    // The sensor reading index is always 0. Readings are told apart only by their
                    // timestamp.
                    ChannelReading reading = new ChannelReading
                    {
                        Value = new SensorReading<Measurement>(new Measurement(d, unit), 0),
                        TimeStamp = timeStampList[timestampIdx]
                    };
                    channelReadingList.Add(reading);
                }
                // The index advances for every token, whether or not it parsed, to keep readings
                // aligned with their timestamps.
                timestampIdx++;
            }
            return channelReadingList;
        }

        /// <summary>
        /// Sets the standard.
        /// </summary>
        /// <param name="method">The method.</param>
        protected void SetStandard(ITestMethod method)
        {
            // With no test standard in the file, method.Standard is left as it was.
            if (string.IsNullOrEmpty(TestStandard))
                return;

            // The StandardRecord type converter parses the standard text with the invariant
            // culture. Text it cannot convert makes it throw.
            var conv = TypeDescriptor.GetConverter(typeof(StandardRecord));
            method.Standard = (StandardRecord)conv.ConvertFromInvariantString(TestStandard);
        }

        /// <summary>
        /// Determines whether [is test bidirectional].
        /// </summary>
        /// <returns>
        ///   <c>true</c> if [is test bidirectional]; otherwise, <c>false</c>.
        /// </returns>
        protected bool IsTestBidirectional()
        {
            // Flags[1] holds the bi-/uni-directional flag, where 0 means bidirectional. This
            // requires Flags to be read first; ReadFlagsField guarantees at least four entries.
            return Flags[1] == 0;
        }

        /// <summary>
        /// Populates the software record.
        /// </summary>
        /// <param name="document">The document.</param>
        protected void PopulateSoftwareRecord(CalibrationTestDocument document)
        {
            // m_equipmentName and m_formattedVersion are set by ReadHeaderSection and
            // ReadVersionField. Before those run, the record gets "Laser10" and an empty version.
            document.SoftwareRecord = new SoftwareRecord(Owner, m_equipmentName, m_formattedVersion);
        }

        /// <summary>
        /// Populates the test parameters.
        /// </summary>
        /// <param name="tr">The tr.</param>
        protected void PopulateTestParameters(TestResult tr)
        {
            // Parameters from the test results section are added first, so SingleTargetPosition is
            // appended after them.
            GetTestParamForTestResults(tr);
            if (PseudoTargetsAdded)
            {
                // Flags[0] holds the unit code. For any value other than 0, 1 or 2 the unit stays
                // null, and the measurement is created with a null unit.
                IUnit singleTargetPositionUnit = null;
                switch (Flags[0])
                {
                    case 0://Millimetres
                        singleTargetPositionUnit = UnitService.FindUnit("millimetres", "UT_LENGTH");
                        break;
                    case 1://Inches
                        singleTargetPositionUnit = UnitService.FindUnit("inches", "UT_LENGTH");
                        break;
                    case 2://Degrees
                        singleTargetPositionUnit = UnitService.FindUnit("degrees", "UT_ANGLE");
                        break;
                }
                // This is only reached for single-target tests, where the real position was
                // replaced by the sequence 1..n. The original position is stored here so it is not
                // lost.
                tr.TestParameters.Add(new KeyValuePair<string, dynamic>("SingleTargetPosition", new Measurement(SingleTargetPosition, singleTargetPositionUnit)));
            }
        }
        /// <summary>
        /// Populates the instrument.
        /// </summary>
        /// <param name="method">The method.</param>
        protected void PopulateInstrument(ITestMethod method)
        {
            // The named fields are read and removed from InstrumentSettings first. That way only
            // the remaining, unnamed settings are copied into the instrument's settings dictionary
            // below.
            PopulateNominalFeedrate(method);
            PopulateOverrun(method);
            PopulateTriggerMethod(method);
            // Existing keys are overwritten, so values from the file win over any defaults already
            // present on the instrument.
            foreach (var kvp in InstrumentSettings)
            {
                if (method.Instrument.Settings.ContainsKey(kvp.Key))
                {
                    method.Instrument.Settings[kvp.Key] = kvp.Value;
                }
                else
                {
                    method.Instrument.Settings.Add(kvp.Key, kvp.Value);
                }

            }
        }
        /// <summary>
        /// Populates the trigger method.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected void PopulateTriggerMethod(ITestMethod method)
        {
            // Each of these calls removes the key it consumes, so running one twice on the same
            // settings finds nothing the second time.
            PopulateTriggerMode(method);
            PopulateTriggerStability(method);
            PopulateTriggerWidth(method);
            PopulateTriggerDwell(method);
        }
        /// <summary>
        /// Populates the trigger mode.
        /// </summary>
        /// <param name="method">The method.</param>
        protected void PopulateTriggerMode(ITestMethod method)
        {
            // Settings with a trigger mode key are moved onto the method and removed, so they are
            // not copied again as a generic instrument setting.
            if (InstrumentSettings.ContainsKey(Resources.Field_TriggerMode))
            {
                method.TriggerMethod.TriggerMode = InstrumentSettings[Resources.Field_TriggerMode];
                InstrumentSettings.Remove(Resources.Field_TriggerMode);
            }
        }
        /// <summary>
        /// Populates the trigger dwell.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected void PopulateTriggerDwell(ITestMethod method)
        {
            if (InstrumentSettings.ContainsKey(Resources.Field_TriggerDwell))
            {
                double dwell;
                // Dwell is stored as a bare number, with no unit attached, unlike width and
                // stability. A value that does not parse with the invariant culture aborts the
                // whole read with InvalidDataException.
                if (!double.TryParse(InstrumentSettings[Resources.Field_TriggerDwell], NumberStyles.Float, CultureInfo.InvariantCulture, out dwell))
                {
                    throw new InvalidDataException();
                }
                // Only the concrete TriggerMethod type has a settable dwell. For any other
                // implementation the value is dropped, but the key is still removed.
                var trigger = method.TriggerMethod as TriggerMethod;
                if (trigger != null)
                {
                    trigger.TriggerDwell = dwell;
                }
                InstrumentSettings.Remove(Resources.Field_TriggerDwell);
            }
        }
        /// <summary>
        /// Populates the trigger width.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected void PopulateTriggerWidth(ITestMethod method)
        {
            if (InstrumentSettings.ContainsKey(Resources.Field_TriggerWidth))
            {
                double width;
                if (!double.TryParse(InstrumentSettings[Resources.Field_TriggerWidth], NumberStyles.Float, CultureInfo.InvariantCulture, out width))
                {
                    throw new InvalidDataException();
                }
                // Trigger width is always taken as millimetres, whatever the test's unit flag
                // says.
                IUnit trigUnit = UnitService.FindUnit("millimetres", "UT_LENGTH");
                var trigger = method.TriggerMethod as TriggerMethod;
                if (trigger != null)
                {
                    trigger.TriggerWidth = new Measurement(width, trigUnit);
                }
                InstrumentSettings.Remove(Resources.Field_TriggerWidth);
            }
        }
        /// <summary>
        /// Populates the trigger stability.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected void PopulateTriggerStability(ITestMethod method)
        {
            if (InstrumentSettings.ContainsKey(Resources.Field_TriggerStability))
            {
                double stability;
                if (!double.TryParse(InstrumentSettings[Resources.Field_TriggerStability], NumberStyles.Float, CultureInfo.InvariantCulture, out stability))
                {
                    throw new InvalidDataException();
                }
                // Trigger stability is always taken as millimetres, whatever the test's unit flag
                // says.
                IUnit trigUnit = UnitService.FindUnit("millimetres", "UT_LENGTH");
                var trigger = method.TriggerMethod as TriggerMethod;
                if (trigger != null)
                {
                    trigger.TriggerStability = new Measurement(stability, trigUnit);
                }
                InstrumentSettings.Remove(Resources.Field_TriggerStability);
            }
        }
        /// <summary>
        /// Populates the overrun.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected void PopulateOverrun(ITestMethod method)
        {
            if (InstrumentSettings.ContainsKey(Resources.Field_Overrun))
            {
                double or;
                if (!double.TryParse(InstrumentSettings[Resources.Field_Overrun], NumberStyles.Float, CultureInfo.InvariantCulture, out or))
                {
                    throw new InvalidDataException();
                }
                // Overrun is always taken as millimetres, even for inch or angular tests.
                IUnit orUnit = UnitService.FindUnit("millimetres", "UT_LENGTH");
                method.Overrun = new Measurement(or, orUnit);
                InstrumentSettings.Remove(Resources.Field_Overrun);
            }
        }
        /// <summary>
        /// Populates the nominal feedrate.
        /// </summary>
        /// <param name="method">The method.</param>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected void PopulateNominalFeedrate(ITestMethod method)
        {
            if (InstrumentSettings.ContainsKey(Resources.Field_Feedrate))
            {
                double feedRate;
                if (!double.TryParse(InstrumentSettings[Resources.Field_Feedrate], NumberStyles.Float, CultureInfo.InvariantCulture, out feedRate))
                {
                    throw new InvalidDataException();
                }
                // Feedrate is always taken as millimetres per minute.
                IUnit trigUnit = UnitService.FindUnit("millimetres_per_minute", "UT_FEEDRATE");
                method.NominalFeedrate = new Measurement(feedRate, trigUnit);
                InstrumentSettings.Remove(Resources.Field_Feedrate);
            }
        }

        /// <summary>
        /// Populates the date.
        /// </summary>
        /// <param name="document">The document.</param>
        protected void PopulateDate(CalibrationTestDocument document)
        {
            // The date is the third user text entry, found by position rather than by key. Fewer
            // than three entries leaves document.Date unchanged.
            if ((UserText == null) || (UserText.Count <= 2))
            {
                return;
            }

            // Dictionary enumeration order is used as the file order here. ReadUserTextSection
            // only ever adds entries, so they come out in insertion order.
            string str = UserText.Values.ElementAt(2);
            document.Date = ParserUtility.GetDateTime(str);
        }

        /// <summary>
        /// Populates the user info.
        /// </summary>
        /// <param name="result">The result.</param>
        protected void PopulateUserInfo(TestResult result)
        {
            if (result != null)
            {
                result.Operator = GetUserText(ParserConstants.OperatorName);
            }
        }

        /// <summary>
        /// Sets the title.
        /// </summary>
        /// <param name="method">The method.</param>
        protected void SetTitle(ITestMethod method)
        {
            method.Title = GetUserText(ParserConstants.Title);
        }

        /// <summary>
        /// Populates the machine definition.
        /// </summary>
        /// <param name="test">The test.</param>
        protected void PopulateMachineDefinition(ITestDocument test)
        {
            string axisName = GetUserText(ParserConstants.AxisName);
            string machineName = GetUserText(ParserConstants.MachineName);
            string location = GetUserText(ParserConstants.Location);
            string serialNumber = GetUserText(ParserConstants.SerialNumber);
            test.AxesUnderTest.Machine = new MachineInfo(machineName, serialNumber, location);
            // The axis kind is always "Linear", even when the unit flag marks an angular test.
            test.AxesUnderTest.Axes.Add(new MachineAxis { Name = axisName, Kind = "Linear" });
        }

        /// <summary>
        /// Populates the comments.
        /// </summary>
        /// <param name="method">The method.</param>
        protected void PopulateComments(ITestDocument method)
        {
            // The first seven user text entries hold fixed fields read by position through
            // ParserConstants. Every entry from index 7 onward is treated as a free comment.
            for (int i = 7; i < UserText.Count; ++i)
            {
                KeyValuePair<string, string> kvp = UserText.ElementAt(i);
                // An existing comment with the same key is overwritten rather than duplicated.
                method.Comments[kvp.Key] = TranslateComment(kvp.Value);
            }
        }

        /// <summary>
        /// Gets the user text.
        /// </summary>
        /// <param name="tag">The tag.</param>
        /// <returns></returns>
        protected string GetUserText(ParserConstants tag)
        {
            string str = "";
            // The enum value of the tag is the position of the entry in the user text. A missing
            // section or a short list yields an empty string rather than an exception.
            int userTextIdx = (int)tag;
            if ((UserText != null) && (UserText.Count >= userTextIdx + 1))
            {
                str = UserText.ElementAt(userTextIdx).Value;
            }
            return str;
        }

        /// <summary>
        /// Translates the comment.
        /// </summary>
        /// <param name="comment">The comment.</param>
        /// <returns></returns>
        protected string TranslateComment(string comment)
        {
            // The file encodes line breaks as "<br/>". They are turned back into the platform
            // newline.
            return comment.Replace("<br/>", Environment.NewLine);
        }

        /// <summary>
        /// Reads the header section.
        /// </summary>
        protected void ReadHeaderSection()
        {
            // The version must be read before the equipment name is chosen. The three checks below
            // run in order, so the last match wins.
            FileType = ReadFileTypeField();
            Owner = ReadOwnerField();
            Version = ReadVersionField();
            // The version's major number picks the equipment: below 20 is "Laser10", 20 to 100 is
            // "LaserXL", and 101 or more is "RotaryXL". For example, V101.2 gives "RotaryXL".
            if(Version.Major >= 20)
            {
                m_equipmentName = "LaserXL";
            }
            if(Version.Major >= 101)
            {
                m_equipmentName = "RotaryXL";
            }
            if(Version.Major < 20)
            {
                m_equipmentName = "Laser10";
            }
        }

        /// <summary>
        /// Reads the target section.
        /// </summary>
        protected void ReadTargetDataSection()
        {
            AnalysisStandard = ReadAnalysisStandardField();
            TestStandard = ReadTestStandardField();
            // The target count must be read before the targets, because ReadTargetsField checks
            // the parsed values against it. Flags come last and may be applied to a targets list
            // that was already replaced by pseudo targets.
            TargetCount = ReadTargetCountField();
            RunSequenceKind = ReadRunSequenceKindField();
            TargetSequenceKind = ReadTargetSequenceKindField();
            Targets = ReadTargetsField();
            Flags = ReadFlagsField();
        }

        /// <summary>
        /// Reads the dynamic target section.
        /// </summary>
        protected void ReadDynamicTargetDataSection()
        {
            AnalysisStandard = ReadAnalysisStandardField();
            TestStandard = ReadTestStandardField();
            // In the dynamic variant the count is always 0 and the target list is always empty.
            // ReadTargetsField, with its count check, is never used on this path.
            TargetCount = ReadDynamicTargetCountField();
            RunSequenceKind = ReadRunSequenceKindField();
            TargetSequenceKind = ReadTargetSequenceKindField();
            Targets = ReadDynamicTargetsField();
            Flags = ReadFlagsField();
        }

        /// <summary>
        /// Reads the instrument settings.
        /// </summary>
        protected void ReadInstrumentSettings()
        {
            string name = ReadInstrumentNameField();
            if (!String.IsNullOrEmpty(name))
            {
                MeasuringInstrumentName = name;
            }
            var settings = new Dictionary<string, string>();
            // The instrument name field belongs to this section too. It is kept out of the generic
            // settings because it is stored separately in MeasuringInstrumentName.
            foreach (var e in Parser.FindFields(Resources.SectionHeader_InstrumentSettings))
            {
                var key = RTFileParser.ElementName(e);
                // A field with no value is stored as an empty string, never null.
                var val = RTFileParser.FindValue(e) ?? string.Empty;
                if (key.CompareTo(Resources.Field_InstrumentName) != 0)
                {
                    // A repeated key in this section makes Dictionary.Add throw ArgumentException.
                    settings.Add(key, val);
                }
            }
            InstrumentSettings = settings;
        }
        /// <summary>
        /// Reads the dynamic target count field.
        /// </summary>
        /// <returns></returns>
        protected int ReadDynamicTargetCountField()
        {
            return 0;
        }

        /// <summary>
        /// Reads the dynamic targets field.
        /// </summary>
        /// <returns></returns>
        protected IList<double> ReadDynamicTargetsField()
        {
            return new List<double>();
        }

        /// <summary>
        /// Reads the runs section.
        /// </summary>
        protected void ReadRunsSection()
        {
            RunCount = ReadRunCountField();
        }

        /// <summary>
        /// Reads the user text section.
        /// </summary>
        protected void ReadUserTextSection()
        {
            // User text is matched by position elsewhere, so every field must keep its slot,
            // duplicates included.
            var settings = new Dictionary<string, string>();
            int i = 0;
            foreach (var e in Parser.FindFields(Resources.SectionHeader_UserText))
            {
                var key = RTFileParser.ElementName(e);
                var val = RTFileParser.FindValue(e) ?? string.Empty;
                // A repeated key gets its position appended, for example a second "Note" at
                // position 9 becomes "Note 9". This keeps the entry count equal to the field
                // count. It still throws if that suffixed key already exists.
                if (settings.ContainsKey(key))
                    settings.Add(key + " " + i, val);
                else
                    settings.Add(key, val);
                i = i + 1;
            }
            UserText = settings;
        }

        /// <summary>
        /// Reads the type of the file.
        /// </summary>
        /// <returns></returns>
        protected string ReadFileTypeField()
        {
            return Parser.FindValue(Resources.SectionHeader_Header, Resources.Field_HeaderFileType);
        }

        /// <summary>
        /// Reads the owner.
        /// </summary>
        /// <returns></returns>
        protected string ReadOwnerField()
        {
            return Parser.FindValue(Resources.SectionHeader_Header, Resources.Field_HeaderOwner);
        }

	protected string RemoveSpecialCharFrmStr(string str)
		{
			// Only ASCII letters, digits, '.' and '_' are kept. For example, "1.2.3 beta" becomes
			// "1.2.3beta".
			var sb = new StringBuilder();
 
			foreach (char c in str)
			{
				if ((c >= '0' && c <= '9') || (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c == '.' || c=='_'))
				{
					sb.Append(c);
				}
			}
			return sb.ToString();
		}
		
        /// <summary>
        /// Reads the version.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="System.IO.InvalidDataException">1</exception>
        protected Version ReadVersionField()
        {
            string version = Parser.FindValue(Resources.SectionHeader_Header, Resources.Field_HeaderVersionNumber);
            // The version must be longer than the bare "V" prefix. A missing field, a null value,
            // or a value that is just "V" fails before parsing.
            if(version.Length <= "V".Length)
            {
                throw new InvalidDataException();
            }

            // The value must start with an uppercase 'V'. A lowercase 'v' or leading whitespace is
            // rejected.
            if(version.IndexOf('V') != 0)
            {
                throw new InvalidDataException();
            }
            version = version.Substring("V".Length);

	    // After stripping, the text must still be a valid System.Version of two to four numeric
	    // parts, such as "2.10". Otherwise the Version constructor throws.
	    version = RemoveSpecialCharFrmStr(version);
	    // The stripped text, without the 'V', is what the software record shows.
	    m_formattedVersion = version;
            return new Version(version);
        }

	

        /// <summary>
        /// Reads the analysis standard.
        /// </summary>
        /// <returns>Analysis standard</returns>
        protected string ReadAnalysisStandardField()
        {
            return Parser.FindValue(Resources.SectionHeader_TargetData, Resources.Field_TargetType);
        }

        /// <summary>
        /// Reads the test standard.
        /// </summary>
        /// <returns>Test standard</returns>
        protected string ReadTestStandardField()
        {
            return Parser.FindValue(Resources.SectionHeader_TargetData, Resources.Field_Standard);
        }

        /// <summary>
        /// Reads the instrument.
        /// </summary>
        /// <returns>a string of Instrument</returns>
        protected string ReadInstrumentNameField()
        {
            return Parser.FindValue(Resources.SectionHeader_InstrumentSettings, Resources.Field_InstrumentName);
        }

        /// <summary>
        /// Reads the target count.
        /// </summary>
        /// <returns></returns>
        protected int ReadTargetCountField()
        {
            return Parser.FindValue<int>(Resources.SectionHeader_TargetData, Resources.Field_TargetCount);
        }

        /// <summary>
        /// Reads the run count.
        /// </summary>
        /// <returns></returns>
        protected int ReadRunCountField()
        {
            return Parser.FindValue<int>(Resources.SectionHeader_Runs, Resources.Field_RunCount);
        }

        /// <summary>
        /// Reads the kind of the run sequence.
        /// </summary>
        /// <returns></returns>
        protected RunSequenceKind ReadRunSequenceKindField()
        {
            if (!Parser.ContainsField(Resources.SectionHeader_Runs, Resources.Field_RunSequenceKind))
            {
                // An absent run sequence field defaults to Alternate (upward then downward).
                return RunSequenceKind.Alternate;
            }
            return Parser.FindValue<RunSequenceKind>(Resources.SectionHeader_Runs, Resources.Field_RunSequenceKind);
        }

        /// <summary>
        /// Reads the kind of the target sequence.
        /// </summary>
        /// <returns></returns>
        protected TargetSequenceKind ReadTargetSequenceKindField()
        {
            if (!Parser.ContainsField(Resources.SectionHeader_TargetData, Resources.Field_TargetSequenceKind))
            {
                // An absent target sequence field defaults to Linear.
                return TargetSequenceKind.Linear;
            }
            return Parser.FindValue<TargetSequenceKind>(Resources.SectionHeader_TargetData, Resources.Field_TargetSequenceKind);
        }

        /// <summary>
        /// Reads the targets.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="System.IO.InvalidDataException"></exception>
        protected IList<double> ReadTargetsField()
        {
            // A target count of zero or less is rejected, so every later check can rely on at
            // least one target.
            if (TargetCount <= 0)
            {
                throw new InvalidDataException();
            }

            var targets = new List<double>(TargetCount);
            foreach (var val in Parser.FindValues(Resources.SectionHeader_TargetData, Resources.Field_Targets))
            {
                // Targets may span several fields and several values per field, separated by any
                // whitespace. They are parsed with the invariant culture.
                var regex = new Regex(@"\S+");
                for (var match = regex.Match(val); match.Success; match = match.NextMatch())
                {
                    double target = 0;
                    if (!double.TryParse(match.Groups[0].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out target))
                    {
                        throw new InvalidDataException();
                    }
                    targets.Add(target);
                }
            }

            // The number of parsed values must equal the declared count exactly. For example, a
            // count of 5 with six values is rejected.
            if (targets.Count != TargetCount)
            {
                throw new InvalidDataException();
            }
            // This runs only after validation, so a test with all targets equal is replaced by
            // positions 1..n here.
            targets = GeneratePseudoTargets(targets);
            return targets;
        }

        /// <summary>
        /// Generates the pseudo targets.
        /// </summary>
        /// <param name="actualTargets">The actual targets.</param>
        /// <returns></returns>
        protected List<double> GeneratePseudoTargets(List<double> actualTargets)
        {
            // A test is single-targeted when every target equals the first one by exact double
            // comparison. For example, {25.0, 25.0, 25.0} qualifies and {25.0, 25.0001} does not.
            if (actualTargets.Count > 0)
            {
                double firstTarget = actualTargets.First();
                bool singleTargettedTest = true;
                for (int tIdx = 1; tIdx < actualTargets.Count; tIdx++)
                {
                    if (firstTarget == actualTargets[tIdx])
                    {
                        firstTarget = actualTargets[tIdx];
                        continue;
                    }
                    else
                    {
                        singleTargettedTest = false;
                        break;
                    }
                }
                if (singleTargettedTest)
                {
                    // The side effects here, the flag and the position, are read later by
                    // PopulateTestParameters. They are only ever set, never cleared, so a reused
                    // instance keeps them.
                    PseudoTargetsAdded = true;
                    SingleTargetPosition = actualTargets[0];
                    double pseudoTargetCount = 1;
                    List<double> pseudotargets = new List<double>();
                    // The replacement keeps the original count, with 1-based positions. For
                    // example, three targets of 25.0 become {1, 2, 3}.
                    for (int targCount = 0; targCount < actualTargets.Count; targCount++)
                    {
                        pseudotargets.Add(pseudoTargetCount);
                        pseudoTargetCount++;
                    }

                    return pseudotargets;
                }
            }
            // A test with more than one distinct target is returned unchanged.
            return actualTargets;
        }

        /// <summary>
        /// Reads the flags.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="System.ArgumentException">
        /// </exception>
        protected IList<int> ReadFlagsField()
        {
            // Values obtained from Flags field:
            // 0. Unit
            // 1. Bi-/uni-directional
            // 2. Analysis standard
            // 3. Trigger type
            // 4. TMAC mid-respond (can be ignored if TMAC is not active)
            string val = Parser.FindValue(Resources.SectionHeader_TargetData, Resources.Field_Flags);
            
            var flags = new List<int>();
            var regex = new Regex(@"\S+");
            // Any whitespace separates flags. Values must be plain integers.
            for (var match = regex.Match(val); match.Success; match = match.NextMatch())
            {
                int flag;
                if (!int.TryParse(match.Groups[0].Value, out flag))
                {
                    throw new ArgumentException();
                }
                flags.Add(flag);
            }
            // Four or five flags are accepted. The fifth, the TMAC value, is optional. Any other
            // count is rejected, which lets callers index Flags[0] to Flags[3] freely.
            if ((flags.Count < 4) || (flags.Count > 5))
            {
                throw new ArgumentException();
            }
            return flags;
        }

        /// <summary>
        /// Populates the environment log.
        /// </summary>
        /// <param name="tr">The tr.</param>
        /// <param name="doc">The doc.</param>
        protected void PopulateEnvironmentLog(ITestDocument doc, TestResult tr)
        {
            // The date/time log holds quoted timestamps, so splitting on the quote gives the
            // timestamps plus empty or blank pieces between them.
            var token = new[] { '"' };

            List<DateTime> timeStampList = new List<DateTime>();
            XElement field = Parser.FindField(Resources.SectionHeader_EnvironmentalLog, Resources.Field_DateTimeLog);
            if (field != null)
            {
                foreach (var s in field.Value.Split(token))
                {
                    DateTime timestampInDateTime;
                    // DateTime.TryParse uses the current culture, so the same text can parse
                    // differently on different machines. Text it rejects falls through to the
                    // fixed layout below.
                    if (DateTime.TryParse(s, out timestampInDateTime))
                    {
                        timeStampList.Add(timestampInDateTime);
                    }
                    else
                    {
                        // Pieces that fail to parse become 0. A piece that does not split into
                        // exactly six parts is skipped, which shortens the timestamp list, and
                        // later readings then align with the wrong times.
                        var seperator = new[] { '-', ':', '/', ' ' };
                        var stringNums = s.Split(seperator);
                        var timeNums = new int[stringNums.Count()];
                        for (int tStampIterator = 0; tStampIterator < stringNums.Count(); tStampIterator++)
                        {
                            int.TryParse(stringNums[tStampIterator], out timeNums[tStampIterator]);
                        }
                        //YYYY-MM-DD/HH:MM:SS
                        if (stringNums.Count() == 6)
                        {
                            // For example, "2019-03-04/13:05:09" gives year 2019, month 3, day 4,
                            // 13:05:09. Values out of range, such as month 13, make the DateTime
                            // constructor throw.
                            timeStampList.Add(new DateTime(timeNums[0], timeNums[1], timeNums[2], timeNums[3], timeNums[4], timeNums[5]));
                        }
                    }
                }
            }

            string weatherStationSerial = "";
            // The equipment list must already be filled, because the weather station serial is
            // taken from it. If there are several weather stations the last one wins; if there are
            // none the serial is empty.
            foreach (var equip in doc.Result.Equipment)
            {
                // The match is exact and case-sensitive after trimming.
                if (equip.Kind.Trim().Equals("Weather station"))
                {
                    weatherStationSerial = equip.DeviceInfo.SerialNumber;
                }
            }
            ParseEnvironmentReadings(doc, tr, timeStampList, weatherStationSerial);
        }

        protected virtual void ParseExpansionCoeffReadings(ITestDocument doc, TestResult tr, 
            List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
        {
            IUnit unit = UnitService.FindUnit("ppm_per_degrees_C", "UT_EXPANSION_COEFF");
            // Each channel name is added with Add, so a second field mapping to the same name
            // throws on the duplicate key.
            doc.Channels.Add("CoeffOfExpansion", new ChannelInfo("CoeffOfExpansion", "Env", unit){EquipmentItemName = weatherStationSerial});
            var channelReadingList = ParseEnvReadingList(timeStampList, fieldValue, unit);
            tr.EnvironmentalLog.Add("CoeffOfExpansion", channelReadingList);
        }

        protected virtual void ParseEnvironmentFactorReadings(ITestDocument doc, TestResult tr, 
            List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
        {
            IUnit unit = UnitService.FindUnit("micrometres", "UT_LENGTH");
            doc.Channels.Add("EnvironmentFactor", new ChannelInfo("EnvironmentFactor", "Env", unit) { EquipmentItemName = weatherStationSerial });
            var channelReadingList = ParseEnvReadingList(timeStampList, fieldValue, unit);
            tr.EnvironmentalLog.Add("EnvironmentFactor", channelReadingList);
        }

        protected virtual void ParseMaterialTemperatureReadings(int sensorIndex, ITestDocument doc, TestResult tr, 
            List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
        {
            var unit = UnitService.FindUnit("Celsius", "UT_TEMPERATURE");
            // Material sensors are numbered 1, 2, 3 in the order their fields appear, not by any
            // index in the field name.
            doc.Channels.Add("MaterialTemperature" + sensorIndex, new ChannelInfo("MaterialTemperature" + sensorIndex, "Env", unit) { EquipmentItemName = weatherStationSerial });
            var channelReadingList = ParseEnvReadingList(timeStampList, fieldValue, unit);
            tr.EnvironmentalLog.Add("MaterialTemperature" + sensorIndex, channelReadingList);
        }

        protected virtual void ParseHumidityReadings(ITestDocument doc, TestResult tr, 
            List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
        {
            IUnit unit = UnitService.FindUnit("RelativeHumidity", "UT_HUMIDITY");
            doc.Channels.Add("AirHumidity", new ChannelInfo("AirHumidity", "Env", unit) { EquipmentItemName = weatherStationSerial });
            var channelReadingList = ParseEnvReadingList(timeStampList, fieldValue, unit);
            tr.EnvironmentalLog.Add("AirHumidity", channelReadingList);
        }

        protected virtual void ParseAirPressureReadings(ITestDocument doc, TestResult tr, 
            List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
        {
            IUnit unit = UnitService.FindUnit("KiloPascal", "UT_PRESSURE");
            doc.Channels.Add("AirPressure", new ChannelInfo("AirPressure", "Env", unit) { EquipmentItemName = weatherStationSerial });
            var channelReadingList = ParseEnvReadingList(timeStampList, fieldValue, unit);
            tr.EnvironmentalLog.Add("AirPressure", channelReadingList);
        }

        protected virtual void ParseAirTemperatureReadings(ITestDocument doc, TestResult tr,
            List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
        {
            IUnit unit = UnitService.FindUnit("Celsius", "UT_TEMPERATURE");
            doc.Channels.Add("AirTemperature", new ChannelInfo("AirTemperature", "Env", unit) { EquipmentItemName = weatherStationSerial });
            var channelReadingList = ParseEnvReadingList(timeStampList, fieldValue, unit);
            tr.EnvironmentalLog.Add("AirTemperature", channelReadingList);
        } 
        
        /// <summary>
        /// Populates the equipment list.
        /// </summary>
        /// <param name="tr">The tr.</param>
        protected void PopulateEquipmentList(TestResult tr)
        {
            // Every field in the equipment section is parsed as the count, so the last one that
            // parses wins. If none parse, the count is 0 and no equipment is added.
            int equipCount = 0;
            foreach (var field in Parser.FindFields(Resources.SectionHeader_Equipment))
            {
                int.TryParse(field.Value, out equipCount);
            }

            for (int count = 1; count <= equipCount; count++)
            {
                // Item sections are numbered from 1. Each must have at least four fields: kind at
                // 0, and three device info values at 1 to 3. Otherwise ElementAt throws.
                IEnumerable<XElement> equipPropertyList = Parser.FindFields(String.Format(Resources.FormatSectionHeader_EquipmentItem, count));
                DeviceInfoProvider devInfoProv = new DeviceInfoProvider();
                // Trailing NUL characters, as well as whitespace, are trimmed from the values.
                devInfoProv.DeviceInfo = new DeviceInfo(equipPropertyList.ElementAt(1).Value.Trim().Trim(new char[] { '\0' }),
                    equipPropertyList.ElementAt(2).Value.Trim().Trim(new char[] { '\0' }),
                    equipPropertyList.ElementAt(3).Value.Trim().Trim(new char[] { '\0' }));

                //Calibration may not have no calibration info in in txt
                if (equipPropertyList.Count() > 4)
                {
                    DateTime calDate;
                    // Calibration info uses fields 4 to 6. A section with exactly five fields
                    // passes the check above but throws on field 6. A date that does not parse
                    // becomes DateTime.MinValue.
                    DateTime.TryParse(equipPropertyList.ElementAt(5).Value.Trim(), out calDate);

                    devInfoProv.CalibrationInfo = new CalibrationInfo(
                                                  calDate,
                                                  equipPropertyList.ElementAt(4).Value.Trim().Trim(new char[] { '\0' }),
                                                  equipPropertyList.ElementAt(6).Value.Trim().Trim(new char[] { '\0' }));
                }
                else
                {
                    devInfoProv.CalibrationInfo = new CalibrationInfo();
                }

                // Field 0 is the kind, which PopulateEnvironmentLog matches against "Weather
                // station".
                var equip = new EquipmentItem(equipPropertyList.ElementAt(0).Value.Trim(), devInfoProv);
                tr.Equipment.Add(equip);
            }
        }
        /// <summary>
        /// Parse Environment Readings and Populate EnvironmentalLog in TestResult
        /// </summary>
        /// <returns>The number of Material Temperature Sensors</returns>
        private int ParseEnvironmentReadings(ITestDocument doc, TestResult tr, List<DateTime> timeStampList, string weatherStationSerial)
        {
            string materialTemperatureSensorKey = Resources.FormatFieldKey_MaterialTempLog;
            // The resource key is a format string. With its placeholder removed, it becomes a
            // prefix that matches every numbered material temperature field.
            materialTemperatureSensorKey = materialTemperatureSensorKey.Replace("{0}", "");
            materialTemperatureSensorKey = materialTemperatureSensorKey.Trim();
            int numMaterialTemperatureSensors = 1;
            // A field name can match several checks, and every match is handled. Each mapped name
            // must appear only once, because the channel is added with Add.
            foreach (var field in Parser.FindFields(Resources.SectionHeader_EnvironmentalLog))
            {
               var fieldName = field.Attribute("name");
               // Every field is assumed to have a "name" attribute. A field without one throws
               // NullReferenceException.
               if (field.Attribute("name").Value.Trim() == Resources.Field_AirTempLog.Trim())
                {
                    ParseAirTemperatureReadings(doc, tr, timeStampList, weatherStationSerial, field.Value);
                }
                if (field.Attribute("name").Value.Trim() == Resources.Field_AirPressureLog.Trim())
                {
                    ParseAirPressureReadings(doc, tr, timeStampList, weatherStationSerial, field.Value);
                }
                if (field.Attribute("name").Value.Trim() == Resources.Field_AirHumidityLog.Trim())
                {
                    ParseHumidityReadings(doc, tr, timeStampList, weatherStationSerial, field.Value);
                }

                if (field.Attribute("name").Value.Trim().StartsWith(materialTemperatureSensorKey))
                {
                    ParseMaterialTemperatureReadings(numMaterialTemperatureSensors, doc, tr, timeStampList, weatherStationSerial, field.Value);
                    numMaterialTemperatureSensors++;
                }

                if (field.Attribute("name").Value.Trim() == Resources.Field_ExpansionFactor.Trim())
                {
                    ParseExpansionCoeffReadings(doc, tr, timeStampList, weatherStationSerial, field.Value);
                }
                if (field.Attribute("name").Value.Trim() == Resources.Field_EnvironmentalFactor.Trim())
                {
                    ParseEnvironmentFactorReadings(doc, tr, timeStampList, weatherStationSerial, field.Value);
                }
            }
            // The counter starts at 1 and is incremented after each sensor, so the returned value
            // is one more than the number of material sensors found.
            return numMaterialTemperatureSensors;
        }
        #endregion

        private void GetTestParamForTestResults(TestResult tr)
        {
            foreach(var field in Parser.FindFields(Meltazo.Calibration.Valrevia.Persistence.Properties.Resources.SectionHeader_TestResults))
            {
                if(field.HasAttributes)
                {
                    // The first attribute is taken as the parameter name, whatever that attribute
                    // is called.
                    string name = field.FirstAttribute.Value;
                    object val = field.Value;
                    // These two parameters are stored as "value,unitName,unitType". Fewer than
                    // three comma-separated parts throws IndexOutOfRangeException.
                    if(name.Equals("AngularOffset") || name.Equals("EstimatedFeedrate"))
                    {
                        if(val != null)
                        {
                            string[] quantityValueInfo = val.ToString().Split(',');
                            // If the unit is not found, only the numeric text is kept, as a
                            // string. If the number does not parse, the value becomes 0.
                            var unit = UnitService.FindUnit(quantityValueInfo[1], quantityValueInfo[2]);
                            if (unit != null)
                            {
                                double value = 0;
                                double.TryParse(quantityValueInfo[0], NumberStyles.Float, CultureInfo.GetCultureInfo("en"), out value);
                                val = new Measurement(value, unit);
                            }
                            else
                            {
                                val = quantityValueInfo[0];
                            }
                        }
                    }
                    // All other parameters are kept as their raw text.
                    tr.TestParameters.Add(new KeyValuePair<string, dynamic>(name, val));
                }
            }
        }
    #endregion

        #region Fields

        /// <summary>Split tokens using space and quotes as delimiters.</summary>
        private static char[] m_splitTokens = new char[] { ' ', '"' };

        /// <summary>
        /// "Laser10" is the value used before ReadHeaderSection runs.
        /// </summary>
        private string m_equipmentName = "Laser10";

        private string m_formattedVersion = "";

        /// <summary>ID of channel set.</summary>
        private Guid m_channelId = Guid.NewGuid();

        #endregion Fields
    }
}
