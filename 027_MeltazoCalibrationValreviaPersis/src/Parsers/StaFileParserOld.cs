/*
 * Reads a line-based text test file through a state machine that moves from Header to Targets,
 * then UserInfo, Deviations and Terminate. The header supplies the target count. The target
 * section supplies positions followed by flags. The user-text section supplies ordered fields and
 * the run count, which sizes the deviation storage, so Target-count must appear before RUN-COUNT.
 * Deviation lines fill that storage by run and target. After the last line, ConstructTestDocument
 * validates the flags, swaps in numbered pseudo targets when every position is equal, and builds
 * the method, runs and parameters. It then checks the run count against the direction mode.
 */
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Persistence.Properties;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Globalization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    /// <summary>
    /// Parser state lives in fields that Parse resets on each call, so one instance can parse
    /// several streams in turn but not concurrently.
    /// </summary>
    public class StaFileParserOld
    {
        private readonly IUnitService            m_unitService;
        private ITestDocument                    m_test;
        private int                              m_numTargets;
        private int                              m_numRuns;
        private List<double>                     m_targets;
        private List<int>                        m_flags;

        private string                           m_machineName;
        private string                           m_machineSerialNo;
        private string                           m_machineAxis;
        private string                           m_location;
        private string                           m_testTitle;
        private string                           m_author;
        private DateTime                         m_testDate;
        private RunData[]                        m_runDeviations;
        private ParserStates                     m_state;
        private string                           m_testName;
        private IUnit                            m_nominalTargUnit;
        /// <summary>
        /// Counts the user-text lines read so far; the position of a line, not its key, decides
        /// which field it fills.
        /// </summary>
        private int                              m_userTextIndex;
        private Dictionary<string, string>       m_notes;

        /// <summary>
        /// Set by GeneratePseudoTargets; later steps read it to switch units and add the
        /// SingleTargetPosition parameter.
        /// </summary>
        private bool                             m_pseudoTargetsAdded;
        private double                           m_singleTargetPosition;

        /// <summary>
        /// Set when any deviation matches the faulty marker; PreValidateData then rejects the file.
        /// </summary>
        private bool                             m_isContainInvalidData = false;

        /// <summary>
        /// Deviations within 1 of this value are treated as faulty.
        /// </summary>
        private const double                     FaultyDeviationValue = -1e20;

        public StaFileParserOld(IUnitService unitService, string testName)
        {
            m_unitService = unitService;
            m_testName    = testName;
            m_targets     = new List<double>();
            m_flags       = new List<int>();
            m_notes       = new Dictionary<string, string>();
        }

        public bool IsContainingInvalidData
        {
            get { return m_isContainInvalidData; }
            set { m_isContainInvalidData = value; }
        }

        /// <summary>
        /// The stream must be seekable because it is rewound to the start. Disposing the
        /// StreamReader also closes the caller's stream.
        /// </summary>
        public ITestDocument Parse(Stream stream)
        {
            IsContainingInvalidData = false;
            m_targets            = new List<double>();
            m_flags              = new List<int>();
            m_notes              = new Dictionary<string, string>();
            m_userTextIndex      = 0;
            m_pseudoTargetsAdded = false;
            m_test  = new CalibrationTestDocument();
            m_state = ParserStates.Header;
            stream.Seek(0, SeekOrigin.Begin);

            using (TextReader reader = new StreamReader(stream, true))
            {
                string line = reader.ReadLine();
                while (line != null)
                {
                    line = line.Trim();
                    // Each trimmed line goes to the handler for the current state, and that
                    // handler may advance the state for the following lines.
                    ParseTokens(line);
                    line = reader.ReadLine();
                }
                m_test = ConstructTestDocument();
                return m_test;
            }
        }

        private ITestDocument ConstructTestDocument()
        {
            // Runs first, so the flag indexes 0 to 2 used below are known to exist.
            PreValidateData();

            CalibrationTestDocument result = new CalibrationTestDocument();

            result.AxesUnderTest = new MachineAxes()
            {
                Machine = new MachineInfo(m_machineName, m_machineSerialNo, m_location),
            };

            result.AxesUnderTest.Axes.Add(new MachineAxis() { Kind = "Linear", Name = m_machineAxis });

            // The variable named metres holds micrometres and is used for deviations. Targets use
            // millimetres, and nominal targets use metres.
            IUnit metres       = m_unitService.FindUnit("micrometres", "UT_LENGTH");
            IUnit millimetres  = m_unitService.FindUnit("millimetres", "UT_LENGTH");
            m_nominalTargUnit  = m_unitService.FindUnit("metres", "UT_LENGTH");

            // Must run before the units are picked and the method is built, because it can replace
            // m_targets and sets m_pseudoTargetsAdded.
            m_targets = GeneratePseudoTargets(m_targets);

            if (m_pseudoTargetsAdded)
            {
                // With pseudo targets, both target units become plain position numbers.
                millimetres       = m_unitService.FindUnit("Target_Position_Number","UT_POSITION");
                m_nominalTargUnit = m_unitService.FindUnit("Target_Position_Number", "UT_POSITION");
            }

            ChannelInfo       ci = new ChannelInfo("ATB", "Straightness", metres);
            result.Channels.Add("ATB", ci);

            result.Name      = m_testName;
            result.Method    = ConstructTestMethod(millimetres);
            result.Result    = ConstructTestResult(metres, millimetres, result.Method);
            result.Comments  = m_notes;
            result.Date      = m_testDate;

            result.UpdateDerivedInfo();

            PopulateTestParameters(result);
            PopulateTestParametersOptics(result.Result);
            PostValidateData(result);

            return result;
        }

        /// <summary>
        /// This method is workaround for support of frequency response test
        /// where all target positions are same and represent the position 
        /// of the center point of hexapode. This implementation of file parser
        /// assumes that instead of metric targets group of pseudo targets starting
        /// from 1 and incremented by 1 for each occurence. 
        /// </summary>
        private List<double> GeneratePseudoTargets(List<double> actualTargets)
        {
            if (actualTargets.Count > 0)
            {
                // Compares neighbours pairwise and stops at the first difference. A single-entry
                // list counts as all the same and becomes [1].
                double prev = actualTargets.First();
                bool allTargetsSame = true;
                for (int i = 1; i < actualTargets.Count; i++)
                {
                    if (prev != actualTargets[i])
                    {
                        allTargetsSame = false;
                        break;
                    }
                    prev = actualTargets[i];
                }

                // For example, targets [250, 250, 250] become [1, 2, 3], and 250 is kept in
                // m_singleTargetPosition.
                if (allTargetsSame)
                {
                    m_pseudoTargetsAdded = true;
                    m_singleTargetPosition = actualTargets[0];
                    int lastTarget = 1;
                    List<double> pseudoTargets = new List<double>();
                    for (int i = 0; i < actualTargets.Count; i++)
                    {
                        pseudoTargets.Add(lastTarget);
                        lastTarget++;                        
                    }

                    return pseudoTargets;
                }
            }

            // An empty list, or one with differing positions, is returned unchanged.
            return actualTargets;
        }      

        private void PostValidateData(CalibrationTestDocument test)
        {
            // In bidirectional mode every run in the file becomes a result run, so the counts must
            // match exactly.
            if (test.Method.TargetInfo.IsBidirectional)
            {
                if (test.Result.Runs.Count != m_numRuns)
                {
                    throw new FileParseException(Resources.FileParser_Exception_InvalidData);
                }
            }
            else
            {
                // Unidirectional results keep only the even-indexed runs, so the expected count is
                // half the file's run count, rounded up.
                if (test.Result.Runs.Count != (m_numRuns + 1) / 2)
                {
                    throw new FileParseException(Resources.FileParser_Exception_InvalidData);
                }
            }            
        }

        private void PopulateTestParameters(CalibrationTestDocument test)
        {          
            // Only pseudo-target files record the real shared position, with the unit picked by
            // the first flag. A flag other than 0, 1 or 2 leaves the unit null.
            if (m_pseudoTargetsAdded)
            {
                IUnit unit = null;
                switch (m_flags[0])
                {
                    case 0:
                        unit = m_unitService.FindUnit("millimetres", "UT_LENGTH");
                        break;
                    case 1:
                        unit = m_unitService.FindUnit("inches", "UT_LENGTH");
                        break;
                    case 2:
                        unit = m_unitService.FindUnit("degrees", "UT_ANGLE");
                        break;
                    default:
                        break;
                }

                test.Result.TestParameters.Add(new KeyValuePair<string, object>("SingleTargetPosition",
                                               new Measurement(m_singleTargetPosition, unit)));
            }
        }

        private void PreValidateData()
        {
            // Flags 0 to 2 are indexed directly later, so fewer than three flags is a parse error.
            if ((m_flags == null) || (m_flags.Count < 3))
            {
                throw new FileParseException(Resources.FileParser_Exception_InvalidData);
            }

            // Flag 1 equal to 0 means bidirectional, where runs come in forward and reverse pairs,
            // so an odd run count is rejected.
            if ((m_flags[1] == 0) && (m_numRuns % 2 != 0))
            {
                throw new FileParseException(Resources.FileParser_Exception_InvalidData);
            }

            // Checked after the structural checks, so a file with both faults reports invalid data
            // rather than invalid readings.
            if (m_isContainInvalidData)
            {
                throw new FileParseException(Resources.FileParser_Exception_InvalidReadings);
            }
            

        }

        private void PopulateTestParametersOptics(ITestResult results)
        {
            // Flag 2 equal to 0 means long-range optics; any other value means short range.
            if (m_flags[2] == 0)
            {
                results.TestParameters.Add(new KeyValuePair<string, object>("StraightnessOptics", "LongRange"));
            }
            else
            {
                results.TestParameters.Add(new KeyValuePair<string, object>("StraightnessOptics", "ShortRange"));
            }
        }

        private TestResult ConstructTestResult(IUnit errUnit, IUnit targetUnit, ITestMethod tm)
        {
            TestResult results = new TestResult();

            results.Operator = m_author;

            bool isBiDirectional = tm.TargetInfo.IsBidirectional;

            int seqNo = 1;
            // Index i is the zero-based run in the file. Even indexes are forward and odd ones
            // reverse, and odd ones are dropped when unidirectional.
            for (int i = 0; i < m_numRuns; i++)
            {
                if ((i % 2 == 1) && (!tm.TargetInfo.IsBidirectional))
                {
                    continue;
                }

                TestRun run = new TestRun(targetUnit);
                run.NominalTargets = new MeasurementCollection(new List<double>(), m_nominalTargUnit);

                run.ApproachDirection = ApproachDirectionKind.Forward;
                if (i % 2 == 1)
                {
                    run.ApproachDirection = ApproachDirectionKind.Reverse;
                }

                var channelMeasurements = new List<ChannelReading>();
                // Reads tm.TargetInfo.Targets and the deviation arrays up to m_numTargets, so both
                // must hold at least that many entries.
                for (int j = 0; j < m_numTargets; j++)
                {
                    run.ActualTargets.Add(tm.TargetInfo.Targets[j]);
                    run.NominalTargets.Add(tm.TargetInfo.Targets[j]);
                    // Each deviation becomes a reading in the error unit, with the reading's flag
                    // set to true.
                    var reading = new Reading<Measurement>(new Measurement(m_runDeviations[i].Values[j], errUnit), true);
                    channelMeasurements.Add(new ChannelReading {Value = reading});
                }

                run.ChannelMeasurements.Add("ATB", channelMeasurements);
                run.Number = seqNo;
                
                // Unidirectional runs are numbered 1, 2, 3 in turn. Bidirectional pairs share a
                // number that advances after each reverse run, so four runs give 1F, 1R, 2F, 2R.
                if (!isBiDirectional)
                {
                    seqNo++;
                }
                else
                {
                    if (i % 2 == 1)
                        seqNo++;
                }
                results.Runs.Add(run);
            }

            return results; 
        }

        private TestMethod ConstructTestMethod(IUnit targUnit)
        {
            TestMethod method   = new TestMethod();
            TargetInfo ti       = new TargetInfo(m_targets, targUnit);
            ti.TargetSequenceKind = TargetSequenceKind.Linear;
            ti.ContainsPseudoTargets = m_pseudoTargetsAdded;

            // Bidirectional files report run pairs, so 6 runs in the file give NumberOfRuns 3;
            // otherwise every run counts.
            if (m_flags[1] == 0)
            {
                ti.NumberOfRuns     = m_numRuns / 2;
                ti.IsBidirectional  = true;
                ti.RunSequenceKind  = RunSequenceKind.Alternate;
            }
            else
            {
                ti.NumberOfRuns     = m_numRuns;
                ti.IsBidirectional  = false;
                ti.RunSequenceKind  = RunSequenceKind.Sequential;
            }

            method.TargetInfo   = ti;
            method.Title        = m_testTitle;
            return method;
        } 

        private void ParseTokens(string line)
        {
            switch (m_state)
            {
                case ParserStates.Header:
                    {
                        ParseHeaderTokens(line);
                        break;
                    }
                case ParserStates.UserInfo:
                    {
                        ParseUserInfo(line);
                        break;
                    }
                case ParserStates.Targets:
                    {
                        ParseTargetSequence(line);
                        break;
                    }
                case ParserStates.Deviations:
                    {
                        ParseDeviations(line);
                        break;
                    }
                // Lines arriving in the Terminate state, after EOF, are ignored.
                default:
                    {
                        break;
                    }
            }

        }

        private void ParseDeviations(string line)
        {
            if (line.Contains("EOF"))
            {
                m_state = ParserStates.Terminate;
            }
            else
            {
                // The column header line inside the deviation block is skipped.
                if (line.Contains("Run Target Data"))
                {
                    return;
                }
                string[] separators = new string[] {" "};
                string[] tokens = line.Split(separators,StringSplitOptions.RemoveEmptyEntries);
                for (int i=0;i< tokens.Length;i++)
                {
                    // Only lines with exactly three tokens, run, target and deviation, are used.
                    // For example, "2 5 1.25" stores 1.25 at run index 1, target index 4.
                    if (tokens.Length == 3)
                    {
                        int runNumber;
                        // File numbers are 1-based and are turned into array indexes here. A token
                        // that fails to parse leaves the index at 0.
                        if (int.TryParse(tokens[0], out runNumber))
                        {
                            runNumber = runNumber - 1;
                        }
                        int targetNumber;
                        if (int.TryParse(tokens[1], out targetNumber))
                        {
                            targetNumber = targetNumber - 1;
                        }
                        double deviation;
                        // Parsed with English culture so a dot is the decimal separator. An
                        // unparseable value leaves 0.
                        double.TryParse(tokens[2], NumberStyles.Float, CultureInfo.GetCultureInfo("en"), out deviation);

                        if (Math.Abs(deviation - FaultyDeviationValue) < 1)
                        {
                            m_isContainInvalidData = true;
                            // -1.00000E+020 means invalid data in LaserXL and inverferometer types of STP files
                            deviation = double.NaN;
                        }

                        // Needs RUN-COUNT to have been read first, since that is what allocates
                        // m_runDeviations.
                        m_runDeviations[runNumber].Values[targetNumber] = deviation;                        
                    }
                }
            }
        }

        private void ParseUserInfo(string line)
        {            
            if (line.Contains("DEVIATIONS")) //end of user text.
            {
                m_state = ParserStates.Deviations;
                return;
            }
            // For example, "RUN-COUNT=4" sets four runs and allocates four arrays, each sized by
            // the target count from the header. This line does not advance m_userTextIndex.
            if (line.Contains("RUN-COUNT="))
            {
                string[] separators = new string[] {"="};
                string[] tokens = line.Split(separators,StringSplitOptions.RemoveEmptyEntries);
                if (tokens.Length > 1)
                {
                    m_numRuns = GetIntValueAt(tokens,1);
                    CreateRunsStorage(m_numRuns, m_numTargets);
                }
            }
            else
            {
                 // Splits on the first colon only, so a value that itself contains colons stays
                 // whole. A line with no colon gives a key with an empty value, and a blank line
                 // is not counted.
                 string[] tokens = line.Split(new char[] {':'},2,StringSplitOptions.RemoveEmptyEntries);

                 if (tokens.Length > 0)
                 {
                     string stringVal  = "";
                     if (tokens.Length > 1)
                     {
                         stringVal = tokens[1];
                     }

                     ParseUserInfoField(tokens[0].Trim(), stringVal.Trim());
                     m_userTextIndex ++;
                 }             

            }
        }

        private void ParseUserInfoField(string key, string textValue)
        {
            // Positions 0 to 6 map, in order, to machine name, serial number, test date, author,
            // axis, location and title.
            if (m_userTextIndex == 0)
            {
                m_machineName = textValue;
            }
            else
            {
                if (m_userTextIndex == 1)
                {
                    m_machineSerialNo = textValue;
                }
                else
                {
                    if (m_userTextIndex == 2)
                    {
                        m_testDate = ParserUtility.GetDateTime(textValue);
                    }
                    else
                    {
                        if (m_userTextIndex == 3)
                        {
                            m_author = textValue;
                        }
                        else
                        {
                            if (m_userTextIndex == 4)
                            {
                                m_machineAxis = textValue;
                            }
                            else
                            {
                                if (m_userTextIndex == 5)
                                {
                                    m_location = textValue;
                                }
                                else
                                {
                                    if (m_userTextIndex == 6)
                                    {
                                        m_testTitle = textValue;
                                    }
                                    else
                                    {
                                        // Every later line becomes a note keyed by its text before
                                        // the colon. A repeated key makes Dictionary.Add throw.
                                        m_notes.Add(key, textValue);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        private void CreateRunsStorage(int numRuns, int numTargs)
        {
            m_runDeviations = new RunData[numRuns];
            for (int i = 0; i < numRuns; i++)
            {
                // Each run gets an array of numTargs zeros that deviation lines overwrite.
                m_runDeviations[i] = new RunData(numTargs);
            }
        }

        private void ParseTargetSequence(string line)
        {
            if (line.Contains("USER-TEXT:")) //end of target sequence.
            {
                m_state = ParserStates.UserInfo;
            }
            else
            {
                string[] separators = new string[] {" "};
                string[] tokens = line.Split(separators,StringSplitOptions.RemoveEmptyEntries);
                // The first m_numTargets numeric tokens are positions and any further tokens are
                // flags. For example, with three targets, "0 100 200 0 1 0" gives targets 0, 100,
                // 200 and flags 0, 1, 0.
                for (int i = 0; i < tokens.Length; i++)
                {
                    // Splitting on spaces leaves tabs, so tokens made only of whitespace are
                    // skipped here.
                    if (!string.IsNullOrEmpty(tokens[i].Trim()))
                    {
                        if (m_targets.Count < m_numTargets)
                        {
                            double target = GetDoubleValueAt(tokens, i);
                            m_targets.Add(target);
                        }
                        else
                        {
                            int flag = GetIntValueAt(tokens, i);
                            m_flags.Add(flag);
                        }
                    }
                }
            }
        }

        private void ParseHeaderTokens(string line)
        {
            if (line.Contains("Targets :"))
            {
                m_state = ParserStates.Targets;
            }
            else
            {
                if (line.Contains("Target-count"))
                {
                    char[] delimiterChars = new char[] {'=',':'};
                    // For example, "Target-count = 12" splits into a label and " 12", and the
                    // whitespace is accepted by int.TryParse.
                    string[] sTokens      = line.Split(delimiterChars);

                    if (!string.IsNullOrEmpty(sTokens[1].Trim()))
                    {
                        m_numTargets = GetIntValueAt(sTokens, 1);
                    }
                } 
            }
        }

        private int GetIntValueAt(string[] tokens, int index)
        {
            // Gives -1 only when the token is missing. A token that fails to parse gives 0,
            // because TryParse overwrites the result.
            int result = -1;
            if ((tokens != null) && (tokens.Length > index))
            {
                int.TryParse(tokens[index], out result);
            }
            return result;
        }

        private double GetDoubleValueAt(string[] tokens, int index)
        {
            // A missing or unparseable token gives 0. English culture makes the dot the decimal
            // separator.
            double result = 0;
            if ((tokens != null) && (tokens.Length > index))
            {
                double.TryParse(tokens[index], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.GetCultureInfo("en"), out result);
            }

            return result;
        }
    }

    /// <summary>
    /// Holds one run's deviations, indexed by zero-based target number.
    /// </summary>
    internal class RunData
    {
        public RunData(int numTargets)
        {
            Values = new double[numTargets];
        }

        public double[] Values { get; set; }
    }
}
