/*
 * Reads a calibration test file in two stages and turns it into a test document. ParseFile reads
 * ASCII text one character at a time and routes each line, by the current ParserState, through the
 * header, target, user-text and environmental-log handlers. Those handlers fill the protected
 * properties until a line naming Run, Target and Data is reached. The derived class's ReadValues
 * then reads binary readings from the same reader. Validate checks flags, sample count and
 * readings, and the derived CreateTestDocument builds the result with the Create helpers here.
 * Deserialise fixes that call order, and the stages share state only through the properties.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Globalization;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Persistence.Properties;
using Meltazo.Calibration.UnitService.Interface;
using IMachineInfo = Meltazo.Calibration.Valrevia.Model.Interface.IMachineInfo;


namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    /// <summary>
    /// Derived classes supply ReadValues and CreateTestDocument and may override Validate and
    /// CreateTestResult; an instance keeps its parsed state between calls.
    /// </summary>
    public abstract class DynamicParserBase
    {
        #region Constructors
        /// <summary>
        /// Defaults apply until the file overrides them: FileType stays ISO unless a non-blank
        /// target type line appears. This constructor leaves UnitService null, so methods that look
        /// up units need the other constructor.
        /// </summary>
        public DynamicParserBase()
        {
            Notes = new Dictionary<string, string>();
            FileType = "ISO";
            SoftwareName = "LaserXL";
            NumberOfEnvReadings = 2;
        }
        
        /// <summary>
        /// Chains to the default constructor for Notes and FileType, then supplies the unit service
        /// used by every FindUnit call.
        /// </summary>
        public DynamicParserBase( IUnitService unitService):this()
        {
            SoftwareName = "LaserXL";
            NumberOfEnvReadings = 2;
            UnitService = unitService;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Set to 2 by each constructor and to the number of dates by a date list.
        /// </summary>
        protected int NumberOfEnvReadings { get; set; }

        /// <summary>
        /// Unit of the target values. The derived CreateTestDocument sets it, and
        /// CreateTestParameters needs it for the trigger interval and trigger point measurements.
        /// </summary>
        protected IUnit TargetUnit { get; set; }

        /// <summary>
        /// Section of the text header being read, which ParseTokens dispatches on. The handlers
        /// here move it from Header to Targets, then UserInfo, then Environment or Deviations.
        /// </summary>
        protected ParserStates ParserState { get; set; }

        protected IUnitService UnitService { get; set; }

        #region Fields 
        /// <summary>
        /// Count of samples from the sample-number line, truncated toward zero. Validate rejects
        /// zero, and the derived ReadValues uses it as the number of binary values to read.
        /// </summary>
        protected int NumberOfSamples { get; set; }

        /// <summary>
        /// Zero unless set by the file or a derived class; when nonzero it replaces SampleRate in
        /// the period CreateTestResult computes.
        /// </summary>
        protected double ActualSampleRate { get; set; }

        protected double SampleRate { get; set; }

        protected string FileType { get; set; }

        /// <summary>
        /// Integers from the flags line. Index 0 selects the trigger mode, index 2 the channel, and
        /// index 4, when exactly five are present, turns on position correction in GetReadings.
        /// </summary>
        protected int[] Flags { get; set; }

        /// <summary>
        /// Binary readings read after the text header; ParseFile creates it empty before ReadValues
        /// fills it.
        /// </summary>
        protected IList<double> Readings { get; set; }
       
        protected double Velocity { get; set; }

        protected string MachineName { get; set; }

        protected string MachineSerialNo { get; set; }

        protected string Author { get; set; }

        protected string MachineAxis { get; set; }
        
        protected string Location { get; set; }
        
        protected string TestTitle { get; set; }

        /// <summary>
        /// Null after a header version that fails Version.TryParse; CreateSoftwareInfo replaces
        /// null with an empty Version.
        /// </summary>
        protected Version VersionNumber { get; set; }

        /// <summary>
        /// Set only when the header version parses; otherwise it keeps its earlier value, which is
        /// null on a fresh instance.
        /// </summary>
        protected string FormattedVersionNum { get; set; }
        
        protected DateTime TestDate { get; set; }

        protected IDictionary<String, String> Notes { get; set; }
        
        /// <summary>
        /// Null when no trigger point line was read. Consumers then use a start of 0, and
        /// CreateTestParameters omits the trigger point.
        /// </summary>
        protected double? StartPos { get; set; }

        /// <summary>
        /// Spacing between distance triggers. A value of 0 means none was read, and
        /// CreateTestParameters then omits the trigger interval.
        /// </summary>
        protected double DistSampleInterval { get; set; }

        /// <summary>
        /// Position of the next field in the user text section. ParseUserInfoField maps positions 0
        /// to 6 to fixed fields and anything later to Notes.
        /// </summary>
        protected int UserTextIndex { get; set; }

        /// <summary>
        /// Environmental readings keyed by resource names. Deserialise recreates it, so
        /// Dictionary.Add in AddEnvironmentLog starts from an empty map.
        /// </summary>
        protected IDictionary<string, IList<Measurement>> EnvLog { get; set; }

        /// <summary>
        /// Number of material temperature lines read so far, used to number their EnvLog keys from
        /// 1.
        /// </summary>
        protected int MatTempSensorCount { get; set; }

        /// <summary>
        /// Dates from the date/time log line; CreateChannelReadings pairs them by index with each
        /// environmental measurement.
        /// </summary>
        protected IList<DateTime> TimeStamps { get; set; }
        
        protected string Owner { get; set; }

        /// <summary>
        /// File name with extension but without directory, taken from FileInfo.Name.
        /// </summary>
        protected string Name { get; set; }

        protected string SoftwareName { get; set; }
        #endregion
        #endregion

        #region Methods
        /// <summary>
        /// Order matters: EnvLog must exist before parsing adds to it, and Validate must pass
        /// before CreateTestDocument indexes Flags and Readings. Only EnvLog is reset, so Notes,
        /// UserTextIndex and MatTempSensorCount carry over if the same instance deserialises a
        /// second file.
        /// </summary>
        internal ITestDocument Deserialise(string filePath)
        {
            EnvLog = new Dictionary<string, IList<Measurement>>();
            ParseFile(filePath);
            Validate();
            return CreateTestDocument();
        }

        /// <summary>
        /// Splits on spaces and double quotes and examines tokens at positions 0 through
        /// NumberOfEnvReadings, counting the empty tokens that adjacent separators produce. Tokens
        /// that do not parse as en-culture numbers are skipped. Example with NumberOfEnvReadings 2:
        /// ' 20.1 20.3 x' gives tokens '', '20.1' and '20.3' examined, then stops, giving two
        /// measurements.
        /// </summary>
        protected List<Measurement> ParseEnvReadingList(string fieldValue, IUnit unit)
        {
            string[] readings = fieldValue.Split(m_splitTokens);
            var measurementList = new List<Measurement>();
            var index = 0;
            foreach (string reading in readings)
            {
                if (index > NumberOfEnvReadings)
                {
                    break;
                }

                double value = 0;
                if (double.TryParse(reading, NumberStyles.Float, CultureInfo.GetCultureInfo("en"), out value))
                {
                    measurementList.Add(new Measurement(value, unit));
                }

                index++;
            }

            return measurementList;
        }

        /// <summary>
        /// Flags needs at least three entries because CreateTriggerMethod reads Flags[0] and
        /// GetChannelInfo reads Flags[2]. Readings may be longer than NumberOfSamples but not
        /// shorter, which catches a binary block cut short by end of file. Each failure throws
        /// InvalidDataException with no message.
        /// </summary>
        protected virtual void Validate()
        {
            if(Flags == null || Flags.Length < 3)
            {
                throw new InvalidDataException();
            }

            if(NumberOfSamples == 0)
            {
                throw new InvalidDataException();
            }

            if(Readings == null || Readings.Count < NumberOfSamples)
            {
                throw new InvalidDataException();
            }
        }
     
        /// <summary>
        /// The record takes FormattedVersionNum, not VersionNumber, so it carries the header text
        /// after the V characters are removed.
        /// </summary>
        protected SoftwareRecord CreateSoftwareInfo()
        {
            
            if(VersionNumber == null)
            {
                VersionNumber = new Version();
            }
            return new SoftwareRecord(Owner, SoftwareName, FormattedVersionNum);
        }

        /// <summary>
        /// Maps Flags[0] to a trigger mode label; values outside 0 to 3 give an empty mode.
        /// </summary>
        protected ITriggerMethod CreateTriggerMethod()
        {
             var triggerMethod = new TriggerMethod();
             switch (Flags[0])
             {
                 case 0:
                     triggerMethod.TriggerMode = "Keyboard";
                     break;
                 case 1:
                     triggerMethod.TriggerMode = "ss";
                     break;
                 case 2:
                     triggerMethod.TriggerMode = "tpin";
                     break;
                 case 3:
                     triggerMethod.TriggerMode = "Every tpin";
                     break;
                 default:
                     triggerMethod.TriggerMode = "";
                     break;
             }

            return triggerMethod;
        }

        /// <summary>
        /// test.Method must already be set, as the derived CreateTestDocument does before calling
        /// this. Adds one axis named from MachineAxis and fills the machine details from the user
        /// text fields.
        /// </summary>
        protected void CreateUserText(CalibrationTestDocument test)
        {
            test.Method.Title = TestTitle;
            test.Comments = Notes;
            MachineAxis machineAxis = new MachineAxis
                                          {
                                              Name = MachineAxis
                                          };

            MachineInfo machineInfo = new MachineInfo
                                          {
                                              SerialNumber = MachineSerialNo,
                                              Name = MachineName,
                                              Location = Location,
                                          };

         
             test.AxesUnderTest.Machine = machineInfo;
             test.AxesUnderTest.Axes.Add(machineAxis);
        }

        /// <summary>
        /// Builds one run for the given channel. Readings come from GetReadings against the nominal
        /// targets, while the actual targets are time-based.
        /// </summary>
        protected virtual TestResult CreateTestResult(ChannelInfo channel, TargetInfo targetInfo)
        {
            var testResult = new TestResult();
            TestRun testRun = new TestRun(channel.Unit);
            var channelReadings = new List<ChannelReading>();
            foreach(double reading in GetReadings(channel.Unit, targetInfo))
            {
                channelReadings.Add(new ChannelReading{Value = new Reading<Measurement>(new Measurement(reading, channel.Unit))});
            }

            // Because the division is in double, a SampleRate of 0 gives an infinite period rather
            // than an exception. Example: SampleRate 50 gives 0.02 s unless ActualSampleRate is
            // nonzero.
            var singlePeriodSeconds = 1/(double) SampleRate;
            if (ActualSampleRate != 0)
            {
                singlePeriodSeconds = 1/ActualSampleRate;
            }

            var startpos = 0.0;
            if (StartPos != null)
            {
                startpos = (double)StartPos;
            }

            // The start offset is scaled by the single period, which uses ActualSampleRate when
            // it is nonzero and SampleRate otherwise.
            var actualTargetInfo = new TargetInfo((0 - startpos) * singlePeriodSeconds, NumberOfSamples, singlePeriodSeconds, targetInfo.TargetUnit);   

            testRun.ActualTargets = new MeasurementCollection(actualTargetInfo.Targets);
            testRun.NominalTargets = new MeasurementCollection(targetInfo.Targets);
            // Channel readings are stored under channel.Name, the same key the derived formatter
            // uses for the document's channels.
            testRun.ChannelMeasurements.Add(channel.Name, channelReadings);
            testResult.Runs.Add(testRun);
            // CreateTestParameters uses TargetUnit, so the derived class must set it before
            // calling this method.
            var testParameters = CreateTestParameters();
            testResult.TestParameters = testParameters;
            testResult.Operator = Author;

            return testResult;
        }

        /// <summary>
        /// Returns an empty log when no date/time line was parsed. Otherwise each EnvLog entry
        /// becomes an Env channel on doc and a timestamped reading list. Each list must hold at
        /// least one measurement, because the channel unit comes from its first item.
        /// </summary>
        protected IDictionary<string, List<ChannelReading>> CreateEnvironmentalLog(ITestDocument doc)
        {
            var environmentalLog = new Dictionary<string, List<ChannelReading>>();
            if(TimeStamps != null && TimeStamps.Count > 0)
            {
                foreach(KeyValuePair<string, IList<Measurement>> log in EnvLog)
                {
                    var unit = log.Value[0].Unit;
                    doc.Channels.Add(log.Key, new ChannelInfo(log.Key, "Env", unit){ EquipmentItemName = ""});
                    List<ChannelReading> channelReadings = CreateChannelReadings(log.Key, unit);
                    environmentalLog.Add(log.Key, channelReadings);
                }
            }
            return environmentalLog;
        }
        
        /// <summary>
        /// Pairs the i-th measurement with the i-th timestamp, so TimeStamps must have at least as
        /// many entries as EnvLog[key] or the indexer throws.
        /// </summary>
        protected List<ChannelReading> CreateChannelReadings(string key, IUnit unit)
        {
            var channelReadings = new List<ChannelReading>();
            int index = 0;

            foreach(Measurement mm in EnvLog[key])
            {
                var channelReading = new ChannelReading { TimeStamp = TimeStamps[index], Value = new Reading<Measurement>(mm) };
                channelReadings.Add(channelReading);
                index++;
            }

            return channelReadings;
        }

        /// <summary>
        /// Returns one value per target by index, so Readings must hold at least as many values as
        /// targ.Targets.
        /// </summary>
        protected IList<double> GetReadings(IUnit channalUnit,TargetInfo targ)
        {
            var reads = new List<double>();
            var isSeriesCaptureOnly = true;
            // Correction applies only when Flags has exactly five entries, Flags[4] is positive
            // and Flags[0] is 3; any other combination returns the raw readings.
            if (Flags.Length == 5 && Flags[4] > 0)
            {
                isSeriesCaptureOnly = false;
            }

            if(Flags[0] != 3)
            {
                isSeriesCaptureOnly = true;
            }

            int index = 0;
            foreach (var measurement in targ.Targets)
            {
                if (!isSeriesCaptureOnly)
                {
                    // Subtracts the nominal position of this sample. Example: DistSampleInterval
                    // 0.5, index 4 and reading 2.1 give 2.1 - 2.0 = 0.1.
                    double correction = index * DistSampleInterval;
                    reads.Add(Readings[index] - correction);
                }
                else
                {
                    reads.Add(Readings[index]);
                }

                index++;
            }
            return reads;
        }

        /// <summary>
        /// Sample rates are wrapped as hertz measurements while velocity stays a plain double.
        /// Trigger interval and trigger point are added only when set, in TargetUnit.
        /// </summary>
        protected IDictionary<string, object> CreateTestParameters()
        {
            var timeUnit = UnitService.FindUnit("hertz", "UT_FREQUENCY");
        
            Dictionary<string, object> testParameters = new Dictionary<string, object>();
            
            testParameters.Add(Resources.Field_Velocity, Velocity);
            testParameters.Add(Resources.Field_SampleRate, new Measurement(SampleRate, timeUnit));
            testParameters.Add(Resources.Field_ActualSampleRate, new Measurement(ActualSampleRate, timeUnit));

            if (DistSampleInterval != 0)
            {
                testParameters.Add(Resources.Field_TriggerInterval, new Measurement(DistSampleInterval, TargetUnit));
            }

            if (StartPos != null)
            {
                testParameters.Add(Resources.Field_TriggerPoint, new Measurement((double)StartPos, TargetUnit));
            }

            return testParameters;
        }

        /// <summary>
        /// Chooses channel name and unit from Flags[2]: 2 gives Angular in milliradians, 3 or 4
        /// gives ATB in millimetres, and 0 or any other value gives ATA in millimetres. The same
        /// name fills both name arguments.
        /// </summary>
        protected ChannelInfo GetChannelInfo()
        {
            IUnit units = null;
            var channelName = "ATA";
            switch(Flags[2])
            {
                case 2:
                    channelName = "Angular";
                    units = UnitService.FindUnit("milliradians", "UT_ANGLE");
                    break;
                case 3:
                case 4:
                    channelName = "ATB";
                    units = UnitService.FindUnit("millimetres", "UT_LENGTH");
                    break;
                default:
                case 0:
                    channelName = "ATA";
                    units = UnitService.FindUnit("millimetres", "UT_LENGTH");
                    break;
            }
            return new ChannelInfo(channelName, channelName, units, true);
        }
        /// <summary>
        /// Reads the text header character by character so the reader stops exactly after the
        /// newline of the Run/Target/Data line. That leaves the binary block for ReadValues on the
        /// same stream.
        /// </summary>
        private void ParseFile(string filePath)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                throw new ArgumentException("filePath");
            }

            var fileInfo = new FileInfo(filePath);
            if (!fileInfo.Exists)
            {
                throw new ArgumentException("filePath does not exist");
            }

            Name = fileInfo.Name;
            ParserState = ParserStates.Header;

            // FileShare.ReadWrite lets the file be opened while another process still has it open
            // for writing.
            using (FileStream readStream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                var binReader = new BinaryReader(readStream, System.Text.Encoding.ASCII);

                string currentLine = "";
                // Lines end at '\n' only, so a preceding '\r' stays in the line, and text after
                // the last newline is never passed to ParseTokens.
                while (binReader.PeekChar() != -1)
                {
                    char curChar = binReader.ReadChar();
                    if (curChar.Equals('\n'))
                    {
                        // The marker line itself is not parsed; the check runs before ParseTokens
                        // whatever the current state.
                        if (IsTargetDataTokenFound(currentLine))
                        {
                            break;
                        }

                        ParseTokens(currentLine);
                        currentLine = "";
                    }
                    else
                    {
                        currentLine += curChar.ToString();
                    }
                }
                // Created fresh so readings never accumulate across files.
                Readings = new List<double>();
                try
                {
                    // Reaching end of stream stops reading silently, and Validate then rejects a
                    // short Readings list.
                    ReadValues(binReader);
                }
                catch (EndOfStreamException)
                {
                }
            }
        }

        protected abstract void ReadValues(BinaryReader binReader);

        protected abstract ITestDocument CreateTestDocument();

        /// <summary>
        /// True when the line contains Run, Target and Data anywhere and in any order, matched
        /// case-sensitively.
        /// </summary>
        private bool IsTargetDataTokenFound(String curLine)
        {
            return !string.IsNullOrEmpty(curLine)
                && curLine.Contains("Run")
                && curLine.Contains("Target")
                && curLine.Contains("Data");
        }

        /// <summary>
        /// Lines in the Deviations state, or in any other state without a handler, are ignored. So
        /// everything after the deviations header up to the marker line is skipped.
        /// </summary>
        private void ParseTokens(String line)
        {
            switch (ParserState)
            {
                case ParserStates.Header:
                    ParseHeader(line);
                    break;
                case ParserStates.Targets:
                    ParseTargetSection(line);
                    break;
                case ParserStates.UserInfo:
                    ParseUserInfo(line);
                    break;
                case ParserStates.Environment:
                    ParseEnvironmentLog(line);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Uses Contains, not StartsWith, for the deviations header, and drops lines without a
        /// colon.
        /// </summary>
        private void ParseEnvironmentLog(string line)
        {
            if(line.Contains(Resources.SectionHeader_Deviations))
            {
                ParserState = ParserStates.Deviations;
                return;
            }
            else
            {
                var splits = line.Split(':');
                if (splits.Length > 1)
                {
                    AddEnvironmentLog(line, splits);
                }
            }
        }

        /// <summary>
        /// Matches the label before the first colon against each field name in turn and passes only
        /// the text between the first and second colon to ParseEnvReadingList. The date/time line
        /// passes the whole line instead, because times contain colons. A repeated field other than
        /// material temperature throws from Dictionary.Add, because its key already exists.
        /// </summary>
        private void AddEnvironmentLog(string line, string[] splits)
        {
            if (splits[0].Contains(Resources.Field_AirTempLog))
            {
                var unit = UnitService.FindUnit("Celsius", "UT_TEMPERATURE");
                var measurementList = ParseEnvReadingList(splits[1], unit);
                EnvLog.Add(Resources.TD_AirTemperature, measurementList);
            }
            else if (splits[0].Contains(Resources.Field_AirPressureLog))
            {
                var unit = UnitService.FindUnit("KiloPascal", "UT_PRESSURE");
                var measurementList = ParseEnvReadingList(splits[1], unit);
                EnvLog.Add(Resources.TD_AirPressure, measurementList);
            }
            else if (splits[0].Contains(Resources.Field_AirHumidityLog))
            {
                var unit = UnitService.FindUnit("RelativeHumidity", "UT_HUMIDITY");
                var measurementList = ParseEnvReadingList(splits[1], unit);
                EnvLog.Add(Resources.TD_AirHumidity, measurementList);
            }
            else if (splits[0].Contains(Resources.Field_MatTempLog))
            {
                var unit = UnitService.FindUnit("Celsius", "UT_TEMPERATURE");
                var measurementList = ParseEnvReadingList(splits[1], unit);
                // Each material temperature line gets its own key, suffixed 1, 2, 3 and so on in
                // file order.
                EnvLog.Add(Resources.TD_MaterialTemperature + (MatTempSensorCount + 1), measurementList);
                MatTempSensorCount++;
            }
            else if (splits[0].Contains(Resources.Field_EnvironmentalFactor))
            {
                var unit = UnitService.FindUnit("micrometres", "UT_LENGTH");
                var measurementList = ParseEnvReadingList(splits[1], unit);
                EnvLog.Add(Resources.TD_EnvironmentFactor, measurementList);
            }
            else if (splits[0].Contains(Resources.Field_ExpansionFactor))
            {
                var unit = UnitService.FindUnit("ppm_per_degrees_C", "UT_EXPANSION_COEFF");
                var measurementList = ParseEnvReadingList(splits[1], unit);
                EnvLog.Add(Resources.TD_CoeffOfExpansion, measurementList);
            }
            else if (splits[0].Contains(Resources.Field_DateTimeLog))
            {
                TimeStamps = ParseDatesList(line);
                // Later reading lines then examine as many tokens as there are dates; lines read
                // before the date line use the previous value.
                NumberOfEnvReadings = TimeStamps.Count;
            }
        }

        /// <summary>
        /// Splits on double quotes so each quoted date is its own piece, skipping the piece with
        /// the field label and any blank pieces.
        /// </summary>
        private IList<DateTime> ParseDatesList(string line)
        {
            var splitter = new[] { '"' };
            var dates = new List<DateTime>();

            if (!string.IsNullOrEmpty(line))
            {
                var splits = line.Split(splitter);
                var result = new DateTime();

                foreach (string str in splits)
                {
                    if(!str.Contains(Resources.Field_DateTimeLog) && !string.IsNullOrWhiteSpace(str))
                    {
                        result = ParserUtility.GetDateTime(str);
                        // ParserUtility.GetDateTime returns default(DateTime) when it fails, so
                        // that value triggers the fallback below.
                        if(result != new DateTime())
                        {
                            dates.Add(result);
                        }
                        else
                        {
                            // The fallback reads six numeric parts as year, month, day, hour,
                            // minute and second, and drops pieces with any other part count. A
                            // part that does not parse becomes 0, which makes the DateTime
                            // constructor throw when it leaves the year, month or day at 0.
                            char[] dateTokens = new[] { '-', ':', '/', ' ' };
                            var dateArray = str.Split(dateTokens);

                            var numberArray = new int[dateArray.Count()];

                            for (int index = 0; index < dateArray.Count(); index++)
                            {
                                int.TryParse(dateArray[index].Trim(), out numberArray[index]);
                            }

                            if (dateArray.Count() == 6)
                            {
                                dates.Add(new DateTime(numberArray[0], numberArray[1], numberArray[2], numberArray[3], numberArray[4], numberArray[5]));
                            }

                        }
                    }
                }

            }

            return dates;
        }

        /// <summary>
        /// The user text header moves to UserInfo. Other lines are matched by prefix, and the first
        /// match wins, so the order of checks decides which field a line sets when one field name
        /// begins with another.
        /// </summary>
        private void ParseTargetSection(String line)
        {
            if (line.StartsWith(Resources.SectionHeader_UserText))
            {
                ParserState = ParserStates.UserInfo;
                return;
            }
            if (line.StartsWith(Resources.Field_Velocity))
            {
                Velocity = ReadDouble(line);
            }
            else if (line.StartsWith(Resources.Field_SampleNumber))
            {
                // Truncated toward zero, so 1000.9 becomes 1000.
                NumberOfSamples = (int) ReadDouble(line);
            }
            else if (line.StartsWith(Resources.Field_SampleRate))
            {
                SampleRate = ReadDouble(line);
            }
            else
            {
                CheckMoreFields(line);
            }
        }

        private void CheckMoreFields(string line)
        {
            if (line.StartsWith(Resources.Field_ActualSampleRate))
            {
                ActualSampleRate = ReadDouble(line);
            }
            else if (line.StartsWith(Resources.Field_TargetType))
            {
                string readString = ReadString(line);
                if (!string.IsNullOrWhiteSpace(readString))
                {
                    // A blank value keeps the default ISO.
                    FileType = readString;
                }
            }
            else if (line.StartsWith(Resources.Field_Flags))
            {
                // ReadFlags uses int.Parse, so a non-numeric flag throws FormatException out of
                // parsing.
                Flags = ReadFlags(line);
            }
            else if (line.StartsWith(Resources.Field_TriggerPoint))
            {
                StartPos = ReadDouble(line);
            }
            else if (line.StartsWith(Resources.Field_TriggerInterval))
            {
                DistSampleInterval = ReadDouble(line);
            }
        }

        /// <summary>
        /// Returns 0 when there is no separator or the value does not parse, and parsing uses the
        /// invariant culture. With both ':' and '=' as separators, only the text between the first
        /// two of them is read.
        /// </summary>
        private double ReadDouble(string line)
        {
           double readingValue = 0;
            if (!string.IsNullOrEmpty(line))
            {
                var splits = line.Split(':', '=');
               
                if (splits.Length > 1)
                {
                    double.TryParse(splits[1], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out readingValue);
                }
            }

            return readingValue;
        }

        /// <summary>
        /// Section headers switch state and are not counted as fields, and the runs header is
        /// skipped. Other lines split at the first colon only, so 'Name: a: b' gives key 'Name' and
        /// value 'a: b'.
        /// </summary>
        private void ParseUserInfo(String line)
        {
            if (line.StartsWith(Resources.SectionHeader_Deviations))
            {
                ParserState = ParserStates.Deviations;
                return;
            }

            if (line.StartsWith(Resources.SectionHeader_EnvironmentalLog))
            {
                ParserState = ParserStates.Environment;
                return;
            }

            if (line.StartsWith(Resources.SectionHeader_Runs))
            {
                return;
            }

            // RemoveEmptyEntries makes an empty line produce nothing, but a whitespace-only line
            // still yields one piece and advances UserTextIndex.
            var splits = line.Split(new[] { ':' }, 2, StringSplitOptions.RemoveEmptyEntries);
            if (splits.Length > 0)
            {
                string value = "";
                if (splits.Length > 1)
                {
                    value = splits[1];
                }
                    
                ParseUserInfoField(splits[0].Trim(), value.Trim());
                UserTextIndex++;
            }   
        }

        /// <summary>
        /// The line is trimmed first. The target data header switches state, but the same line is
        /// still checked for the owner and version fields.
        /// </summary>
        private void ParseHeader(String line)
        {
            line = line.Trim();
            if (line.StartsWith(Resources.SectionHeader_TargetData))
            {
                ParserState = ParserStates.Targets;
            }

            if (line.StartsWith(Resources.Field_HeaderOwner))
            {
                Owner =  ReadString(line);
            }
            else if (line.StartsWith(Resources.Field_HeaderVersionNumber))
            {
                // Every V is replaced by a space before trimming, so 'V2.1' becomes '2.1'.
                string versionNumberStr = ReadString(line).Replace('V', ' ').Trim();
                Version versionNumberFromHeader = new Version();
                if (Version.TryParse(versionNumberStr, out versionNumberFromHeader))
                {
                    FormattedVersionNum = versionNumberStr.Trim();
                }
                // Version.TryParse leaves null on failure, so an unparsable version stores null
                // here.
                VersionNumber = versionNumberFromHeader;
            }
        }

        /// <summary>
        /// User text fields are positional: the first seven lines fill machine name, serial number,
        /// test date, author, axis, location and title, whatever their labels say.
        /// </summary>
        private void ParseUserInfoField(string key, string textValue)
        {
            if (UserTextIndex == 0)
            {
                MachineName = textValue;
            }
            else if (UserTextIndex == 1)
            {
                MachineSerialNo = textValue;
            }
            else if (UserTextIndex == 2)
            {
                TestDate = ParserUtility.GetDateTime(textValue);
            }
            else if (UserTextIndex == 3)
            {
                Author = textValue;
            }
            else
            {
                CheckMoreUserInfoFields(key, textValue);
            }
        }

        /// <summary>
        /// From the eighth field on, each non-blank label is stored in Notes; a repeated label
        /// keeps its first value.
        /// </summary>
        private void CheckMoreUserInfoFields(string key, string textValue)
        {
            if (UserTextIndex == 4)
            {
                MachineAxis = textValue;
            }
            else if (UserTextIndex == 5)
            {
                Location = textValue;
            }
            else if (UserTextIndex == 6)
            {
                TestTitle = textValue;
            }
            else
            {
                if(!Notes.ContainsKey(key) && !string.IsNullOrWhiteSpace(key))
                {
                    Notes.Add(key, textValue);
                }
            }
        }  

        /// <summary>
        /// Takes the text after a single colon and parses each space-separated token. Example:
        /// 'Flags: 3 0 2 0 1' gives {3, 0, 2, 0, 1}. A line with no colon or more than one gives an
        /// empty array, which Validate rejects.
        /// </summary>
        private int[] ReadFlags(string line)
        {
            var flags = new List<int>();

            string flagsReading = "";
            if (!string.IsNullOrEmpty(line))
            {
                var splits = line.Split(new[]{':'});
               
                if (splits.Length == 2)
                {
                    flagsReading = splits[1];
                }
            }

            var rawFlagReadings = flagsReading.Split(' ');
            foreach(string flagStr in rawFlagReadings)
            {
                if(!string.IsNullOrWhiteSpace(flagStr))
                {
                    flags.Add(int.Parse(flagStr));    
                }   
            }

            return flags.ToArray();
        }

        /// <summary>
        /// Returns the trimmed text after the colon only when the line has exactly one colon;
        /// otherwise returns an empty string.
        /// </summary>
        private string ReadString(string line)
        {
            var readingValue = "";

            if (!string.IsNullOrEmpty(line))
            {
                var splits = line.Split(':');

                if (splits.Length == 2)
                {
                    readingValue = splits[1];
                }
            }

            return readingValue.Trim();
        }

        #endregion

        /// <summary>
        /// Separators for environmental reading lists: spaces and the double quotes around values.
        /// </summary>
        private static readonly char[] m_splitTokens = { ' ', '"' };
    }
}
