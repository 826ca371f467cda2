namespace Meltazo.Calibration.UnitService.Interface
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines properties for retrieving information about the dimensions provided by
    /// *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]*.
    /// </summary>
    public interface IDimensionCatalog
    {
        /// <summary>
        /// Gets a collection of dimension names and the corresponding <see cref="IDimension"/>
        /// elements.
        /// </summary>
        /// <value>
        /// A dictionary of <see cref="IDimension"/> elements names and the corresponding
        /// instances.
        /// </value>
        IDictionary<string, IDimension> Dimensions { get; }
    }
}
