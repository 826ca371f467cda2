/*
 * A double-valued reading that forbids NaN only when the reading is marked valid, so an invalid
 * reading may hold NaN. Building one from a value alone makes an invalid reading.
 */
using System;

namespace Meltazo.Calibration
{
    [Serializable]
    public class Reading : Reading<double>, IReading
    {
        public Reading(double value) : this(value, false) {}

        public Reading(double value, bool valid)
            : base(value, valid)
        {
            if (valid && double.IsNaN(value))
            {
                throw new ArgumentException(Properties.Resources.Argument_NanReadingIsInvalid, "value");
            }
        }

        public virtual IReading Clone()
        {
            return new Reading(this.ValueOf, this.Valid);
        }
    }
}
