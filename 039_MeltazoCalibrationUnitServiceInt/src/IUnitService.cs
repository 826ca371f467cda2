namespace Meltazo.Calibration.UnitService.Interface
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Provides methods for finding and storing the cataloged
    /// *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]* dimensions, units and scales.
    /// </summary>
    public interface IUnitService
    {
        /// <summary>
        /// Occurs when the Locale Unit has changed
        /// </summary>
        event EventHandler LocaleUnitChanged;

        /// <summary>
        /// Gets the collection of cataloged dimensions, units and scales in
        /// the *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]*.
        /// </summary>
        IDimensionCatalog DimensionCatalog { get; }
        /// <summary>
        /// Finds the Locale unit by searching the *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]*
        /// by the given dimension name.
        /// </summary>
        /// <param name="dimensionName">
        /// The dimension of the unit to find.
        /// </param>
        /// <returns>
        /// The locale <see cref="IUnit"/> in the identified dimension.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="dimensionName"/> is <see langword="null"/> or empty.
        /// </exception>
        IUnit FindLocaleUnit(string dimensionName);

        /// <summary>
        /// Finds the Locale unit in the *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]*
        /// by the given dimension and scale names.
        /// </summary>
        /// <param name="dimensionName">
        /// The dimension of the unit to find.
        /// </param>
        /// <param name="scaleName">
        /// The scale of the unit to find.
        /// </param>
        /// <returns>
        /// A <see cref="IUnit"/> that belongs to the <paramref name="scaleName"/> in the
        /// <paramref name="dimensionName"/>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="dimensionName"/> or <paramref name="scaleName"/> is <see langword="null"/> or empty.
        /// </exception>
        IUnit FindLocaleUnit(string dimensionName, string scaleName);

        /// <summary>
        /// Finds a unit in the *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]* by the
        /// given unit and dimension names.
        /// </summary>
        /// <param name="unitName">
        /// The name of the unit to find.
        /// </param>
        /// <param name="dimensionName">
        /// The dimension of the unit to find.
        /// </param>
        /// <returns>
        /// A <see cref="IUnit"/> that belongs to the <paramref name="dimensionName"/>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="dimensionName"/> or <paramref name="unitName"/> is <see langword="null"/> or empty.
        /// </exception>
        IUnit FindUnit(string unitName, string dimensionName);

        /// <summary>
        /// Finds a unit in the *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]* by the
        /// given unit, dimension and scale names.
        /// </summary>
        /// <param name="unitName">
        /// The name of the unit to find.
        /// </param>
        /// <param name="dimensionName">
        /// The dimension of the unit to find.
        /// </param>
        /// <param name="scaleName">
        /// The scale of the unit to find.
        /// </param>
        /// <returns>
        /// A <see cref="IUnit"/> that belongs to the <paramref name="scaleName"/> in the
        /// <paramref name="dimensionName"/>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="dimensionName"/>, <paramref name="unitName"/> or <paramref name="scaleName"/>
        /// is <see langword="null"/> or empty.
        /// </exception>
        IUnit FindUnit(string unitName, string dimensionName, string scaleName);

        /// <summary>
        /// Saves the unit preferences.
        /// </summary>
        /// <param name="unitPreferences">The list of unit preferences to be saved</param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="unitPreferences"/> is <see langword="null"/> or empty.
        /// </exception>
        void SaveUnitPreferences(IList<IUnit> unitPreferences);

        /// <summary>
        /// Creates a measurement in the named unit of the named dimension.
        /// </summary>
        Measurement CreateMeasurement(double value, string unitName, string dimensionName);

        /// <summary>
        /// Creates a measurement in the named unit of the named scale of the dimension.
        /// </summary>
        Measurement CreateMeasurement(double value, string unitName, string dimensionName, string scaleName);

        /// <summary>
        /// Creates a measurement in the locale unit of the named dimension.
        /// </summary>
        Measurement CreateLocaleMeasurement(double value, string dimensionName);

        /// <summary>
        /// Creates a measurement in the locale unit of the named scale of the dimension.
        /// </summary>
        Measurement CreateLocaleMeasurement(double value, string dimensionName, string scaleName);
    }
}
