using System;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Performs an angular conversion from units to primary units and back.
    /// </summary>
    public sealed class AngularUnitConverter : IUnitConverter
    {
        private double factor;
        private double angle;

        /// <summary>
        /// Initializes a new instance of the <see cref="AngularUnitConverter"/> class.
        /// </summary>
        /// <param name="factor">The multiplier factor.</param>
        /// <param name="angle">The angle in degress.</param>
        public AngularUnitConverter(double factor, double angle)
        {
            this.factor = factor;
            this.angle = angle;
        }

        /// <summary>
        /// Converts from units to primary units.
        /// </summary>
        /// <param name="quantity">The value to be converted.</param>
        /// <returns><paramref name="quantity"/> in primary units.</returns>
        public double ConvertToPrimary(double quantity)
        {
            // Multiplies by factor, then scales by pi over angle. With factor 1 and angle 180, 90
            // gives 90 * pi / 180, about 1.5708.
            return (quantity * this.factor) * Math.PI / this.angle;
        }

        /// <summary>
        /// Converts from primary units to units.
        /// </summary>
        /// <param name="quantity">The value to be converted.</param>
        /// <returns><paramref name="quantity"/> in units.</returns>
        public double ConvertToUnit(double quantity)
        {
            // Exact inverse of ConvertToPrimary. A zero factor or zero angle divides by zero and
            // gives infinity or NaN rather than throwing.
            return quantity * this.angle / (this.factor * Math.PI);
        }
    }
}
