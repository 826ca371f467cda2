using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Class to read the DimensionCatalog.xml file
    /// </summary>
    public sealed class XmlDimensionCatalog : IDimensionCatalog
    {
        /// <summary>
        /// Path to the dimension catalog
        /// </summary>
        private const string DimensionCatalogPath = "DimensionCatalog.xml";

        /// <summary>
        /// The dimensions
        /// </summary>
        private Dictionary<string, IDimension> m_dimensions;

        /// <summary>
        /// Locale settings
        /// </summary>
        private CurrentLocaleSettings m_localeSettings;

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlDimensionCatalog" /> class.
        /// </summary>
        /// <param name="localeSettings">The locale settings.</param>
        public XmlDimensionCatalog(CurrentLocaleSettings localeSettings)
        {
            m_localeSettings = localeSettings;
        }

        /// <summary>
        /// Gets the Dimensions from the catalogue
        /// </summary>
        /// <value>
        /// Dictionary of <see cref="Interface.IDimension"/>, key is name of dimension.
        /// </value>
        public IDictionary<string, IDimension> Dimensions
        {
            get
            {
                // The catalogue is read from the XML file on first access only; later calls return
                // the same dictionary, so edits to the file are not seen until a new catalog
                // instance is created.
                if (m_dimensions == null)
                {
                    lock (this)
                    {
                        // The second null check makes sure that a thread which waited on the lock
                        // does not parse the file a second time after another thread has already
                        // filled it.
                        if (m_dimensions == null)
                        {
                            m_dimensions = GetDimensionCatalogFromXml();
                        }
                    }
                }

                return m_dimensions;
            }
        }

        /// <summary>
        /// Gets the dimension catalog from XML.
        /// </summary>
        /// <returns>The Dimension Catalog</returns>
        private Dictionary<string, IDimension> GetDimensionCatalogFromXml()
        {
            // Keys are dimension names and must be unique: a repeated name in the file makes Add
            // throw, so the load fails with no partial catalogue.
            Dictionary<string, IDimension> dimensions = new Dictionary<string, IDimension>();

            using (XmlTextReader reader = new XmlTextReader(DimensionCatalogPath))
            {
                // The resolver is null, so no external resource is fetched while the file is read.
                reader.EntityHandling = EntityHandling.ExpandEntities;
                reader.XmlResolver = null;

                XmlSerializer s = new XmlSerializer(typeof(DimensionCatalog));
                DimensionCatalog dimensionData = s.Deserialize(reader) as DimensionCatalog;

                // All dimensions are created before any derivative is linked, so a dimension may
                // name a derivative that appears later in the file.
                foreach (DimensionType dimension in dimensionData.Dimensions)
                {
                    // Create Dimension Objects
                    Dimension newDimension = CreateNewDimension(dimension);
                    dimensions.Add(newDimension.Name, newDimension);
                }

                //link derivatives
                foreach (DimensionType dimension in dimensionData.Dimensions)
                {
                    if (!string.IsNullOrEmpty(dimension.Derivative))
                    {
                        if (!dimensions.ContainsKey(dimension.Derivative))
                        {
                            // A derivative that names no dimension in the file aborts the whole
                            // load.
                            throw new InvalidOperationException();
                        }

                        (dimensions[dimension.Name] as Dimension).Derivative = dimensions[dimension.Derivative];
                    }
                }

                // create Scale and unit objects from this.
                foreach (ScaleType xmlScale in dimensionData.Scales)
                {
                    // Scales are built last because they copy units from dimensions that must
                    // already exist; a scale naming an unknown dimension is skipped without error.
                    CreateNewScale(xmlScale, dimensions);
                }
            }

            return dimensions;
        }

        /// <summary>
        /// Creates the new dimension.
        /// </summary>
        /// <param name="xmlDimension">The XML dimension.</param>
        /// <returns>The new Dimension</returns>
        private Dimension CreateNewDimension(DimensionType xmlDimension)
        {
            Dimension newDimension = new Dimension(xmlDimension.Name);

            Scale defaultScale = newDimension.DefaultScale;

            foreach (UnitType unit in xmlDimension.Units)
            {
                AddUnitToScale(defaultScale, unit);
            }

            // The primary unit must be one of the units listed for this dimension, or the indexer
            // throws KeyNotFoundException.
            newDimension.PrimaryUnit = defaultScale.Units[xmlDimension.PrimaryUnit];

            // hack.
            m_localeSettings.GetLocaleSetting(defaultScale);

            return newDimension;
        }

        /// <summary>
        /// Creates the new scale.
        /// </summary>
        /// <param name="xmlScale">The XML scale.</param>
        /// <param name="dimensions">The dimensions.</param>
        private void CreateNewScale(ScaleType xmlScale, Dictionary<string, IDimension> dimensions)
        {
            string dimensionName = xmlScale.Dimension;

            if (dimensions.ContainsKey(dimensionName))
            {
                IDimension dimension = dimensions[dimensionName];
                Scale newScale = CreateScale(xmlScale, dimension);
                dimension.Scales.Add(newScale.Name, newScale);
            }
        }

        /// <summary>
        /// Creates the scale.
        /// </summary>
        /// <param name="xmlScale">The XML scale.</param>
        /// <param name="dimension">The dimension.</param>
        /// <returns>The Scale</returns>
        /// <exception cref="System.IO.InvalidDataException">Populating Scale: Specified Unit {0} is not defined in units</exception>
        private Scale CreateScale(ScaleType xmlScale, IDimension dimension)
        {
            Scale newScale = new Scale(xmlScale.Name, dimension);

            // With no unit list, a scale takes every unit of its dimension; with a list, each name
            // must match one of the dimension's units.
            ICollection<string> allowedUnits = (xmlScale.Unit != null) ? xmlScale.Unit : dimension.Units.Keys;

            foreach (string unitName in allowedUnits)
            {
                if (!dimension.Units.ContainsKey(unitName))
                {
                    // A scale that names a unit its dimension lacks aborts the whole load.
                    throw new InvalidDataException();
                }

                IUnit newUnit = CreateUnitForScale(newScale, dimension.Units[unitName]);
                newScale.Units.Add(newUnit.Name, newUnit);
            }

            string defaultLocaleUnit = xmlScale.DefaultLocaleUnit;

            if (!string.IsNullOrEmpty(defaultLocaleUnit))
            {
                if (!newScale.Units.ContainsKey(defaultLocaleUnit))
                {
                    // The default locale unit must be one of this scale's own units.
                    throw new InvalidDataException();
                }

                newScale.LocaleUnit = newScale.Units[defaultLocaleUnit];
            }

            // This runs after the default locale unit is set, so a saved user preference can take
            // its place.
            m_localeSettings.GetLocaleSetting(newScale);

            return newScale;
        }

        /// <summary>
        /// Creates the unit for scale.
        /// </summary>
        /// <param name="scale">The scale.</param>
        /// <param name="unit">The unit.</param>
        /// <returns>The unit</returns>
        private static IUnit CreateUnitForScale(Scale scale, IUnit unit)
        {
            IUnitConverter converter = unit.Converter;

            // Each scale gets its own unit instance that shares the dimension unit's converter but
            // points back to this scale as its parent.
            return new Unit(unit.Name, unit.ShortName, unit.Symbol, unit.DefaultPrecision, converter, scale);
        }

        /// <summary>
        /// Adds the unit to scale.
        /// </summary>
        /// <param name="scale">The scale.</param>
        /// <param name="unit">The unit.</param>
        /// <exception cref="System.InvalidOperationException">the builder specified in the DimensionCatalog cannot be created</exception>
        private static void AddUnitToScale(Scale scale, UnitType unit)
        {
            // create converter
            IUnitConverterBuilder builder = Assembly.GetCallingAssembly().CreateInstance(unit.UnitConverter.type, true, BindingFlags.CreateInstance, null, new object[] { unit.UnitConverter.Param }, null, null) as IUnitConverterBuilder;

            // The type named in the file must exist where the calling assembly can find it, take
            // one constructor argument, and implement IUnitConverterBuilder; otherwise the load
            // fails here.
            if (builder == null)
            {
                throw new InvalidOperationException("the builder specified in the DimensionCatalog cannot be created");
            }

            Unit newUnit = new Unit(unit.Name, unit.ShortName, unit.Symbol, unit.DefaultPrecision, builder.UnitConverter, scale);

            // Unit names must be unique within a dimension; a repeat makes Add throw.
            scale.Units.Add(newUnit.Name, newUnit);
        }
    }
}
