/*
 * One timestamped sensor value with its unit and status, kept in a test document's
 * EnvironmentalLog and deleted along with that document.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class EnvironmentalReading : Identifiable
    {
        public EnvironmentalReading() { }

        public DateTime Timestamp { get; set; }
        public int Status { get; set; }
        public string SensorName { get; set; }
        public string Unit { get; set; }
        public double Value { get; set; }
    }
}
