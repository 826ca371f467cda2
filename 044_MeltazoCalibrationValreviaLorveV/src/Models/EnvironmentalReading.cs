/*
 * Entity for one time-stamped value of a named environment sensor, with its unit and an integer
 * status code.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;

    /// <summary>One reading of an environment sensor.</summary>
    public class EnvironmentalReading : Identifiable
    {
        public DateTime Timestamp { get; set; }

        public int Status { get; set; }

        public string SensorName { get; set; }

        public string Unit { get; set; }

        public double Value { get; set; }
    }
}
