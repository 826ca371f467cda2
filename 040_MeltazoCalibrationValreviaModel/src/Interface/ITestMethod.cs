/*
 * Cloneable set of parameters describing how a test is carried out: the motion and timing
 * settings, the positions and vector of the move, the instrument and standard used, the target
 * layout, the trigger method and the measurement mode, with free-form comments keyed by name.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface ITestMethod:ICloneable
    {
        IDictionary<string, string> Comments { get; set; }
        double Dwell { get; set; }
        Measurement AveragingPeriod { get; set; }
        IDictionary<string, Measurement> HomePosition { get; set; }
        TestInstrumentSettings Instrument { get; set; }
        IList<double> MoveVector { get; set; }
        Measurement NominalFeedrate { get; set; }
        Measurement Overrun { get; set; }
        StandardRecord Standard { get; set; }
        TargetInfo TargetInfo { get; set; }
        string Title { get; set; }
        ITriggerMethod TriggerMethod { get; set; }
        MeasurementModes MeasurementMode { get; set; }
    }
}
