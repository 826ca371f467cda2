namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Data.SqlTypes;

    /// <summary>The datum of a test: when it was set, the linear offset and the laser signal.</summary>
    public class DatumRecord
    {
        public static DatumRecord Empty
        {
            get { return new DatumRecord { Timestamp = SqlDateTime.MinValue.Value }; }
        }

        public DateTime Timestamp { get; set; }

        public double LinearOffsetValue { get; set; }

        public double LaserSignal { get; set; }
    }
}
