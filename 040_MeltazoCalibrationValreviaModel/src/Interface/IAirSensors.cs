/*
 * Air sensor readings keyed by name, with named shortcuts for humidity, pressure and temperature.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IAirSensors : IDictionary<string, SensorReading<Measurement>>
    {
        SensorReading<Measurement> AirHumidity { get; }
        SensorReading<Measurement> AirPressure { get; }
        SensorReading<Measurement> AirTemperature { get; }
    }
}
