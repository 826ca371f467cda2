/*
 * Reads a linear calibration file from a stream into a CalibrationTestDocument with a single "ATA"
 * channel of deviations. Deserialize parses the stream with RTFileParser and keeps the result in
 * Parser. LoadDocument then calls the inherited section readers, checks the header values and
 * builds the document. Building follows a fixed order: the target sequence is put on the method
 * before the deviations section is read, because measurement parsing, padded-run detection and run
 * assembly all read method.TargetInfo. Each deviation line becomes one TestMeasurement, and
 * FormatRuns regroups these into numbered TestRuns through a MeasurementAdapter.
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
    
    public class RtlTestDocumentFormatter : XLDocumentFormatterBase
    {
        #region Construction

        /// <summary>
        /// Chains to the two-argument constructor with ASCII, which checks the service for null and
        /// already looks up micrometres, so the measurement unit is micrometres whichever
        /// constructor is used.
        /// </summary>
        public RtlTestDocumentFormatter(IUnitService unitService) : this(unitService, Encoding.ASCII) 
        {
            if (unitService != null)
            {
                this.MeasurementUnit = unitService.FindUnit("micrometres", "UT_LENGTH");
            }
        }

        /// <summary>
        /// Rejects a null service or encoding and stores both. Deviations are read in micrometres,
        /// found by name in the "UT_LENGTH" category.
        /// </summary>
        public RtlTestDocumentFormatter(IUnitService unitService, Encoding encoding)
        {
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(encoding, "encoding");
            this.UnitService = unitService;
            this.Encoding = encoding;

            if (unitService != null)
            {
                this.MeasurementUnit = unitService.FindUnit("micrometres", "UT_LENGTH");
            }
        }


        #endregion

        #region Public Methods

        /// <summary>
        /// This overload and the next two fill in Encoding.Default for a missing encoding and an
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
        /// Nothing is caught here, so parser errors and the InvalidDataException from validation
        /// reach the caller. Name is set before LoadDocument because CreateDocument copies it into
        /// the document.
        /// </summary>
        public override ITestDocument Deserialize(Stream stream, Encoding en, string testName)
        {
            Guard.ArgumentNotNull(stream, "stream");
            if (!stream.CanRead)
            {
                throw new ArgumentException(Properties.Resources.Argument_StreamNotReadable, "stream");
            }

            // WrappedStream prevents the stream from being closed by the reader object
            stream = new WrappedStream(stream, false);

            // The whole stream is parsed into Parser before any document state is built. The
            // encoding passed in is used here, so the shorter overloads read with Encoding.Default
            // rather than the encoding stored by the constructor.
            this.Parser = RTFileParser.Parse(stream, en);

            // closing the stream once finished
            stream.Close();
            this.Name = testName;
            return this.LoadDocument();
        }

        public override void Serialize(Stream stream, ITestDocument document)
        {
            
        }        

        #endregion
 
        #region Private Methods

        /// <summary>
        /// Builds one TestRun per kept run index, each holding the actual position, nominal
        /// position and "ATA" reading of every target, taken from measurements at the index
        /// adptr.GetIndex returns. When runs are padded, every odd index is skipped and does not
        /// advance the numbering, so numRuns 10 keeps runs 0, 2, 4, 6 and 8, numbered 1 to 5.
        /// </summary>
        private static void FormatRuns(ITestMethod method, IList<ITestRun> runs, List<TestMeasurement> measurements, int numRuns, bool reversedSense, bool containsPaddedRuns, MeasurementAdapter adptr)
        {
            int runCount = 1;

            for (int run = 0; run < numRuns; run++)
            {
                if (containsPaddedRuns && run % 2 == 1)
                {                    
                    continue;
                }

                var testrun = new TestRun(method.TargetInfo.TargetUnit);
                testrun.Number = runCount;
                // Number is set before this call because the call may advance runCount for the
                // following run.
                runCount = SetTestRunApproachDirection(method, reversedSense, runCount, run, testrun);

                var testCollectionReadings = new List<ChannelReading>();
                // The list is registered under "ATA" first and then filled through the dictionary,
                // so this same list collects the run's readings.
                testrun.ChannelMeasurements.Add("ATA", testCollectionReadings);

                for (var t = 0; t < method.TargetInfo.NumberOfTargets; t++)
                {
                	ApproachDirectionKind targetAppDirection;

                    // The adapter was built with the same padded-run flag, so its index matches
                    // the layout that flag implies.
                    var i = adptr.GetIndex(run, t, out targetAppDirection);
                    testrun.ActualTargets.Add(measurements[i].ActualTargetPosition);
                    testrun.NominalTargets.Add(measurements[i].Target.NominalPosition);
                    testrun.ChannelMeasurements["ATA"].Add(measurements[i].Channels["ATA"]);
                }

                runs.Add(testrun);
            }
        }

        /// <summary>
        /// Sets a run's approach direction and returns the number for the next run. Bidirectional
        /// tests pair runs. An even run keeps the direction the TestRun constructor gave it, or
        /// Reverse under reversed sense. The odd run that follows becomes Reverse, or Forward under
        /// reversed sense, and only then is the count advanced. So runs 0 and 1 are both number 1,
        /// and runs 2 and 3 are both number 2. Unidirectional runs advance the count every time and
        /// are all Reverse under reversed sense.
        /// </summary>
        private static int SetTestRunApproachDirection(ITestMethod method, bool reversedSense, int runCount, int run, TestRun testrun)
        {
            if (method.TargetInfo.IsBidirectional)
            {
                if (run % 2 == 1)
                {
                    testrun.ApproachDirection = ApproachDirectionKind.Reverse;

                    if (reversedSense)
                    {
                        // Yes from RTL file, inverted sense therefore towards transducer                          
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
                runCount++;

                if (reversedSense)
                {
                    testrun.ApproachDirection = ApproachDirectionKind.Reverse;                        
                }
            }
            return runCount;
        }

        /// <summary>
        /// Chooses the target unit, then creates the document and fills it from the parsed
        /// sections. Flags[0] selects millimetres for 0 and inches for 1, and any other value keeps
        /// the millimetre default. When pseudo targets were added, the unit becomes target position
        /// numbers regardless of the flag.
        /// </summary>
        private ITestDocument CreateDocument()
        {
            var mmUnit = this.UnitService.FindUnit("millimetres", "UT_LENGTH");
            this.TargetUnit = mmUnit;
            var measurementUnitType = this.Flags[0];
            switch (measurementUnitType)
            {
                case 0:
                    this.TargetUnit = this.UnitService.FindUnit("millimetres", "UT_LENGTH");
                    break;
                case 1:
                    this.TargetUnit = this.UnitService.FindUnit("inches", "UT_LENGTH");
                    break;
            }

            // If there are pseudo targets the only sensible/workable unit for the targets is "Target_Position_Number"            
            if (this.PseudoTargetsAdded)
            {
                this.TargetUnit = this.UnitService.FindUnit("Target_Position_Number", "UT_POSITION");
            }

            var document = new CalibrationTestDocument();
            document.Name = this.Name;

            document.Channels = new Dictionary<string, ChannelInfo>();
            var channelInfo = new ChannelInfo("ATA", "Linear", this.MeasurementUnit);
            document.Channels.Add("ATA", channelInfo);
            this.SetTitle(document.Method);
            this.SetStandard(document.Method);
            // This must come before PopulateDeviations, which reads method.TargetInfo for
            // positions, target count, bidirectionality and run count.
            this.GenerateTargetSequence(document.Method);
            this.PopulateMachineDefinition(document);
            this.PopulateInstrument(document.Method);
            var result = document.Result as TestResult;
            this.PopulateUserInfo(result);
            this.PopulateEquipmentList(result);
            this.PopulateEnvironmentLog(document, result);
            this.PopulateTestParameters(result);
            // Runs are collected into a new list and attached to the result only after they are
            // all built.
            var runs = new List<ITestRun>();
            this.PopulateDeviations(document.Result, document.Method, runs);
            document.Result.Runs = runs;
            this.PopulateDate(document);
            this.PopulateComments(document);
            this.PopulateSoftwareRecord(document);
            // Called after every populate step, so it works on the finished runs and header data.
            document.UpdateDerivedInfo();
            return document;
        }

        /// <summary>
        /// NumberOfRuns is half of RunCount, so RunCount 10 gives 5. Validation has already
        /// required RunCount to be even.
        /// </summary>
        private void GenerateTargetSequence(ITestMethod method)
        {
            var targInfo = new TargetInfo(this.Targets, this.TargetUnit);
            targInfo.ContainsPseudoTargets = this.PseudoTargetsAdded;
            targInfo.RunSequenceKind = this.RunSequenceKind;
            targInfo.TargetSequenceKind = this.TargetSequenceKind;
            targInfo.IsBidirectional = this.IsTestBidirectional();
            targInfo.NumberOfRuns = this.RunCount / 2;
            method.TargetInfo = targInfo;
        }
       
        /// <summary>
        /// Throws InvalidDataException unless all of these hold: the owner is "Linear" and the file
        /// type is "rtl" (both ignoring case), Flags[2] equals 2, and RunCount is even. It runs
        /// after the section reads and before CreateDocument, so a rejected file never reaches
        /// document building.
        /// </summary>
        private void ValidateTestParameters()
        {
            if (string.Compare(this.Owner, "Linear", true, CultureInfo.InvariantCulture) != 0)
                throw new InvalidDataException();

            if (string.Compare(this.FileType, "rtl", true, CultureInfo.InvariantCulture) != 0)
                throw new InvalidDataException();

            if (this.Flags[2] != 2)
                throw new InvalidDataException();

            if (this.RunCount % 2 != 0)
                throw new InvalidDataException(); //No possibility of valid linear file having padded runs           
        }

        /// <summary>
        /// Selects the deviation field, turns its lines into measurements, decides whether runs are
        /// padded and groups the measurements into runs.
        /// </summary>
        private void PopulateDeviations(ITestResult result, ITestMethod method, IList<ITestRun> runs)
        {
            var deviations = this.Parser.FindSection("DEVIATIONS");
            
            var variablelocator = deviations.Descendants("field").Attributes("name");
            var attributeplace = 0;
            // Keeps the last field named "Run Target Data". When there is none, attributeplace
            // stays 0 and the first field is used.
            for(int i =0; i< variablelocator.Count(); i++)
            {
                if(variablelocator.ElementAt(i).Value == "Run Target Data")
                {
                    attributeplace = i; 
                }
            }
            // XAttribute has no value equality, so == compares references. Only elements whose
            // parent owns that very attribute are selected, that is, the direct children of the
            // chosen field.
            var devList = from deviation in deviations.Descendants() where deviation.Parent.Attribute("name") == variablelocator.ElementAt(attributeplace) select deviation;
            // This total of selected lines is passed on through GenerateMesurementList to
            // GetApproachDirection.
            var targetCount = devList.Count();
           
            var measurements = new List<TestMeasurement>();
            
            GenerateMesurementList(method, devList, targetCount, measurements);      
       
            var containsPaddedRuns = false;
            var numRuns = this.RunCount;
            // The first measurement's direction sets the sense for every run. With no
            // measurements, First throws InvalidOperationException.
            var reversedSense = measurements.First().Target.ApproachDirection == ApproachDirectionKind.Reverse;            

            // A unidirectional test counts as padded when the measurements do not divide into
            // NumberOfRuns runs of NumberOfTargets. For example, 50 measurements over 5 targets
            // with NumberOfRuns 5 gives 10 run slots, and numRuns becomes 10. Integer division
            // drops any remainder.
            if (!method.TargetInfo.IsBidirectional && measurements.Count / method.TargetInfo.NumberOfTargets != method.TargetInfo.NumberOfRuns)
            {
                containsPaddedRuns = true;
                numRuns = measurements.Count / method.TargetInfo.NumberOfTargets;
            }

            var adptr = new MeasurementAdapter(method.TargetInfo, containsPaddedRuns);

            FormatRuns(method, runs, measurements, numRuns, reversedSense, containsPaddedRuns, adptr);
        }

        /// <summary>
        /// Parses each deviation line, in file order, into a TestMeasurement. Lines are split on
        /// spaces and tabs with empty pieces dropped. The second token is the 1-based target
        /// number, and the third is the deviation, read in English number format, or NaN when it
        /// contains NullDeviation. A NaN reading is stored as not valid.
        /// </summary>
        private void GenerateMesurementList(ITestMethod method, IEnumerable<XElement> devList, int targCount, List<TestMeasurement> measurements)
        {
            double ppos = 0;
            var tSet = 1;
            foreach (var test in devList)
            {
                var tokens = test.Value.Split(new[] { ' ', '\t' }).Where(token => token.Length > 0);
                var tr = int.Parse(tokens.ElementAt(1));
                var val = tokens.ElementAt(2).Contains(NullDeviation) ? double.NaN : double.Parse(tokens.ElementAt(2), NumberStyles.Float, CultureInfo.GetCultureInfo("en"));

                var appDir = ApproachDirectionKind.Forward; 
                // tSet is the 1-based place within the current set of targets, and ppos is the
                // previous line's target position. Both feed the inherited direction logic.
                appDir = GetApproachDirection(method, devList, tSet, ppos, tr, targCount, appDir);

                var readings = new Dictionary<string, ChannelReading>();
                var reading = new ChannelReading()
                {
                    Value = new Reading<Measurement>(new Measurement(val, this.MeasurementUnit),!double.IsNaN(val))
                };
                readings.Add("ATA", reading);

                // A target number outside 1 to the number of targets makes this index throw.
                var target = new Target(method.TargetInfo.Targets[tr - 1], appDir);
                var measurement = new TestMeasurement(readings, target);
                measurements.Add(measurement);
                ppos = method.TargetInfo.Targets[tr - 1].Quantity;

                // Cycles tSet from 1 up to NumberOfTargets and back, so with 5 targets it runs 1,
                // 2, 3, 4, 5, 1.
                if (tSet % method.TargetInfo.NumberOfTargets == 0)
                {
                    tSet = 0;
                }

                tSet++;
            }
        }


        /// <summary>
        /// Reads the header, target data, instrument settings, user text and runs sections in that
        /// order. It then validates the header values and only afterwards builds the document.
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
        #endregion
    }
}
