/*
 * Links a Guid to the calibration test document it identifies.
 */
using System;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface ITest
    {
        Guid Id { get; set; }
        CalibrationTestDocument TestDoc { get; set; }
    }
}
