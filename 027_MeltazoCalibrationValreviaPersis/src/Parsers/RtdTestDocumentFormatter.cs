/*
 * Reads files whose binary block is a run of single-precision floats and builds a calibration test
 * document from the parsed header. When Flags[0] is 3, the targets are distance positions spaced
 * by the trigger interval; otherwise they are time offsets from the sample rate. The target unit,
 * trigger method, user text, software record, channel and test result are then filled in, mostly
 * by the base class helpers.
 */
using System.IO;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    public class RtdTestDocumentFormatter : DynamicParserBase
    {
        #region Constructors
        public RtdTestDocumentFormatter(IUnitService unitService):base(unitService)
        {
            // Replaces the software name set by the base constructors.
            SoftwareName = "Laser10";
        }
        #endregion

        #region Methods
        protected override ITestDocument CreateTestDocument()
        {
            var testDocument = new CalibrationTestDocument();  
            testDocument.Name = Name;
            testDocument.Date = TestDate;
            new Dictionary<string, object>();
            // Overwrites any rate read from the file with SampleRate times a fixed factor. For
            // SampleRate 100 this is about 100.174, and CreateTestResult then uses its reciprocal
            // as the period.
            ActualSampleRate = SampleRate * 1.0017391304347827d;
            
            var testMethod = new TestMethod();          
            testMethod.Standard = new StandardRecord(FileType, "", "");
            var singlePeriodSeconds = 1 / (double) SampleRate;
            var timeUnit = UnitService.FindUnit("seconds", "UT_TIME");
            TargetInfo targetInfo = null;
            // Distance-triggered targets: with 4 samples and interval 0.5, the targets are 0, 0.5,
            // 1.0 and 1.5.
            if (Flags[0] == 3)
            {
                var values = new List<double>();
                for (int index = 0; index < NumberOfSamples; index++)
                {
                    values.Add(index * DistSampleInterval);
                }

                // Milliradians for an angular channel with a fifth flag of 1, millimetres when the
                // interval is positive, otherwise the unit stays seconds.
                if (Flags[2] == 2 && Flags.Length > 4 && Flags[4] == 1)
                {
                    timeUnit = UnitService.FindUnit("milliradians", "UT_ANGLE");
                }
                else if (DistSampleInterval > 0)
                {
                    timeUnit = UnitService.FindUnit("millimetres", "UT_LENGTH");
                }

                targetInfo = new TargetInfo(values, timeUnit);
            }
            else
            {
                var startpos = 0.0;
                if (StartPos != null)
                {
                    startpos = (double)StartPos;
                }

                // Time targets start at minus StartPos periods: StartPos 5 at SampleRate 10 gives
                // -0.5 s with 0.1 s spacing.
                targetInfo = new TargetInfo((0 - startpos)/ SampleRate, NumberOfSamples, singlePeriodSeconds, timeUnit);       
            }

            // Set before CreateTestResult, whose CreateTestParameters reports the trigger interval
            // and trigger point in this unit.
            TargetUnit = timeUnit;
            testMethod.TriggerMethod = CreateTriggerMethod();

            targetInfo.IsBidirectional = false;
            targetInfo.ContainsPseudoTargets = true;

            testMethod.TargetInfo = targetInfo;
            testDocument.Method = testMethod;

            // Method is assigned before this call because CreateUserText sets its title.
            CreateUserText(testDocument);
            testDocument.SoftwareRecord = CreateSoftwareInfo();

            var channelInfo = GetChannelInfo();

            // The channel is keyed by name, the same key CreateTestResult uses for its readings.
            testDocument.Channels.Add(channelInfo.Name, channelInfo);

            var testResult = CreateTestResult(channelInfo, targetInfo);

            testDocument.Result = testResult;
            return testDocument;
        }

        /// <summary>
        /// Each value is four bytes read with BinaryReader.ReadSingle and widened to double.
        /// Running out of bytes throws EndOfStreamException, which ParseFile catches, leaving a
        /// short list for Validate to reject.
        /// </summary>
        protected override void ReadValues(BinaryReader binReader)
        {
            for(int index = 0; index < NumberOfSamples; index++)
            {
                var reading = binReader.ReadSingle();
                Readings.Add(reading);
            }
        }
        #endregion
    }
}
