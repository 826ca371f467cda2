namespace Meltazo.Calibration.UnitService.Interface
{
    /// <summary>
    /// Defines methods for converting values between units.
    /// </summary>
    /// <remarks>
    /// <para>
    ///   The <see cref="IUnitConverter"/> interface provides methods for converting measurements
    ///   to and from the unit of measurement that underlies the dimension.
    /// </para>
    /// </remarks>
    public interface IUnitConverter
    {
        /// <summary>
        /// Converts from the specified unit to a unit of measurement underlying the dimension.
        /// </summary>
        /// <param name="quantity">
        /// The quantity to convert.
        /// </param>
        /// <returns>
        /// The quantity converted to the underlying dimension.
        /// </returns>
        double ConvertToPrimary(double quantity);

        /// <summary>
        /// Converts from a unit of measurement underlying the dimension to the specified unit.
        /// </summary>
        /// <param name="quantity">
        /// The quantity to convert.
        /// </param>
        /// <returns>
        /// The quantity converted to the specified unit.
        /// </returns>
        double ConvertToUnit(double quantity);
    }
}
