namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    using Meltazo.Calibration.Valrevia.Model.Constants;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using Meltazo.Calibration.Valrevia.Model;
    using Meltazo.Calibration.Valrevia.Persistence.Properties;
    using Meltazo.Calibration.UnitService.Interface;

    using Meltazo.Net;

    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Xml.Linq;

    using Meltazo.Calibration.Valrevia.Model.Interface;

    using Meltazo.Calibration.Valrevia.BusinessEntities.Adapters;


    /// <summary>
    /// Formatter for RTA test document files.
    /// </summary>
    /// <example>
    /// Unidirectional   Target_Sequence_Kind: Alternating_Direction, 
    /// (currently can't use alternating within one file)
    /// Unidirectional   Target_Sequence_Kind: Single_Direction, Approach_Direction_Kind: Reversed
    /// Unidirectional   Target_Sequence_Kind: Single_Direction, (no addition line)
    /// Unidirectional   Target_Sequence_Kind: Single_Direction_Step, 
    /// (currently can't do single direction step and the runsequence being alternate but it cant be done in quickcal anyway)
    /// Unidirectional   Target_Sequence_Kind: Single_Direction_Step, Approach_Direction_Kind: Reversed
    /// Unidirectional   Target_Sequence_Kind: Single_Direction, Omit_Final_Target: Enabled
    /// Unidirectional   Target_Sequence_Kind: Single_Direction, Omit_Intermediate_Targets: Enabled, Omit_Final_Target: Disabled
    /// Unidirectional   Target_Sequence_Kind: Single_Direction, Omit_Intermediate_Targets: Disabled, Omit_Final_Target: Enabled
    /// Unidirectional   Target_Sequence_Kind: Single_Direction, Omit_Intermediate_Targets: Disabled, Omit_Final_Target: Disabled
    /// 
    /// Bidirectional    Target_Sequence_Kind: Alternating_Direction, 
    /// (currently can't use alternating within one file)
    /// Bidirectional    Target_Sequence_Kind: Single_Direction, Approach_Direction_Kind: Reversed
    /// Bidirectional    Target_Sequence_Kind: Single_Direction, (no  extra line)
    /// Bidirectional    Target_Sequence_Kind: Single_Direction_Step, 
    /// (currently can't do single direction step and the runsequence being alternate but it cant be done in quickcal anyway)
    /// Bidirectional    Target_Sequence_Kind: Single_Direction_Step, Approach_Direction_Kind: Reversed
    /// Bidirectional    Target_Sequence_Kind: Single_Direction, Omit_Final_Target: Enabled
    /// Bidirectional    Target_Sequence_Kind: Single_Direction, Omit_Intermediate_Targets: Enabled, Omit_Final_Target: Disabled
    /// Bidirectional    Target_Sequence_Kind: Single_Direction, Omit_Intermediate_Targets: Disabled, Omit_Final_Target: Enabled
    /// Bidirectional    Target_Sequence_Kind: Single_Direction, Omit_Intermediate_Targets: Disabled, Omit_Final_Target: Disabled
    /// </example>
    public class RtaTestDocumentFormatter : XLDocumentFormatterBase
    {
        /// <summary>
        /// Initializes a new instance of the RtaTestDocumentFormatter class.
        /// </summary>
	    public RtaTestDocumentFormatter(IUnitService unitService)
            : this(unitService, Encoding.ASCII)
	    {
		    if (unitService != null)
		    {
			    this.MeasurementUnit = unitService.FindUnit("milliradians", "UT_ANGLE");
		    }
	    }

        /// <summary>
        /// Initializes a new instance of the RtaTestDocumentFormatter class.
        /// </summary>
	    public RtaTestDocumentFormatter(IUnitService unitService, Encoding encoding)
        {
            // The unit service is kept for unit lookups made while the document is built, so it
            // must be non-null.
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(encoding, "encoding");
		    this.UnitService = unitService;
		    this.Encoding = encoding;
		    if (unitService != null)
		    {
			    this.MeasurementUnit = unitService.FindUnit("milliradians", "UT_ANGLE");
		    }
        }
	    
        /// <summary>
	    /// Deserializes the specified stream.
	    /// </summary>
	    /// <param name="stream">The stream.</param>
	    /// <returns></returns>
	    public override ITestDocument Deserialize(Stream stream)
	    {
		    // Encoding.Default is the system ANSI code page. It does not use the encoding passed
		    // to the constructor.
		    return this.Deserialize(stream, Encoding.Default, "");
	    }

         /// <summary>
	    /// Deserializes the specified stream.
	    /// </summary>
	    /// <param name="stream">The stream.</param>
        /// <param name="en">The encoding.</param>
	    /// <returns></returns>
	    public override ITestDocument Deserialize(Stream stream, Encoding en)
	    {
		    return this.Deserialize(stream, en, "");
	    }

        /// <summary>
	    /// Deserializes the specified stream.
	    /// </summary>
	    /// <param name="stream">The stream.</param>
        /// <param name="name">Name of results file</param>
	    /// <returns></returns>
	    public override ITestDocument Deserialize(Stream stream, string name)
	    {
		    return this.Deserialize(stream, Encoding.Default, name);
	    }

        /// <summary>
	    /// Deserializes the specified stream.
	    /// </summary>
	    /// <param name="stream">The stream.</param>
        /// <param name="en">The encoding.</param>
        /// <param name="testName">Name of results file</param>
	    /// <returns></returns>
	    public override ITestDocument Deserialize(Stream stream, Encoding en, string testName)
	    {
            Guard.ArgumentNotNull(stream, "stream");
		    if (!stream.CanRead)
		    {
			    throw new ArgumentException(Resources.Argument_StreamNotReadable, "stream");
		    }

		    stream = new WrappedStream(stream, false);
		    // Parse resets the static invalid-data flag and builds the whole tree up front. Every
		    // later Read and Populate step queries this.Parser.
		    this.Parser = RTFileParser.Parse(stream, en);
		    // Name must be set before LoadDocument, because CreateDocument copies it into the new
		    // document.
		    this.Name  = testName;
		    return this.LoadDocument();
	    }
	    
        /// <summary>
	    /// Serializes the specified stream.
	    /// </summary>
	    /// <param name="stream">The stream.</param>
	    /// <param name="document">The document.</param>
	    public override void Serialize(Stream stream, ITestDocument document)
	    {
	    }
	    
        /// <summary>
	    /// Parses the air pressure readings.
	    /// </summary>
	    /// <param name="doc">The document.</param>
	    /// <param name="tr">The tr.</param>
	    /// <param name="timeStampList">The time stamp list.</param>
	    /// <param name="weatherStationSerial">The weather station serial.</param>
	    /// <param name="fieldValue">The field value.</param>
	    protected override void ParseAirPressureReadings(ITestDocument doc, TestResult tr, List<DateTime> timeStampList, string weatherStationSerial, string fieldValue)
	    {
		    // The channel and its environmental log entry share the key "AirPressure". Readings
		    // are tagged in millibar with the weather station serial.
		    IUnit unit = UnitService.FindUnit("millibar", "UT_PRESSURE");
		    doc.Channels.Add("AirPressure", new ChannelInfo("AirPressure", "Env", unit) { EquipmentItemName = weatherStationSerial });
		    var channelReadingsList = ParseEnvReadingList(timeStampList, fieldValue, unit);
		    tr.EnvironmentalLog.Add("AirPressure", channelReadingsList);
	    }

        /// <summary>
         /// Formats the runs.
         /// </summary>
         /// <param name="method">The method.</param>
         /// <param name="runs">The runs.</param>
         /// <param name="measurements">The measurements.</param>
         /// <param name="numRuns">The num runs.</param>
         /// <param name="reversedSense">if set to <c>true</c> [reversed approach direction].</param>
         /// <param name="containsPaddedRuns">if set to <c>true</c> [contains padded runs].</param>
         /// <param name="adptr">The adapter.</param>
        private static void FormatRuns
            (ITestMethod method, 
            IList<ITestRun> runs, 
            List<TestMeasurement> measurements, 
            int numRuns, 
            bool reversedSense, 
            bool containsPaddedRuns, 
            MeasurementAdapter adptr)
        {
            // runCount is the visible run Number. In bidirectional tests a forward and reversed
            // pass share one number: runs 0 and 1 are number 1, runs 2 and 3 are number 2.
            int runCount = 1;
            for (int run = 0; run < numRuns; run++)
            {
                // Check if it should be run here
                if (containsPaddedRuns && run % 2 == 1)
                {
                    continue;
                }
                
                var testRun = new 
                    TestRun(method.TargetInfo.TargetUnit) 
                    { Number = runCount };

                runCount = 
                    SetTestRunApproachDirection(method, reversedSense, runCount, run, testRun);

                var channel = new List<ChannelReading>();
                testRun.ChannelMeasurements.Add("Angular", channel);

                // Set up target stuff
                for (int target = 0; target < method.TargetInfo.NumberOfTargets; target++)
                {
                    // Find correct measurement, take into account intermediate targets
                    ApproachDirectionKind approachDirection;
                    // The adapter maps a run and target onto an index in the flat measurement
                    // list, accounting for padding and target order. The direction it returns is
                    // not used here.
                    int idx = adptr.GetIndex(run, target, out approachDirection);

                    testRun.ActualTargets.Add(measurements[idx].ActualTargetPosition);
                    testRun.NominalTargets.Add(measurements[idx].Target.NominalPosition);
                    // Actual targets, nominal targets and readings are appended in the same target
                    // order, so the three lists stay aligned by index.
                    testRun.ChannelMeasurements["Angular"].Add(measurements[idx].Channels["Angular"]);
                }

                runs.Add(testRun);
            }
        }
	    
        /// <summary>
	    /// Sets the test run approach direction.
	    /// </summary>
	    /// <param name="method">The method.</param>
	    /// <param name="reversedSense">if set to <c>true</c> [reversed sense].</param>
	    /// <param name="runCount">The run counter.</param>
	    /// <param name="run">The run.</param>
	    /// <param name="testRun">The test run.</param>
	    /// <returns>New number of runs.</returns>
        private static int SetTestRunApproachDirection(ITestMethod method, bool reversedSense, int runCount, int run, TestRun testRun)
        {
            // In bidirectional tests, odd passes are reversed and even passes keep the run's
            // initial direction. reversedSense swaps both.
            if (method.TargetInfo.IsBidirectional)
            {
                if (run % 2 == 1)
                {
                    testRun.ApproachDirection = ApproachDirectionKind.Reverse;
                    if (reversedSense)
                    {
                        testRun.ApproachDirection = ApproachDirectionKind.Forward;
                    }

                    // The number advances only after the odd pass, so each forward and reversed
                    // pair shares one run number.
                    runCount++;
                }
                else
                {
                    if (reversedSense)
                    {
                        testRun.ApproachDirection = ApproachDirectionKind.Reverse;
                    }
                }
            }
            else
            {
                if (reversedSense)
                {
                    testRun.ApproachDirection = ApproachDirectionKind.Reverse;
                }

                // In unidirectional tests every run gets its own number.
                runCount++;
            }
            return runCount;
        }
	    
        /// <summary>
	    /// Generates the mesurement list.
	    /// </summary>
	    /// <param name="method">The method.</param>
	    /// <param name="devList">The dev list.</param>
	    /// <param name="targCount">The targ count.</param>
	    /// <param name="measurements">The measurements.</param>
        private void GenerateMesurementList(ITestMethod method, IEnumerable<XElement> devList, int targCount, List<TestMeasurement> measurements)
	    {
		    // lastTargPos carries the previous line's target quantity into GetApproachDirection.
		    // counter is the 1-based position of the line within its run.
		    double lastTargPos = 0.0;
		    int counter = 1;
            foreach (var deviation in devList)
            {
                // Lines are split on spaces and tabs with empty tokens dropped. Token 1 is the
                // 1-based target number and token 2 is the deviation.
                var tokens = from token in deviation.Value.Split(' ', '\t') where token.Length > 0 select token;

                // 2nd element in list always contains the target number
                int targPos = int.Parse(tokens.ElementAt(1));
                // A deviation containing NullDeviation becomes NaN and its reading is marked
                // invalid. Other values are parsed with the "en" culture, so '.' is the decimal
                // mark whatever the machine locale.
                double nomTargVal = tokens.ElementAt(2).Contains(NullDeviation) ? double.NaN : double.Parse(tokens.ElementAt(2), NumberStyles.Float, CultureInfo.GetCultureInfo("en"));
                var approachDirection = ApproachDirectionKind.Forward;
                
                approachDirection = GetApproachDirection(method, devList, counter, lastTargPos, targPos, targCount, approachDirection);

                var readings = new Dictionary<string, ChannelReading>();
                var value = new ChannelReading
                {
                    Value = new Reading<Measurement>(new Measurement(nomTargVal, this.MeasurementUnit), !double.IsNaN(nomTargVal))
                };

                readings.Add("Angular", value);

                // Target numbers are 1-based. A number of 0 or above the target count makes the
                // list index throw.
                var target = new Target(method.TargetInfo.Targets[targPos - 1], approachDirection);
                var tm = new TestMeasurement(readings, target);

                measurements.Add(tm);

                lastTargPos = method.TargetInfo.Targets[targPos - 1].Quantity;
                // The counter wraps per run. With 5 targets it goes 1 to 5, then back to 1.
                if (counter % method.TargetInfo.NumberOfTargets == 0)
                {
                    counter = 0;
                }
                counter++;
            }
	    }
	    
	    /// <summary>
	    /// Creates the document.
	    /// </summary>
	    /// <returns></returns>
	    private ITestDocument CreateDocument()
	    {
		    this.UnitService.FindUnit("degrees", "UT_ANGLE");
		    // Flags[0] selects the target unit: 0 is millimetres, 1 is inches, and anything else
		    // is degrees.
		    int flag = this.Flags[0];
		    switch (flag)
		    {
                case 0:
				    this.TargetUnit = this.UnitService.FindUnit("millimetres", "UT_LENGTH");
				    break;
                case 1:
				    this.TargetUnit = this.UnitService.FindUnit("inches", "UT_LENGTH");
				    break;
                default:
				    this.TargetUnit = this.UnitService.FindUnit("degrees", "UT_ANGLE");
				    break;
		    }

		    // With pseudo targets, positions become target numbers, overriding the unit chosen
		    // above.
		    if (this.PseudoTargetsAdded)
		    {
			    this.TargetUnit = this.UnitService.FindUnit("Target_Position_Number", "UT_POSITION");
		    }

            var document = new CalibrationTestDocument() { Name = this.Name };
            document.Channels = new Dictionary<string, ChannelInfo>();
            ChannelInfo channelInfo = new ChannelInfo("Angular", "Angular", this.MeasurementUnit);
            document.Channels.Add("Angular", channelInfo);

            this.SetTitle(document.Method);   
            this.SetStandard(document.Method);
			    
            // Target info must be set before PopulateDeviations, which reads targets, run count
            // and direction from method.TargetInfo.
            this.GenerateTargetSequence(document.Method);

            this.PopulateMachineDefinition(document);
			this.PopulateAxisDefinition(document);
			
            this.PopulateInstrument(document.Method);
            
            var result = document.Result as TestResult;

            this.PopulateUserInfo(result);
            this.PopulateEquipmentList(result);
            this.PopulateEnvironmentLog(document, result);
            this.PopulateTestParameters(result);

            var runs = new List<ITestRun>();
            
            // Runs are collected into a local list and then assigned to the result as one list.
            this.PopulateDeviations(document.Result, document.Method, runs);
            
            document.Result.Runs = runs;

            this.PopulateDate(document);
            this.PopulateComments(document);

            this.PopulateSoftwareRecord(document);
            // Derived info is updated last, after runs, date and comments are in place.
            document.UpdateDerivedInfo();

		    return document;
	    }
	    
        /// <summary>
        /// Populates the axis definition.
        /// </summary>
        /// <param name="document">The RTA document.</param>
        private void PopulateAxisDefinition(CalibrationTestDocument document)
        {
            // Flag 2 marks an angular axis. The first axis is replaced by a new one that keeps
            // only its name.
            if (this.Flags[0] == 2)
            {
                document.AxesUnderTest.Axes[0] = new Meltazo.Calibration.Valrevia.Model.Machine.MachineAxis
                {
                    Name = document.AxesUnderTest.Axes[0].Name,
                    Kind = "Angular"
                };
            }
        }

        /// <summary>
        /// Generates the target sequence.
        /// </summary>
        /// <param name="method">The method.</param>
        private void GenerateTargetSequence(ITestMethod method)
        {
            var tti = new TargetInfo(this.Targets, this.TargetUnit);
            tti.ContainsPseudoTargets = this.PseudoTargetsAdded;
            tti.RunSequenceKind = this.RunSequenceKind;
            tti.TargetSequenceKind = this.TargetSequenceKind;
            tti.IsBidirectional = this.IsTestBidirectional();
            // The file counts passes, and validation has already required an even count. Example:
            // RunCount 10 gives NumberOfRuns 5.
            tti.NumberOfRuns = this.RunCount/2;
            method.TargetInfo = tti;
        }
        
        /// <summary>
	    /// Validates the test parameters.
	    /// </summary>
	    private void ValidateTestParameters()
	    {
		    // Any mismatch here rejects the file with InvalidDataException. The owner must be
		    // "Angle" or "Angular", the type must be "rta" (case-insensitive), Flags[2] must equal
		    // 2, and the pass count must be even.
		    if (string.Compare(this.Owner, "Angle", true, CultureInfo.InvariantCulture) != 0 && string.Compare(this.Owner, "Angular", true, CultureInfo.InvariantCulture) != 0)
		    {
			    throw new InvalidDataException();
		    }

		    if (string.Compare(this.FileType, "rta", true, CultureInfo.InvariantCulture) != 0)
		    {
			    throw new InvalidDataException();
		    }

		    if (this.Flags[2] != 2)
		    {
			    throw new InvalidDataException();
		    }

		    if (this.RunCount%2 != 0)
		    {
			    throw new InvalidDataException();
		    }
	    }

        /// <summary>
        /// Populates the deviations.
        /// </summary>
        /// <param name="result">The result.</param>
        /// <param name="method">The method.</param>
        /// <param name="runs">The runs.</param>
        private void PopulateDeviations(ITestResult result, ITestMethod method, IList<ITestRun> runs)
        {
            var sectionResults = this.Parser.FindSection("DEVIATIONS");
            var fields = from field in sectionResults.Descendants("field").Attributes("name") select field;
            // If several fields are named "Run Target Data", the last one wins. If there are none,
            // index 0 selects the first field of the section.
            int attributeplace = 0;
            for (int i = 0; i < fields.Count(); i++)
            {
                if (fields.ElementAt(i).Value == "Run Target Data")
                {
                    attributeplace = i;
                }
            }

            // XAttribute has no == overload, so this compares references. Only children of the
            // exact field picked above match, which keeps value lines from other fields out.
            var deviations = from deviation in sectionResults.Descendants() where deviation.Parent.Attribute("name") == fields.ElementAt(attributeplace) select deviation;

            // This counts deviation lines across every run, not targets per run. It is passed on
            // as targCount and is not used to size the runs.
            int targetCount = deviations.Count();
            
            var measurements = new List<TestMeasurement>();
            this.GenerateMesurementList(method, deviations, targetCount, measurements);

            int numOfRuns = this.RunCount;

            // The first measurement's direction sets the sense for the whole test. An empty
            // deviation list makes First throw InvalidOperationException.
            bool reversedSense = (measurements.First().Target.ApproachDirection == ApproachDirectionKind.Reverse);

            // Determine if padded run
            bool containsPaddedRuns = false;
            // Unidirectional files whose line count does not match NumberOfRuns are treated as
            // padded, and the run count is taken from the data instead. Example: 5 targets and 20
            // lines with NumberOfRuns 2 give 4 runs, of which the odd ones are skipped.
            if (!method.TargetInfo.IsBidirectional && measurements.Count/method.TargetInfo.NumberOfTargets != method.TargetInfo.NumberOfRuns)
            {
                containsPaddedRuns = true;
                numOfRuns = measurements.Count / method.TargetInfo.NumberOfTargets;
            }

            var adptr = new MeasurementAdapter(method.TargetInfo, containsPaddedRuns);

            FormatRuns(method, runs, measurements, numOfRuns, reversedSense, containsPaddedRuns, adptr);
        }
	    
        /// <summary>
        /// Loads the document.
        /// </summary>
        /// <returns>The test document.</returns>
        private ITestDocument LoadDocument()
        {            
            // Header, target, instrument and user-text sections are read before runs, because the
            // run parsing depends on the target data.
            this.ReadHeaderSection();
            this.ReadTargetDataSection();
            this.ReadInstrumentSettings();
            this.ReadUserTextSection();
        
            // Parse the test results
            // The number of results depends on whether the test is bi-directional or not
            this.ReadRunsSection();
            // Validation runs after all Read steps because it checks values those steps fill in.
            // It must come before CreateDocument, which relies on an even RunCount.
            this.ValidateTestParameters();
	    
            // Create the document
            return this.CreateDocument();
        }
    }
}
