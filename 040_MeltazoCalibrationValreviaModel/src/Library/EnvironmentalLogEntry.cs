/*
 * Holds one timestamped snapshot of environmental readings: air temperature, pressure and
 * humidity, a list of material temperature readings, and the target position they relate to. The
 * two Update methods refresh these readings from sensor sources. Air values are replaced one by
 * one, while the material list is replaced as a whole.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public sealed class EnvironmentalLogEntry
    {
        public EnvironmentalLogEntry() {
            // Creating the list here means MaterialTemperature is never null, even before any
            // update, and the property hands out this same live list.
            m_material = new List<SensorReading<Measurement>>();
        }

        public SensorReading<Measurement> AirHumidity { get; set; }

        public SensorReading<Measurement> AirPressure { get; set; }

        public SensorReading<Measurement> AirTemperature { get; set; }

        public System.DateTime DateTime { get; set; }

        // cannot use covariant return type due to return array property 
        public IList<SensorReading<Measurement>> MaterialTemperature {
            get {
                return m_material;
            }
        }

        /// <summary>
        /// The axis NominalPosition and ApproachDirection for environmentally corrected results.
        /// </summary>
        public Target Target { get; set; }

        private List<SensorReading<Measurement>> m_material;

        public void UpdateAirSensors( IAirSensors air ) {
            Guard.ArgumentNotNull( air, nameof( air ) );
            AirTemperature = air.AirTemperature;
            AirPressure = air.AirPressure;
            AirHumidity = air.AirHumidity;
        }

        public void UpdateMaterialTemperatureSensors( IMaterialTemperatureSensors material ) {
            Guard.ArgumentNotNull( material, nameof( material ) );
            // Clearing first means the list holds only the latest set of material readings, and an
            // empty source leaves it empty.
            m_material.Clear();
            m_material.AddRange( material );
        }
    }
}
