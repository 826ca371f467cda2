/*
 * Runs the inherited VDI analysis on one channel of a test, configured by the values the
 * constructor sets. Analyse records the test, a MathUtility built for that channel, a new result
 * document naming the channel, and the channel's unit, then hands off to PerformVdiAnalysis.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Vdi3341.Analysis;


using System;
using System.Collections.Generic;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis
{
    internal class LinearAnalysisService :  Meltazo.Calibration.Vdi3341.Analysis.AnalysisService
    {
        public LinearAnalysisService(IStringService stringService)
            : base(stringService)
        {
            ScatterFactor = 2;
            MeanDevSign = -1;
            Organization = "VDI";
            Name = "VDI 2617 Linear Analysis Service";
            Year = 1989;
            Version = "2";
            Id = Guid.Parse("BB271941-B2F4-46F5-AF17-7FBA8219DAEB");
        }

        /// <summary>
        /// Unlike the VDI 2617 plot service, this does not clone or detrend the test and does not
        /// reject a unidirectional test. MeasuredUnit is always reset to the channel's own unit,
        /// and each call replaces the previous AnalysisResult.
        /// </summary>
        public override void Analyse(AnalysisTestDocument test, string characteristic)
        {
            Guard.ArgumentNotNull(test, "test");
            Test = test;
            MathUtility = new MathUtility(test.TestDoc, characteristic);
            List<ChannelRecord> channelRecords = new List<ChannelRecord>();
            channelRecords.Add(new ChannelRecord() { ChannelName = characteristic, TestId = test.TestDoc.Id });
            AnalysisResult = new AnalysisDocument(DateTime.Now, this, channelRecords);
            MeasuredUnit = test.TestDoc.Channels[characteristic].Unit;
            PerformVdiAnalysis();
        }
    }
}
