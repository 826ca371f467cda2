/*
 * One cloneable run of a test with a fixed number and approach direction, holding nominal and
 * actual targets and readings per channel.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface ITestRun: ICloneable
    {
        MeasurementCollection ActualTargets { get; set; }
        ApproachDirectionKind ApproachDirection { get; }
        /// <summary>
        /// Each key maps to the ordered readings captured for that channel during this run.
        /// </summary>
        IDictionary<string, List<ChannelReading>> ChannelMeasurements { get; set; }
        MeasurementCollection NominalTargets { get; set; }
        int Number { get; }
    }
}
