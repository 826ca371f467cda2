namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Model.Machine;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.Valrevia.Persistence.Properties;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// Implements a parser for Flatness RDP files.
    /// </summary>
    public class RtnFlatnessParser
    {
        /// <summary>
        /// Separator tokens.
        /// </summary>
        private static char[] m_splitTokens = new char[] { ' ', '\"' };

        /// <summary>
        /// Stored Number of environmental readings.
        /// </summary>
        private int m_numberOfEnvReadings = 2;

        /// <summary>
        /// Text to set as the test file owner.
        /// </summary>
        private string m_owner = "Meltazo";

        /// <summary>
        /// Text to set the name of the software used to measure with.
        /// </summary>
        private string m_softwareName = "LaserXL";

        /// <summary>
        /// The Flatness RDP file parser state.
        /// </summary>
        private ParserStates m_parserState;

        /// <summary>
        /// The instance of the unit conversion service to be used for parsing.
        /// </summary>
        private IUnitService m_unitService;

        /// <summary>
        /// The fileType string for the standard record.
        /// </summary>
        private string m_fileType;

        /// <summary>
        /// The machine name.
        /// </summary>
        private string m_machineName;

        /// <summary>
        /// The machine serial number.
        /// </summary>
        private string m_machineSerialNo;

        /// <summary>
        /// The  name of the author of the RDP file.
        /// </summary>
        private string m_author;

        /// <summary>
        /// The name of the axis.
        /// </summary>
        private string m_machineAxis;

        /// <summary>
        /// The machine test location.
        /// </summary>
        private string m_location;

        /// <summary>
        /// The test title.
        /// </summary>
        private string m_testTitle;

        /// <summary>
        /// The test file version.
        /// </summary>
        private Version m_versionNumber;

        /// <summary>
        /// The test date and time.
        /// </summary>
        private DateTime m_testDate;

        /// <summary>
        /// A catchall dictionary for test file user texts.
        /// </summary>
        private IDictionary<string, string> m_notes;

        /// <summary>
        /// Stores the index for the number of user text fields.
        /// </summary>
        private int m_userTextIndex = 0;

        /// <summary>
        /// Stores the environmental readings from the file.
        /// </summary>
        private IDictionary<string, IList<Measurement>> m_envLog;

        /// <summary>
        /// Stores the number of material sensors.
        /// </summary>
        private int m_matTempSensorCount = 0;

        /// <summary>
        /// Stores the list of time stamps.
        /// </summary>
        private IList<DateTime> m_timeStamps;

        /// <summary>
        /// The file name for the channel info.
        /// </summary>
        private string m_name;

        /// <summary>
        /// Whether the file is a moody or grid style test.
        /// </summary>
        private FlatnessType m_type = FlatnessType.Grid;

        /// <summary>
        /// The readings dictionary for each run read from the file.
        /// </summary>
        private IDictionary<string, List<double>> m_readings;

        /// <summary>
        /// The grid x length value.
        /// </summary>
        private double m_gridX;

        /// <summary>
        /// The grid y length value.
        /// </summary>
        private double m_gridY;

        /// <summary>
        /// The x count in units.
        /// </summary>
        private int m_xCount;

        /// <summary>
        /// The y count in units.
        /// </summary>
        private int m_yCount;

        /// <summary>
        /// The x samples per run.
        /// </summary>
        private int m_xReads;

        /// <summary>
        /// The number of y samples per run.
        /// </summary>
        private int m_yReads;

        /// <summary>
        /// The machine x ref position.
        /// </summary>
        private int m_refX1;

        /// <summary>
        /// The machine y ref position.
        /// </summary>
        private int m_refY1;

        /// <summary>
        /// The machine x reference position number 2.
        /// </summary>
        private int m_refX2;

        /// <summary>
        /// The machine y reference position number 2.
        /// </summary>
        private int m_refY2;

        /// <summary>
        /// The RH 1 value read from the file.
        /// </summary>
        private double m_rh1;

        /// <summary>
        /// The RH 2 value read from the file.
        /// </summary>
        private double m_rh2;

        /// <summary>
        /// The RH 3 value read from the file.
        /// </summary>
        private double m_rh3;

        /// <summary>
        /// The RH 4 value read from the file.
        /// </summary>
        private double m_rh4;

        /// <summary>
        /// The size of the grid box.
        /// </summary>
        private double m_footSize;

        /// <summary>
        /// The current name of the grid run being read from file. e.g X Run 1.
        /// </summary>
        private string m_currentRunName;

        /// <summary>
        /// The number of targets in the file (all types).
        /// </summary>
        private int m_targetCount;

        /// <summary>
        /// Indicate we are reading a collection of targets.
        /// </summary>
        private bool m_readingTargets;

        /// <summary>
        /// The collection of targets.
        /// </summary>
        private List<double> m_targets;

        /// <summary>
        /// The count of runs in the moody file.
        /// </summary>
        private double m_runCount;

        /// <summary>
        /// The index of runs in the moody file.
        /// </summary>
        private int m_runIndex;

        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="RtnFlatnessParser"/> class.
        /// </summary>
        public RtnFlatnessParser()
        {
            // This constructor on its own leaves the unit service and the readings dictionary
            // null. Parsing needs the constructor that takes an IUnitService.
            m_notes = new Dictionary<string, string>();
            m_fileType = "ISO";
        }

        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="RtnFlatnessParser"/> class.
        /// </summary>
        /// <param name="unitService">The unit service to be used for parsing.</param>
        public RtnFlatnessParser(IUnitService unitService)
            : this()
        {
            m_unitService = unitService;
            m_readings = new Dictionary<string, List<double>>();
        }

        /// <summary>
        /// Converts a single Flatness RDP buffer to
        /// ITestDocument types.
        /// </summary>
        /// <param name="filePath">The filePath for the test document.</param>
        /// <returns>ITestDocument model.</returns>
        internal ITestDocument Deserialise(string filePath)
        {
            // The env log, targets, readings, notes, timestamps and counters are reset for each
            // call. The header fields belong to the instance and keep their values if
            // Deserialise is called again.
            m_envLog = new Dictionary<string, IList<Measurement>>();
            m_targets = new List<double>();
            m_readings = new Dictionary<string, List<double>>();
            m_notes = new Dictionary<string, string>();
            m_timeStamps = null;
            m_currentRunName = null;
            m_readingTargets = false;
            m_runIndex = 0;
            m_runCount = 0;
            m_targetCount = 0;
            m_userTextIndex = 0;
            m_matTempSensorCount = 0;
            m_numberOfEnvReadings = 2;
            ParseFile(filePath);
            Validate();
            ITestDocument testDocument = CreateTestDocument();
            return testDocument;
        }

        /// <summary>
        /// Parses the alternative user text format.
        /// </summary>
        /// <param name="fieldValue">A user text field.</param>
        /// <param name="unit">The iUnit of the returned list.</param>
        /// <returns>
        /// List of Measurements.
        /// </returns>
        protected List<Measurement> ParseEnvReadingList(string fieldValue, IUnit unit)
        {
            string[] readingSplit = fieldValue.Split(m_splitTokens);
            List<Measurement> readingList = new List<Measurement>();

            int count = 0;
            foreach (string val in readingSplit)
            {
                // m_numberOfEnvReadings is reset for each parsed file, so the count from a date log
                // line carries over only to later env lines of that file. Because the test is '>'
                // rather than '>=', up to m_numberOfEnvReadings + 1 tokens are examined. Empty
                // pieces left by consecutive spaces or quotes still count toward the limit even
                // though they add no measurement.
                if (count > m_numberOfEnvReadings)
                {
                    break;
                }

                double value = 0;
                if (double.TryParse(
                    val,
                    NumberStyles.Float,
                    CultureInfo.GetCultureInfo("en"),
                    out value))
                {
                    readingList.Add(new Measurement(value, unit));
                }

                count++;
            }

            return readingList;
        }

        /// <summary>
        /// Parses an RDP file.
        /// </summary>
        /// <param name="filePath">Path to RDP file.</param>
        /// <exception cref="ArgumentException">If parameter is null or empty string or the file does not exist.</exception>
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

            this.m_name = fileInfo.Name;
            this.m_parserState = ParserStates.Header;
            using (var stream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
            {
                // ASCII decoding turns any byte above 127 into '?'.
                BinaryReader reader = new BinaryReader(stream, Encoding.ASCII);
                string line = "";

                // Only text followed by '\n' reaches ParseTokens, so anything after the last
                // newline is never parsed. A '\r' before the newline stays on the line, so later
                // checks rely on StartsWith, Contains or Trim rather than exact matches.
                while (reader.PeekChar() != -1)
                {
                    char next = reader.ReadChar();
                    if (next.Equals('\n'))
                    {
                        ParseTokens(line);
                        line = "";
                    }
                    else
                    {
                        line += next.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Parses a line from the RDP file.
        /// </summary>
        /// <param name="line">The current line.</param>
        private void ParseTokens(string line)
        {
            switch (m_parserState)
            {
                case ParserStates.Header:
                    this.ParseHeader(line);
                    break;
                case ParserStates.Targets:
                    this.ParseTargetSection(line);
                    break;
                case ParserStates.UserInfo:
                    this.ParseUserInfo(line);
                    break;
                case ParserStates.Deviations:
                    this.ParseDeviations(line);
                    break;
                case ParserStates.Environment:
                    this.ParseEnvironmentLog(line);
                    break;
                case ParserStates.TargetData:
                    break;
                case ParserStates.DataPoints:
                    break;
                case ParserStates.Terminate:
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Parses raw flatness deviation readings.
        /// </summary>
        /// <param name="line">A string line from the file to convert to flatness readings.</param>
        private void ParseDeviations(string line)
        {
            // The end-of-file marker is skipped, but the state stays Deviations, so any later
            // lines are still read as readings.
            if (line.StartsWith(Resources.SectionHeader_EndOfFile))
            {
                return;
            }

            if (this.m_type == FlatnessType.Grid)
            {
                if (line.StartsWith("X") || line.StartsWith("Y"))
                {
                    // Each line starting with X or Y opens a new run keyed by the whole line. A
                    // repeated run name makes Dictionary.Add throw. A reading line that comes
                    // before any run name fails because the key is null.
                    m_currentRunName = line;
                    this.m_readings.Add(m_currentRunName, new List<double>());
                }
                else
                {
                    string[] readingList = line.Split(' ');
                    foreach (string reading in readingList)
                    {
                        double value = 0;
                        if (double.TryParse(
                            reading,
                            NumberStyles.Float,
                            CultureInfo.GetCultureInfo("en"),
                            out value))
                        {
                            m_readings[m_currentRunName].Add(value);
                        }
                    }
                }
            }
            else
            {
                string[] readingList = line.Split(' ');
                // A line with only one token is ignored. Every longer line becomes its own run,
                // keyed "0", "1", "2" and so on in file order.
                if (readingList.Length > 1)
                {
                    m_readings.Add(m_runIndex + string.Empty, new List<double>());
                    foreach (string reading in readingList)
                    {
                        double value = 0;
                        if (double.TryParse(
                            reading,
                            NumberStyles.Float,
                            CultureInfo.GetCultureInfo("en"),
                            out value))
                        {
                            m_readings[m_runIndex + string.Empty].Add(value);
                        }
                    }

                    m_runIndex++;
                }
            }
        }

        /// <summary>
        /// Parses the environmental log.
        /// </summary>
        /// <param name="line">A line from the environmental log section.</param>
        private void ParseEnvironmentLog(string line)
        {
            // Contains, not StartsWith, is used here, so the deviations header is recognised
            // anywhere on the line.
            if (line.Contains(Resources.SectionHeader_Deviations))
            {
                this.m_parserState = ParserStates.Deviations;
            }
            else
            {
                string[] fields = line.Split(':');

                if (fields.Length > 1)
                {
                    if (fields[0].Contains(Resources.Field_AirTempLog))
                    {
                        IUnit unit = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");
                        IList<Measurement> uT_TEMPERATURE = ParseEnvReadingList(fields[1], unit);
                        // Each label can appear once; a second air temperature, pressure, humidity
                        // or factor line makes Add throw.
                        m_envLog.Add(Resources.TD_AirTemperature, uT_TEMPERATURE);
                    }
                    else if (fields[0].Contains(Resources.Field_AirPressureLog))
                    {
                        IUnit unit = m_unitService.FindUnit("KiloPascal", "UT_PRESSURE");
                        IList<Measurement> uT_PRESSURE = ParseEnvReadingList(fields[1], unit);
                        m_envLog.Add(Resources.TD_AirPressure, uT_PRESSURE);
                    }
                    else if (fields[0].Contains(Resources.Field_AirHumidityLog))
                    {
                        IUnit unit = m_unitService.FindUnit("RelativeHumidity", "UT_HUMIDITY");
                        IList<Measurement> uT_HUMIDITY = ParseEnvReadingList(fields[1], unit);
                        m_envLog.Add(Resources.TD_AirHumidity, uT_HUMIDITY);
                    }
                    else if (fields[0].Contains(Resources.Field_MatTempLog))
                    {
                        IUnit unit = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");
                        IList<Measurement> uT_TEMPERATURE = ParseEnvReadingList(fields[1], unit);
                        // Material sensors are numbered from 1 in file order, so the second line
                        // is stored under TD_MaterialTemperature + "2".
                        m_envLog.Add(Resources.TD_MaterialTemperature + (m_matTempSensorCount + 1), uT_TEMPERATURE);
                        m_matTempSensorCount++;
                    }
                    else if (fields[0].Contains(Resources.Field_EnvironmentalFactor))
                    {
                        IUnit unit = m_unitService.FindUnit("micrometres", "UT_LENGTH");
                        IList<Measurement> uT_LENGTH = ParseEnvReadingList(fields[1], unit);
                        m_envLog.Add(Resources.TD_EnvironmentFactor, uT_LENGTH);
                    }
                    else if (fields[0].Contains(Resources.Field_ExpansionFactor))
                    {
                        IUnit unit = m_unitService.FindUnit("ppm_per_degrees_C", "UT_EXPANSION_COEFF");
                        IList<Measurement> uT_LENGTH = ParseEnvReadingList(fields[1], unit);
                        m_envLog.Add(Resources.TD_CoeffOfExpansion, uT_LENGTH);
                    }
                    else if (fields[0].Contains(Resources.Field_DateTimeLog))
                    {
                        // The whole line is passed in rather than fields[1], because splitting on
                        // ':' would have cut the time parts apart.
                        this.m_timeStamps = this.ParseDatesList(line);
                        // The number of timestamps becomes the reading limit only for env lines
                        // that come after this one in the file. Lines read earlier used the
                        // previous value of the field.
                        m_numberOfEnvReadings = m_timeStamps.Count;
                    }
                }
            }
        }

        /// <summary>
        /// Parses the date and time log.
        /// </summary>
        /// <param name="line">Date time log line.</param>
        /// <returns>
        /// List of DateTime.
        /// </returns>
        private IList<DateTime> ParseDatesList(string line)
        {
            char[] qmark = new char[] { '\"' };
            var list = new List<DateTime>();
            if (!string.IsNullOrEmpty(line))
            {
                string[] splits = line.Split(qmark);
                foreach (string sp in splits)
                {
                    // Splitting on quotes leaves the label as one piece; it and the blank pieces
                    // between quoted values are skipped.
                    if (sp.Contains(Resources.Field_DateTimeLog))
                    {
                        continue;
                    }
                    else if (string.IsNullOrWhiteSpace(sp))
                    {
                        continue;
                    }
                    else
                    {
                        DateTime time;
                        if (DateTime.TryParse(sp, out time))
                        {
                            list.Add(time);
                        }
                        else
                        {
                            // This fallback expects exactly six numeric parts in the order year,
                            // month, day, hour, minute, second. A part that does not parse becomes
                            // 0. Out-of-range values make the DateTime constructor throw, whereas
                            // TryParse above never throws.
                            char[] tokens = new char[] { '-', ':', '/', ' ' };
                            string[] extraSplits = sp.Split(tokens);
                            int[] ints = new int[extraSplits.Count()];
                            for (int i = 0; i < extraSplits.Count(); i++)
                            {
                                int.TryParse(extraSplits[i].Trim(), out ints[i]);
                            }

                            if (extraSplits.Count() == 6)
                            {
                                list.Add(new DateTime(ints[0], ints[1], ints[2], ints[3], ints[4], ints[5]));
                            }
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Parses the RDP target section.
        /// </summary>
        /// <param name="line">The current line.</param>
        private void ParseTargetSection(string line)
        {
            if (line.StartsWith(Resources.SectionHeader_UserText))
            {
                this.m_parserState = ParserStates.UserInfo;
            }
            else if (line.StartsWith("Target-count="))
            {
                // Math.Abs keeps the count non-negative even if the file stores it with a sign.
                this.m_targetCount = Math.Abs(this.ReadInt(line));
            }
            else if (line.StartsWith("Targets :") && this.m_type == FlatnessType.Moody)
            {
                this.m_readingTargets = true;
            }
            else if (line.StartsWith("GRID X"))
            {
                this.m_gridX = this.ReadDouble(line);
            }
            else if (line.StartsWith("GRID Y"))
            {
                this.m_gridY = this.ReadDouble(line);
            }
            else if (line.StartsWith("X COUNT"))
            {
                this.m_xCount = this.ReadInt(line);
            }
            else if (line.StartsWith("Y COUNT"))
            {
                this.m_yCount = this.ReadInt(line);
            }
            else if (line.StartsWith("X READS"))
            {
                this.m_xReads = this.ReadInt(line);
            }
            else if (line.StartsWith("Y READS"))
            {
                this.m_yReads = this.ReadInt(line);
            }
            else if (line.StartsWith("REF X1"))
            {
                this.m_refX1 = this.ReadInt(line);
            }
            else if (line.StartsWith("REF Y1"))
            {
                this.m_refY1 = this.ReadInt(line);
            }
            else if (line.StartsWith("REF X2"))
            {
                this.m_refX2 = this.ReadInt(line);
            }
            else if (line.StartsWith("REF Y2"))
            {
                this.m_refY2 = this.ReadInt(line);
            }
            else if (line.StartsWith("RH 1"))
            {
                this.m_rh1 = this.ReadDouble(line);
            }
            else if (line.StartsWith("RH 2"))
            {
                this.m_rh2 = this.ReadDouble(line);
            }
            else if (line.StartsWith("RH 3"))
            {
                this.m_rh3 = this.ReadDouble(line);
            }
            else if (line.StartsWith("RH 4"))
            {
                this.m_rh4 = this.ReadDouble(line);
            }
            else if (line.StartsWith("FOOT SIZE") || line.StartsWith("FOOTSIZE"))
            {
                this.m_footSize = this.ReadDouble(line);
            }
            else if (m_readingTargets && !string.IsNullOrWhiteSpace(line))
            {
                this.m_targets.Add(this.ReadDouble(line));
            }
        }

        /// <summary>
        /// Reads an int value after a specific point in the line.
        /// </summary>
        /// <param name="line">A string token.</param>
        /// <returns>The int value in the line.</returns>
        private int ReadInt(string line)
        {
            int value = 0;
            if (!string.IsNullOrEmpty(line))
            {
                // Only the text between the first and second separator is parsed. int.TryParse
                // uses the current culture and allows surrounding spaces. A missing or non-numeric
                // value yields 0.
                string[] splitLine = line.Split(new char[] { ':', '=' });
                if (splitLine.Length > 1)
                {
                    int.TryParse(
                        splitLine[1],
                        out value);
                }
            }

            return value;
        }

        /// <summary>
        /// Reads a double value after a specific point in the line.
        /// </summary>
        /// <param name="line">A string token.</param>
        /// <returns>The double value in the line.</returns>
        private double ReadDouble(string line)
        {
            double value = 0;
            if (!string.IsNullOrEmpty(line))
            {
                string[] splitLine = line.Split(new char[] { ':', '=' });
                if (splitLine.Length > 1)
                {
                    double.TryParse(
                        splitLine[1],
                        NumberStyles.Float,
                        CultureInfo.GetCultureInfo("en"),
                        out value);
                }
                else if (splitLine.Length == 1)
                {
                    double.TryParse(
                        splitLine[0],
                        NumberStyles.Float,
                        CultureInfo.GetCultureInfo("en"),
                        out value);
                }
            }

            return value;
        }

        /// <summary>
        /// Parses the user info line in the file.
        /// </summary>
        /// <param name="line">The current line.</param>
        private void ParseUserInfo(string line)
        {
            if (line.StartsWith(Resources.SectionHeader_Deviations))
            {
                this.m_parserState = ParserStates.Deviations;
            }
            else if (line.StartsWith("RUN-COUNT="))
            {
                // A run count ends the user text section and goes straight to the deviations, so
                // no environmental log is read after it.
                this.m_runCount = this.ReadDouble(line);
                this.m_parserState = ParserStates.Deviations;
            }
            else if (line.StartsWith(Resources.SectionHeader_EnvironmentalLog))
            {
                this.m_parserState = ParserStates.Environment;
            }
            else if (!line.StartsWith(Resources.SectionHeader_Runs))
            {
                // The split is limited to two parts so colons inside the value are kept. For
                // example, "Time: 10:20" gives the key "Time" and the value "10:20".
                string[] splitLine = line.Split(new char[] { ':' }, 2, StringSplitOptions.RemoveEmptyEntries);

                if (splitLine.Length != 0)
                {
                    string text = string.Empty;
                    if (splitLine.Length > 1)
                    {
                        text = splitLine[1];
                    }

                    this.ParseUserInfoField(splitLine[0].Trim(), text.Trim());
                    // This counts every field line handled, whether it is a known field or a note.
                    m_userTextIndex++;
                }
            }
        }

        /// <summary>
        /// Parses the header section to get the test type.
        /// </summary>
        /// <param name="line">The file line.</param>
        private void ParseHeader(string line)
        {
            line = line.Trim();

            // Lines are trimmed first, so leading spaces before a section header are tolerated.
            // Every line before a recognised header is ignored.
            if (line.StartsWith(Resources.SectionHeader_Grid))
            {
                this.m_type = FlatnessType.Grid;
                this.m_parserState = ParserStates.Targets;
            }
            else if (line.StartsWith("RTS DATA"))
            {
                this.m_type = FlatnessType.Moody;
                this.m_parserState = ParserStates.Targets;
            }
        }

        /// <summary>
        /// Used for parsing well defined user info, in user text section.
        /// </summary>
        /// <param name="key">Key text.</param>
        /// <param name="textValue">Line value.</param>
        private void ParseUserInfoField(string key, string textValue)
        {
            if (key.StartsWith("Machine"))
            {
                m_machineName = textValue;
            }
            else if (key.StartsWith("Serial No"))
            {
                m_machineSerialNo = textValue;
            }
            else if (key.StartsWith("Date"))
            {
                m_testDate = ParserUtility.GetDateTime(textValue);
            }
            else if (key.Equals("By"))
            {
                m_author = textValue;
            }
            else if (key.Equals("Axis"))
            {
                m_machineAxis = textValue;
            }
            else if (key.Equals("Location"))
            {
                m_location = textValue;
            }
            else if (key.Equals("TITLE", StringComparison.OrdinalIgnoreCase))
            {
                m_testTitle = textValue;
            }
            else
            {
                // Only the first value of a repeated unknown key is kept; later ones are dropped.
                // Blank keys are never stored.
                if (!m_notes.ContainsKey(key))
                {
                    // if not well known tag, add to comments field.
                    if (!string.IsNullOrWhiteSpace(key))
                    {
                        m_notes.Add(key, textValue);
                    }
                }
            }
        }

        /// <summary>
        /// Creates a test document from the read fields.
        /// </summary>
        /// <returns>An iTest object.</returns>
        private ITestDocument CreateTestDocument()
        {
            CalibrationTestDocument test = new CalibrationTestDocument();
            test.Name = m_name;

            TestMethod testmethod = new TestMethod();
            testmethod.TriggerMethod = null;
            testmethod.HomePosition = null;
            testmethod.MoveVector = null;
            testmethod.Standard = new StandardRecord(m_fileType, string.Empty, string.Empty);

            IUnit iUnit = m_unitService.FindUnit("millimetres", "UT_LENGTH");

            // An empty target list gets a single 0 so that TargetInfo always has at least one
            // target.
            if (m_targets.Count == 0)
            {
                m_targets.Add(0);
            }

            TargetInfo targ = new TargetInfo(m_targets, iUnit);
            targ.IsBidirectional = false;
            targ.ContainsPseudoTargets = true;
            testmethod.TargetInfo = targ;

            test.Method = testmethod;

            // Fill userinfo parameters
            CreateUserText(test);

            // fill out software info
            test.SoftwareRecord = CreateSoftwareInfo();

            ChannelInfo channelInfo = GetChannelInfo();
            test.Channels.Add(channelInfo.Name, channelInfo);

            // fill out test result
            TestResult res = CreateTestResult(channelInfo, targ);
            res.EnvironmentalLog = CreateEnvironmentalLog(test);

            test.Result = res;

            return test;
        }

        /// <summary>
        /// Creates the software track.
        /// </summary>
        /// <returns>A Software info object.</returns>
        private SoftwareRecord CreateSoftwareInfo()
        {
            // A file that supplies no version gets an empty Version, so SoftwareRecord never
            // receives null.
            if (m_versionNumber == null)
            {
                m_versionNumber = new Version();
            }

            return new SoftwareRecord(m_owner, m_softwareName, m_versionNumber);
        }

        /// <summary>
        /// Creates the user text.
        /// </summary>
        /// <param name="test">The test object.</param>
        private void CreateUserText(CalibrationTestDocument test)
        {
            test.Method.Title = m_testTitle;

            // The notes dictionary is handed over as it is, so later changes through either
            // reference affect both.
            test.Comments = m_notes;

            MachineAxis axis = new MachineAxis() { Name = m_machineAxis };
            MachineInfo machine = new MachineInfo() { SerialNumber = m_machineSerialNo, Name = m_machineName, Location = m_location };
            test.AxesUnderTest.Machine = machine;
            test.AxesUnderTest.Axes.Add(axis);
            test.Date = m_testDate;
        }

        /// <summary>
        /// Creates a flatness grid raw data track.
        /// </summary>
        /// <param name="channel">The channel info object.</param>
        /// <param name="targetInfo">The target info object.</param>
        /// <returns>A ResultInfo object.</returns>
        private TestResult CreateTestResult(ChannelInfo channel, TargetInfo targetInfo)
        {
            TestResult testResult = new TestResult();

            // Get readings
            if (this.m_type == FlatnessType.Grid)
            {
                CreateGridReadings(channel, testResult);
            }
            else
            {
                CreateMoodyReadings(channel, testResult);
            }

            IDictionary<string, object> testParameters = CreateTestParameters();
            testResult.TestParameters = testParameters;
            testResult.Operator = m_author;
            return testResult;
        }

        /// <summary>
        /// Creates the test readings object for a moody test.
        /// </summary>
        /// <param name="channel"> The chanel information.</param>
        /// <param name="tr">The test result object.</param>
        private void CreateMoodyReadings(ChannelInfo channel, TestResult tr)
        {
            // Use targets to get recorded data counts for axes.
            int xCount = (((int)this.m_targets[0]) + 1);
            int yCount = (((int)this.m_targets[1]) + 1);
            int diagCount = (((int)this.m_targets[2]) + 1);

            int i = 0;
            foreach (KeyValuePair<string, List<double>> channelReadings in m_readings)
            {
                int readingCount = this.m_readings.Count;

                // The first three runs, in the order m_readings enumerates, are cut to the X
                // count. The next three are cut to the Y count, and every later run to the
                // diagonal count. Extra values in a run are dropped.
                if (i < 3)
                {
                    readingCount = xCount;
                }
                else if (i >= 3 && i < 6)
                {
                    readingCount = yCount;
                }
                else
                {
                    readingCount = diagCount;
                }

                TestRun testRun = new TestRun(channel.Unit);
                testRun.Key = channelReadings.Key;
                List<ChannelReading> channelReadingList = new List<ChannelReading>();
                int count = 1;
                foreach (double val in channelReadings.Value)
                {
                    if (count > readingCount)
                    {
                        break;
                    }

                    channelReadingList.Add(new ChannelReading()
                    {
                        Value = new Reading<Measurement>(new Measurement(val, channel.Unit))
                    });
                    count++;
                }

                testRun.ChannelMeasurements.Add(channel.Name, channelReadingList);
                tr.Runs.Add(testRun);
                i++;
            }
        }

        /// <summary>
        /// Creates the test readings object.
        /// </summary>
        /// <param name="channel"> The chanel information.</param>
        /// <param name="tr">The test result object.</param>
        private void CreateGridReadings(ChannelInfo channel, TestResult tr)
        {
            foreach (KeyValuePair<string, List<double>> channelReadings in m_readings)
            {
                TestRun testRun = new TestRun(channel.Unit);
                testRun.Key = channelReadings.Key;
                List<ChannelReading> channelReadingList = new List<ChannelReading>();
                foreach (double val in channelReadings.Value)
                {
                    channelReadingList.Add(new ChannelReading()
                    {
                        Value = new Reading<Measurement>(new Measurement(val, channel.Unit))
                    });
                }

                testRun.ChannelMeasurements.Add(channel.Name, channelReadingList);
                tr.Runs.Add(testRun);
            }
        }

        /// <summary>
        /// Creates the environmental log.
        /// </summary>
        /// <param name="doc">The iTest document object.</param>
        /// <returns>
        /// Dictionary of ChannelReading List.
        /// </returns>
        private IDictionary<string, List<ChannelReading>> CreateEnvironmentalLog(ITestDocument doc)
        {
            Dictionary<string, List<ChannelReading>> envLog = new Dictionary<string, List<ChannelReading>>();

            // Env channels and the env log are only produced when a date log line yielded at least
            // one timestamp. Otherwise the parsed env values are dropped.
            if (this.m_timeStamps != null)
            {
                if (this.m_timeStamps.Count > 0)
                {
                    foreach (KeyValuePair<string, IList<Measurement>> pair in this.m_envLog)
                    {
                        // The channel unit is taken from the first measurement, so an env entry
                        // whose list parsed to nothing throws here.
                        IUnit iUnit = pair.Value[0].Unit;
                        // Env channels are added under their label next to the "Flatness" channel,
                        // so a label equal to an existing channel name makes Add throw.
                        doc.Channels.Add(pair.Key, new ChannelInfo(pair.Key, "Env", iUnit) { EquipmentItemName = string.Empty });
                        List<ChannelReading> value = this.CreateChannelReadings(pair.Key, iUnit);
                        envLog.Add(pair.Key, value);
                    }
                }
            }

            return envLog;
        }

        /// <summary>
        /// Creates the channel reading list.
        /// </summary>
        /// <param name="key">key name.</param>
        /// <param name="unit">unit of value.</param>
        /// <returns>
        /// List of ChannelReading.
        /// </returns>
        private List<ChannelReading> CreateChannelReadings(string key, IUnit unit)
        {
            List<ChannelReading> readingList = new List<ChannelReading>();
            int index = 0;
            foreach (Measurement val in this.m_envLog[key])
            {
                ChannelReading reading = new ChannelReading();
                // Each measurement is paired with the timestamp at the same position. A list
                // holding more measurements than there are timestamps throws
                // ArgumentOutOfRangeException.
                reading.TimeStamp = this.m_timeStamps[index];
                reading.Value = new Reading<Measurement>(val);
                readingList.Add(reading);
                index++;
            }

            return readingList;
        }

        /// <summary>
        /// Gets the list of readings for the target data.
        /// </summary>
        /// <param name="channalUnit">Channel measurement unit.</param>
        /// <param name="targ">The targinfo with any names or options for the targets.</param>
        /// <returns>An empty list.</returns>
        private IList<double> GetReadings(IUnit channalUnit, TargetInfo targ)
        {
            List<double> readings = new List<double>();
            return readings;
        }

        /// <summary>
        /// Gets the test parameters.
        /// </summary>
        /// <returns>Test parameter dictionary.</returns>
        private IDictionary<string, object> CreateTestParameters()
        {
            Dictionary<string, object> parameters = new Dictionary<string, object>();
            if (this.m_type == FlatnessType.Grid)
            {
                AddGridTestParams(parameters);
            }
            else
            {
                AddMoodyTestParams(parameters);
            }

            return parameters;
        }

        /// <summary>
        /// Adds the grid test parameters.
        /// </summary>
        /// <param name="parameters">The test parameter list.</param>
        private void AddGridTestParams(Dictionary<string, object> parameters)
        {
            // Calcualte GridX
            this.m_gridX = this.m_footSize * m_xReads;
            this.m_gridY = this.m_footSize * m_yReads;

            IUnit millimetres = null;
            IUnit micrometres = null;

            // If the catalogue lacks these units, the measurements are built with a null unit
            // rather than failing. A missing "UT_LENGTH" dimension throws KeyNotFoundException.
            if (m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units.ContainsKey("millimetres"))
            {
                millimetres = m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units["millimetres"];
            }

            if (m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units.ContainsKey("micrometres"))
            {
                micrometres = m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units["micrometres"];
            }

            Measurement gridX = new Measurement(m_gridX, millimetres);
            Measurement gridY = new Measurement(m_gridY, millimetres);
            Measurement footSize = new Measurement(m_footSize, millimetres);
            Measurement rh1 = new Measurement(m_rh1, micrometres);
            Measurement rh2 = new Measurement(m_rh2, micrometres);
            Measurement rh3 = new Measurement(m_rh3, micrometres);
            Measurement rh4 = new Measurement(m_rh4, micrometres);

            // Additional Parameters
            parameters.Add("GRID_X", gridX);
            parameters.Add("GRID_Y", gridY);
            parameters.Add("X_COUNT", m_xCount);
            parameters.Add("Y_COUNT", m_yCount);
            parameters.Add("X_READS", m_xReads);
            parameters.Add("Y_READS", m_yReads);
            parameters.Add("REF_X1", m_refX1);
            parameters.Add("REF_Y1", m_refY1);
            parameters.Add("REF_X2", m_refX2);
            parameters.Add("REF_Y2", m_refY2);
            parameters.Add("RH_1", rh1);
            parameters.Add("RH_2", rh2);
            parameters.Add("RH_3", rh3);
            parameters.Add("RH_4", rh4);
            parameters.Add("FOOT_SIZE", footSize);
        }

        /// <summary>
        /// Adds the moody test parameters.
        /// </summary>
        /// <param name="parameters">Existing parameter list.</param>
        private void AddMoodyTestParams(Dictionary<string, object> parameters)
        {
            IUnit millimetres = null;
            if (m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units.ContainsKey("millimetres"))
            {
                millimetres = m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units["millimetres"];
            }

            // A zero GRID Y means GRID X held a radius. Each side becomes radius / 1.414, for
            // example 500 gives about 353.6. The original radius is stored under "RADIUS".
            if (this.m_gridY == 0)
            {
                double radius = this.m_gridX;
                // Both fields are overwritten, so the values read from the file are lost after
                // this call.
                this.m_gridX = this.m_gridY = radius / 1.414;
                Measurement radiusX = new Measurement(radius, millimetres);
                parameters.Add("RADIUS", radiusX);
            }

            // This is reached with both values zero only when the radius above was zero too. In
            // that case the dimensions fall back to foot size times the first two targets, for
            // example 25 * 10 = 250.
            if (this.m_gridX == 0)
            {
                if (this.m_gridY == 0)
                {
                    // Calculate movement dimensions in mm.
                    this.m_gridX = this.m_footSize * this.m_targets[0];
                    this.m_gridY = this.m_footSize * this.m_targets[1];
                }
            }

            Measurement gridX = new Measurement(m_gridX, millimetres);
            Measurement gridY = new Measurement(m_gridY, millimetres);
            Measurement footSize = new Measurement(m_footSize, millimetres);

            // Additional Parameters
            parameters.Add("GRID_X", gridX);
            parameters.Add("GRID_Y", gridY);
            parameters.Add("FOOT_SIZE", footSize);
        }

        /// <summary>
        /// Gets the channel info for the channel.
        /// </summary>
        /// <returns>ChannelInfo object.</returns>
        private ChannelInfo GetChannelInfo()
        {
            IUnit millimetres = m_unitService.FindUnit("millimetres", "UT_LENGTH");
            string name = "Flatness";
            string attribute = "Grid";
            if (this.m_type == FlatnessType.Moody)
            {
                attribute = "Moody";
            }

            // The channel is always named "Flatness", in millimetres. Only its attribute changes
            // between "Grid" and "Moody".
            ChannelInfo flatness = new ChannelInfo(name, attribute, millimetres, false);

            return flatness;
        }

        /// <summary>
        /// Validate class.
        /// </summary>
        private void Validate()
        {
        }
    }
}
