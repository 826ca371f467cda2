/*
 * Reads a straightness calibration file from a stream into a CalibrationTestDocument with a single
 * "ATB" channel of deviations. Deserialize first tries RTFileParser and a load path that reads the
 * inherited sections, validates the header and builds the document. During building, the target
 * sequence is set before the deviations are parsed into measurements and grouped into runs. Any
 * exception on that path, a failed validation included, hands the stream to StaFileParserOld
 * instead. Flags[2] is recorded as a straightness optics test parameter.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Text;
    using Model.Constants;
    using Model.Interface;
    using Model.Library;
    using Model.Test;
    using BusinessEntities.Adapters;
    using Net; 
    using UnitService.Interface;
    using System.Diagnostics.CodeAnalysis;    
    
    public class StaTestDocumentFormatter : XLDocumentFormatterBase
    {
        #region Construction

        /// <summary>
        /// This body runs after the chained constructor has set the measurement unit to
        /// millimetres. A formatter built through this overload therefore reads deviations in
        /// micrometres, while one built with an explicit encoding keeps millimetres.
        /// </summary>
        public StaTestDocumentFormatter(IUnitService unitService) : this(unitService, Encoding.ASCII) 
        {
            if (unitService != null)
            {                
                this.MeasurementUnit = unitService.FindUnit("micrometres", "UT_LENGTH");
            }
        }

        /// <summary>
        /// Rejects a null service or encoding and stores the service. The measurement unit is
        /// millimetres unless the one-argument constructor replaces it.
        /// </summary>
        public StaTestDocumentFormatter(IUnitService unitService, Encoding encoding)
        {
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(encoding, "encoding");

            this.UnitService = unitService;            

            if (unitService != null)
            {
                this.MeasurementUnit = unitService.FindUnit("millimetres", "UT_LENGTH");
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// This overload and the next two supply Encoding.Default for a missing encoding and an
        /// empty string for a missing name, then delegate to the four-argument overload.
        /// </summary>
        public override ITestDocument Deserialize(Stream stream)
        {
            return this.Deserialize(stream, Encoding.Default, string.Empty);
        }

        public override ITestDocument Deserialize(Stream stream, Encoding en)
        {
            return this.Deserialize(stream, en, string.Empty);
        }

        public override ITestDocument Deserialize(Stream stream, string name)
        {
            return this.Deserialize(stream, Encoding.Default, name);
        }

        /// <summary>
        /// Tries the current format first and falls back to the old parser on any exception. An
        /// unreadable stream is rejected before either attempt.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public override ITestDocument Deserialize(Stream stream, Encoding en, string testName)
        {
            Guard.ArgumentNotNull(stream, "stream");

            ITestDocument document = null;

			if (!stream.CanRead)
			{
                throw new ArgumentException(Properties.Resources.Argument_StreamNotReadable, "stream");
			}

            // WrappedStream prevents the stream from being closed by the reader object
            var ws = new WrappedStream(stream, false);
   			
            // Parsing, loading and validation all sit inside the try. So an InvalidDataException
            // for a wrong owner, wrong file type or odd run count also leads to the fallback, not
            // to the caller.
            try
            {
                this.Parser = RTFileParser.Parse(ws, en);
                this.Name = testName;
                document = this.LoadDocument();
            }
            catch (Exception)
            {
                // Not a readable file of the current format, so fall back to the old STA file parser.
                var fp = new StaFileParserOld(this.UnitService, testName);
                // The old parser gets the caller's original stream and the test name, and its
                // document is returned unchanged. Only this path closes the stream. After a
                // successful first attempt, the caller's stream stays open.
                document = fp.Parse(stream);

             // closing the stream once finished
                stream.Close();
            }
            return document;
        }

        public override void Serialize(Stream stream, ITestDocument document)
        {
            
        }        
        #endregion

        #region Private Methods
        /// <summary>
        /// Builds one TestRun per kept run index, each filled with the actual position, nominal
        /// position and "ATB" reading of every target, picked by adptr.GetIndex. With padded runs,
        /// odd indices are skipped without advancing the numbering, so runs 0, 2 and 4 become
        /// numbers 1, 2 and 3.
        /// </summary>
        private static void GetTestRuns(ITestMethod method, IList<ITestRun> runs, List<TestMeasurement> measurements, int numRuns, bool reversedSense, bool containsPaddedRuns, MeasurementAdapter adptr)
        {
            var runCount = 1;

            for (var run = 0; run < numRuns; run++)
            {
                if (containsPaddedRuns && run % 2 == 1)
                {                    
                    continue;
                }

                var testrun = new TestRun(method.TargetInfo.TargetUnit);
                testrun.Number = runCount;
                // The number is assigned first because this call may advance runCount for the
                // following run.
                runCount = SetApproachDirectionForTestRun(method, reversedSense, runCount, run, testrun);

                var channelReadings = new List<ChannelReading>();
                // The list is registered before the target loop, which appends to it through the
                // "ATB" key.
                testrun.ChannelMeasurements.Add("ATB", channelReadings);

                for (var t = 0; t < method.TargetInfo.NumberOfTargets; t++)
                {
                	ApproachDirectionKind targetAppDirection;

                	int i = adptr.GetIndex(run, t, out targetAppDirection);
                    testrun.ActualTargets.Add(measurements[i].ActualTargetPosition);
                    testrun.NominalTargets.Add(measurements[i].Target.NominalPosition);
                    testrun.ChannelMeasurements["ATB"].Add(measurements[i].Channels["ATB"]);
                }

                runs.Add(testrun);               
            }
        }

        /// <summary>
        /// Sets the run's approach direction and returns the next run number. Bidirectional runs
        /// come in pairs that share a number. The even run keeps its constructed direction, or
        /// Reverse under reversed sense. The odd run is Reverse, or Forward under reversed sense,
        /// and advances the count, so runs 0 and 1 are number 1. Unidirectional runs advance the
        /// count every time and are Reverse under reversed sense.
        /// </summary>
        private static int SetApproachDirectionForTestRun(ITestMethod method, bool reversedSense, int runCount, int run, TestRun testrun)
        {
            if (method.TargetInfo.IsBidirectional)
            {                   
                if (run % 2 == 1)
                {
                    testrun.ApproachDirection = ApproachDirectionKind.Reverse;

                    if (reversedSense)
                    {
                        // yes from RTL file, inverted sense therefore towards transducer                        
                        testrun.ApproachDirection = ApproachDirectionKind.Forward;
                    }
                    
                    runCount++;
                }

                else if (reversedSense)
                {
                    testrun.ApproachDirection = ApproachDirectionKind.Reverse;
                }
            }
            else
            {
                if (reversedSense)
                {
                    testrun.ApproachDirection = ApproachDirectionKind.Reverse;
                }

                runCount++;
            }
            return runCount;
        }

        /// <summary>
        /// Creates the document with one "ATB" channel labelled "Straightness" in the measurement
        /// unit, then fills it from the parsed sections. Comments are populated before the test
        /// parameters here. The optics entry is added after the inherited test parameters.
        /// </summary>
        private ITestDocument CreateDocument()
        {
            var unitMillimetres = this.UnitService.FindUnit("millimetres", "UT_LENGTH");

            var document = new CalibrationTestDocument();
            document.Name = this.Name;

            document.Channels = new Dictionary<string, ChannelInfo>();
            var channelInfo = new ChannelInfo("ATB", "Straightness", this.MeasurementUnit);
            document.Channels.Add("ATB", channelInfo);
            this.SetTitle(document.Method);
            this.SetStandard(document.Method);
            // This must come before PopulateDeviations, which reads the target positions, target
            // count, bidirectionality and run count from method.TargetInfo.
            this.GenerateTargetSequence(document.Method);
            this.PopulateMachineDefinition(document);
            this.PopulateInstrument(document.Method);
            var result = document.Result as TestResult;
            this.PopulateUserInfo(result);
            this.PopulateEquipmentList(result);
            this.PopulateEnvironmentLog(document, result);
            this.PopulateComments(document);
            this.PopulateTestParameters(result);
            this.PopulateTestParametersOptics(result);
            var runs = new List<ITestRun>();
            // Runs are gathered in a fresh list and attached to the result once all are built.
            this.PopulateDeviations(document.Result, document.Method, runs);
            document.Result.Runs = runs;
            this.PopulateDate(document);

            this.PopulateSoftwareRecord(document);
            // Called after every populate step, so it works on the complete runs and header data.
            document.UpdateDerivedInfo();
            return document;
        }

        /// <summary>
        /// Target positions are in millimetres, or in target position numbers when pseudo targets
        /// were added. NumberOfRuns is half of RunCount, which validation has already required to
        /// be even, so RunCount 8 gives 4.
        /// </summary>
        private void GenerateTargetSequence(ITestMethod method)
        {            
            var unitMillimetres = this.UnitService.FindUnit("millimetres", "UT_LENGTH");
            if (this.PseudoTargetsAdded)
            {
                unitMillimetres = this.UnitService.FindUnit("Target_Position_Number", "UT_POSITION");                
            }

            var targInfo = new TargetInfo(this.Targets, unitMillimetres);
            targInfo.ContainsPseudoTargets = this.PseudoTargetsAdded;
            targInfo.RunSequenceKind = this.RunSequenceKind;
            targInfo.TargetSequenceKind = this.TargetSequenceKind;
            targInfo.IsBidirectional = this.IsTestBidirectional();
            targInfo.NumberOfRuns = this.RunCount / 2;
            method.TargetInfo = targInfo;
        }

        /// <summary>
        /// A Flags[2] of 0 records LongRange optics, and any other value records ShortRange.
        /// </summary>
        private void PopulateTestParametersOptics(TestResult results)
        {
            if (this.Flags[2] == 0)
            {
                results.TestParameters.Add(new KeyValuePair<string, object>("StraightnessOptics", "LongRange"));
            }
            else
            {
                results.TestParameters.Add(new KeyValuePair<string, object>("StraightnessOptics", "ShortRange"));          
            }       
        }

        /// <summary>
        /// The owner must be "Straight" ignoring case, so "STRAIGHT" passes. The trimmed file type
        /// must start with "st" ignoring case, so " STA" passes. RunCount must be even. Any failure
        /// throws InvalidDataException, which Deserialize catches and answers with the old parser.
        /// </summary>
        private void ValidateTestParameters()
        {
            if (String.Compare(this.Owner, "Straight", true, CultureInfo.InvariantCulture) != 0)
            {
                throw new InvalidDataException();
            }

            if (!this.FileType.Trim().StartsWith("st", true, CultureInfo.InvariantCulture))
            {
                throw new InvalidDataException();
            }

            // If not, the file would be invalid
            if (this.RunCount % 2 != 0)
            {
                throw new InvalidDataException();               
            }         
        }
        
        /// <summary>
        /// Reads the header, target data, instrument settings, user text and runs sections in
        /// order. It validates before building, so no document is created for a rejected file.
        /// </summary>
        private ITestDocument LoadDocument()
        {
            this.ReadHeaderSection();
            this.ReadTargetDataSection();
            this.ReadInstrumentSettings();
            this.ReadUserTextSection();
            this.ReadRunsSection();
            this.ValidateTestParameters();
            return this.CreateDocument();
        }

        /// <summary>
        /// Treats every "value" element at any depth in the DEVIATIONS section as a deviation line.
        /// It turns these into measurements, decides whether runs are padded and groups the
        /// measurements into runs.
        /// </summary>
        private void PopulateDeviations(ITestResult result, ITestMethod method, IList<ITestRun> runs)
        {
            var deviations = this.Parser.FindSection("DEVIATIONS");

            var devList = from deviation in deviations.Descendants() where deviation.Name == "value" select deviation;

            var measurements = new List<TestMeasurement>();

            var targetSet = 1;

            var prevTarget = 0.0;

            // Starting at 1 and 0 means the first line is taken as first in its set, with a
            // previous target position of 0.
            this.GetTargetSet(method, devList, measurements, ref targetSet, ref prevTarget);

            var containsPaddedRuns = false;

            var numRuns = this.RunCount;
           
            // The first measurement's direction fixes the sense for all runs. With no
            // measurements, First throws InvalidOperationException.
            var reversedSense = measurements.First().Target.ApproachDirection == ApproachDirectionKind.Reverse;

            // Only unidirectional tests are checked. If the measurement count over the target
            // count differs from NumberOfRuns, runs are padded. For example, 40 measurements over
            // 4 targets with NumberOfRuns 5 gives numRuns 10.
            if (!method.TargetInfo.IsBidirectional && measurements.Count / method.TargetInfo.NumberOfTargets != method.TargetInfo.NumberOfRuns)
            {
                containsPaddedRuns = true;

                numRuns = measurements.Count / method.TargetInfo.NumberOfTargets;
            }

            var adptr = new MeasurementAdapter(method.TargetInfo, containsPaddedRuns);

            GetTestRuns(method, runs, measurements, numRuns, reversedSense, containsPaddedRuns, adptr);
        }

        /// <summary>
        /// Parses each "value" line, in order, into a TestMeasurement whose target and approach
        /// direction come from the target number. It updates targetSet and prevTarget through the
        /// ref arguments.
        /// </summary>
        private void GetTargetSet(ITestMethod method, IEnumerable<XElement> devList, List<TestMeasurement> measurements, ref int targetSet, ref double prevTarget)
        {
            foreach (var test in devList)
            {
                var tokens = test.Value.Split(new[] { ' ', '\t' });

                // The check counts raw split pieces, empty ones included. So a line with only one
                // separator, such as "3 5", is skipped and adds no measurement.
                if (tokens.Count() < 3)
                {
                    continue;
                }

                var tokenWithoutSpace = tokens.Where(token => token.Length > 0);

                int trgtNumber = int.Parse(tokenWithoutSpace.ElementAt(0));

                // The second non-empty token is the 1-based target number used to index Targets,
                // and the third is the deviation.
                int trgt = int.Parse(tokenWithoutSpace.ElementAt(1));

                // The value is parsed in English number format. It becomes NaN when the token
                // contains NullDeviation and is then stored as an invalid reading.
                var val = tokenWithoutSpace.ElementAt(2).Contains(NullDeviation) ? double.NaN : double.Parse(tokenWithoutSpace.ElementAt(2), NumberStyles.Float, CultureInfo.GetCultureInfo("en"));

                // Counts all "value" elements, skipped short lines included, and is recounted on
                // every iteration.
                var targetCount = devList.Count();

                var appDir = ApproachDirectionKind.Forward;

                appDir = GetApproachDirection(method, devList, targetSet, prevTarget, trgt, targetCount, appDir);

                var readings = new Dictionary<string, ChannelReading>();
                var reading = new ChannelReading();
                reading.Value = new Reading<Measurement>(new Measurement(val, this.MeasurementUnit),!double.IsNaN(val));
                readings.Add("ATB", reading);

                var target = new Target(method.TargetInfo.Targets[trgt - 1], appDir);
                var measurement = new TestMeasurement(readings, target);
                measurements.Add(measurement);
                // Keeps this target's position for the next line's direction check.
                prevTarget = method.TargetInfo.Targets[trgt - 1].Quantity;

                // Cycles targetSet from 1 to NumberOfTargets and back to 1, so with 4 targets it
                // runs 1, 2, 3, 4, 1.
                if (targetSet % method.TargetInfo.NumberOfTargets == 0)
                {
                    targetSet = 0;
                }

                targetSet++;                
            }
        }
        #endregion
    }
}
