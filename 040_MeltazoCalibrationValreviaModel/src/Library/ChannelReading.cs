/*
 * One timestamped reading from a channel together with its sensor status; Clone gives the copy its
 * own clone of the reading.
 */
using System;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;


namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class ChannelReading : ICloneable
    {
        public DateTime TimeStamp { get; set; }
        public IReading<Measurement> Value { get; set; }
        public SensorStatus Status { get; set; }

        public object Clone()
        {
            // The copy shares TimeStamp and Status, and Value is then replaced, so the copy does
            // not hold the original reading object.
            var obj = this.MemberwiseClone() as ChannelReading;
            if (this.Value != null && this.Value.Clone() != null)
            {
                obj.Value = this.Value.Clone() as IReading<Measurement>;
            }
            else
            {
                // If Value is null, or its Clone yields nothing that can be used, the copy ends up
                // with no reading at all.
                obj.Value = null;
            }
            return obj;
        }
    }


}
