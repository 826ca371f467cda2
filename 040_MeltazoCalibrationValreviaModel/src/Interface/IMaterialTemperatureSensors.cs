/*
 * Material temperature readings held as a list, together with a single averaged reading.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IMaterialTemperatureSensors : IList<SensorReading<Measurement>>
    {
        SensorReading<Measurement> AverageMaterialTemperature { get; }
    }
}
