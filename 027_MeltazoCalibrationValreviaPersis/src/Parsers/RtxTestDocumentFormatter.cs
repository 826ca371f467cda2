/*
 * Builds a calibration test document from a binary sample file, on top of DynamicParserBase.
 * ReadValues adds NumberOfSamples doubles to Readings. CreateTestDocument then wraps them with a
 * test method, a target layout and a unit, and base-class helpers supply the channel, result and
 * other records. The first flag chooses between a distance-based and a time-based layout.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model;

namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    public class RtxTestDocumentFormatter : DynamicParserBase
    {
        public RtxTestDocumentFormatter(IUnitService unitService)
            : base(unitService)
        {
            SoftwareName = "LaserXL";
        }

        protected override void ReadValues(BinaryReader binReader)
        {
            // Each sample is one 8-byte double read in file order. The count comes from
            // NumberOfSamples, so a shorter stream ends in an EndOfStreamException.
            for (int i = 0; i < NumberOfSamples; i++)
            {
                double dAtbAngleInrads = binReader.ReadDouble();
                Readings.Add(dAtbAngleInrads);
            }
        }

        protected override ITestDocument CreateTestDocument()
        {
            CalibrationTestDocument result = new CalibrationTestDocument();

            result.Name = Name;
            result.Date = TestDate;

            TestMethod method = new TestMethod();
            method.Standard = new StandardRecord(FileType, string.Empty, string.Empty);
                        
            // Seconds between samples; for example, a SampleRate of 200 gives 0.005 s.
            double timeIntervalSec = 1.0 / SampleRate;
            
            // Starts as seconds for the time-based layout, and stays null when no unit service was
            // given.
            IUnit targetUnit = null;

            if (UnitService != null)
            {
                targetUnit = UnitService.FindUnit("seconds", "UT_TIME");
            }

            TargetInfo ti = null;

            // Flag value 3 selects a distance layout where target i sits at i times
            // DistSampleInterval; for example, 4 samples at 0.5 give 0, 0.5, 1.0 and 1.5.
            if (Flags[0] == 3) // 1D
            {
                List<double> distances = new List<double>();
                for (int i = 0; i < NumberOfSamples; i++)
                    distances.Add(i * DistSampleInterval);

                if (Flags[2] == 2 && Flags[4] == 1)
                {
                    // Angle in millirads!
                    targetUnit = UnitService.FindUnit("milliradians", "UT_ANGLE");
                }
                else
                {
                    // With a zero or negative interval, the unit keeps its earlier value, seconds
                    // or null.
                    if (DistSampleInterval > 0)
                    {
                        targetUnit = UnitService.FindUnit("millimetres", "UT_LENGTH");
                        
                    }
                }

                ti = new TargetInfo(distances, targetUnit);
            }
            else
            {
                double startPos = 0;
                if (StartPos.HasValue)
                    startPos = StartPos.Value;

                // The time axis starts at minus StartPos divided by SampleRate. StartPos 50 at 100
                // samples per second begins at -0.5 s and steps by 0.01 s. A missing StartPos
                // starts at zero.
                ti = new TargetInfo(-startPos / SampleRate, NumberOfSamples, timeIntervalSec, targetUnit);
            }

            // Stores the chosen unit on the base property before the trigger method and the other
            // base-built records are created.
            TargetUnit = targetUnit;                
            method.TriggerMethod = CreateTriggerMethod();

            ti.IsBidirectional = false;
            ti.ContainsPseudoTargets = true;

            method.TargetInfo = ti;
            result.Method = method;

            CreateUserText(result);
            result.SoftwareRecord = CreateSoftwareInfo();

            ChannelInfo ci = GetChannelInfo();            

            result.Channels.Add(ci.Name, ci);

            // The result is built from the same channel and target layout that were just attached
            // to the document.
            TestResult testResult = CreateTestResult(ci, ti);
            testResult.EnvironmentalLog = CreateEnvironmentalLog(result);

            result.Result = testResult;
            return result;            
        }
    }
}
