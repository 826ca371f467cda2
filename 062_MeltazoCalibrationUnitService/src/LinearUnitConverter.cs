using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Performs a linear conversion from units to primary units and back.
    /// </summary>
    public sealed class LinearUnitConverter : IUnitConverter
    {
        private double gradient;
        private double intercept;

        /// <summary>
        /// Initializes a new instance of the <see cref="LinearUnitConverter"/> class.
        /// </summary>
        /// <param name="gradient">The scale factor.</param>
        /// <param name="intercept">The offset.</param>
        public LinearUnitConverter(double gradient, double intercept)
        {
            this.gradient = gradient;
            this.intercept = intercept;
        }

        /// <summary>
        /// Converts from units to primary units.
        /// </summary>
        /// <param name="quantity">The value to be converted.</param>
        /// <returns><paramref name="quantity"/> in primary units.</returns>
        public double ConvertToPrimary(double quantity)
        {
            // With gradient 25.4 and intercept 0, 2 gives 50.8 primary units.
            return this.gradient * quantity + this.intercept;
        }

        /// <summary>
        /// Converts from primary units to units.
        /// </summary>
        /// <param name="quantity">The value to be converted.</param>
        /// <returns><paramref name="quantity"/> in units.</returns>
        public double ConvertToUnit(double quantity)
        {
            // Exact inverse of ConvertToPrimary. A zero gradient divides by zero and gives
            // infinity or NaN rather than throwing.
            return (quantity - intercept) / this.gradient;
        }
    }
}
