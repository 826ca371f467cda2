using System;
using System.Collections.Generic;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.UnitService.Properties;
using Meltazo.Calibration.UnitService.UnitService;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Unit Service using XML Catalogue
    /// </summary>
    public sealed class XmlUnitService : IUnitService
    {
        /// <summary>
        /// Dimension Catalog Object
        /// </summary>
        private IDimensionCatalog m_dimensionCatalog;

        /// <summary>
        /// Locale settings
        /// </summary>
        private CurrentLocaleSettings m_localeSettings;

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlUnitService" /> class.
        /// </summary>
        public XmlUnitService()
            : this(CurrentLocaleSettings.Instance)
        {
        }

        /// <summary>
        /// Occurs when [locale unit changed].
        /// </summary>
        public event EventHandler LocaleUnitChanged = delegate { };

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlUnitService" /> class.
        /// </summary>
        public XmlUnitService(CurrentLocaleSettings settings)
        {
            Guard.ArgumentNotNull(settings, "settings");

            m_localeSettings = settings;
            // Building the catalog does not read the file; parsing waits until Dimensions is first
            // used.
            m_dimensionCatalog = new XmlDimensionCatalog(m_localeSettings);

            // Every MeasurementTypeConverter built from now on gets this service through a static
            // event. Each new service adds a handler and none is ever removed, so the last one
            // subscribed is the one that stays set.
            MeasurementTypeConverter.Buildup += MeasurementTypeConverter_Buildup;
        }

        /// <summary>
        /// Raises the <see cref="E:LocaleUnitChanged"/> event.
        /// </summary>
        private void OnLocaleUnitChanged()
        {
            LocaleUnitChanged(this, EventArgs.Empty);
        }

        #region IUnitService Members

        /// <summary>
        /// Gets the dimension catalog.
        /// </summary>
        /// <value>The dimension catalog.</value>
        public IDimensionCatalog DimensionCatalog
        {
            get
            {
                return m_dimensionCatalog;
            }
        }

        /// <summary>
        /// Creates the measurement.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="unitName">Name of the unit.</param>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <returns>
        /// The measurement with the current locale setting.
        /// </returns>
        public Meltazo.Calibration.UnitService.Interface.Measurement CreateMeasurement(double value, string unitName, string dimensionName)
        {
            IUnit unit = FindUnit(unitName, dimensionName);

            return new Measurement(value, unit);
        }

        /// <summary>
        /// Creates the measurement.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="unitName">Name of the unit.</param>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <param name="scaleName">Name of the scale.</param>
        /// <returns>
        /// The measurement with the locale settings
        /// </returns>
        public Meltazo.Calibration.UnitService.Interface.Measurement CreateMeasurement(double value, string unitName, string dimensionName, string scaleName)
        {
            IUnit unit = FindUnit(unitName, dimensionName, scaleName);

            return new Measurement(value, unit);
        }

        /// <summary>
        /// Creates the locale measurement
        /// </summary>
        /// <param name="value">The value of the measurement in the unit specified.</param>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <returns>
        /// The measurement created.
        /// </returns>
        public Meltazo.Calibration.UnitService.Interface.Measurement CreateLocaleMeasurement(double value, string dimensionName)
        {
            Guard.ArgumentNotNullOrEmptyString(dimensionName, "dimensionName");

            if (!DimensionCatalog.Dimensions.ContainsKey(dimensionName))
            {
                // Unlike FindLocaleUnit, this overload throws for an unknown dimension instead of
                // returning null.
                throw new ArgumentException(Resources.Arg_DimensionNotFound, "dimensionName");
            }

            IDimension dimension = DimensionCatalog.Dimensions[dimensionName];

            // The unit used is whatever locale unit the dimension holds now, so a later
            // SaveUnitPreferences changes what new measurements get.
            return new Measurement(value, dimension.LocaleUnit);
        }

        /// <summary>
        /// Creates the locale measurement
        /// </summary>
        /// <param name="value">The value of the measurement in the unit specified.</param>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <param name="scaleName">Name of the scale.</param>
        /// <returns>
        /// The measurement created.
        /// </returns>
        public Meltazo.Calibration.UnitService.Interface.Measurement CreateLocaleMeasurement(double value, string dimensionName, string scaleName)
        {
            Guard.ArgumentNotNullOrEmptyString(dimensionName, "dimensionName");
            Guard.ArgumentNotNullOrEmptyString(scaleName, "scaleName");

            if (!DimensionCatalog.Dimensions.ContainsKey(dimensionName))
            {
                throw new ArgumentException(Resources.Arg_DimensionNotFound, "dimensionName");
            }

            IDimension dimension = DimensionCatalog.Dimensions[dimensionName];

            if (!dimension.Scales.ContainsKey(scaleName))
            {
                // Only the parameter name is given here, which becomes the exception message, not
                // a resource string.
                throw new ArgumentException("scaleName");
            }

            IScale scale = dimension.Scales[scaleName];

            return new Measurement(value, scale.LocaleUnit);
        }

        /// <summary>
        /// Finds the locale unit.
        /// </summary>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <returns>
        /// The unit
        /// </returns>
        public IUnit FindLocaleUnit(string dimensionName)
        {
            Guard.ArgumentNotNullOrEmptyString(dimensionName, "dimensionName");

            if (!DimensionCatalog.Dimensions.ContainsKey(dimensionName))
            {
                // Returns null rather than throwing, so callers must check the result.
                return null;
            }

            return DimensionCatalog.Dimensions[dimensionName].LocaleUnit;
        }

        /// <summary>
        /// Finds the locale unit.
        /// </summary>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <returns>The unit</returns>
        public IUnit FindLocaleUnit(string dimensionName, string scaleName)
        {
            Guard.ArgumentNotNullOrEmptyString(dimensionName, "dimensionName");
            Guard.ArgumentNotNullOrEmptyString(scaleName, "scaleName");

            if (!DimensionCatalog.Dimensions.ContainsKey(dimensionName))
            {
                return null;
            }

            IDimension dimension = DimensionCatalog.Dimensions[dimensionName];

            if (!dimension.Scales.ContainsKey(scaleName))
            {
                return null;
            }

            return dimension.Scales[scaleName].LocaleUnit;
        }

        /// <summary>
        /// Finds the specified unit.
        /// </summary>
        /// <param name="unitName">Name of the unit.</param>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <exception cref="ArgumentException">generated if the specified unit or dimension are not found</exception>
        public IUnit FindUnit(string unitName, string dimensionName)
        {
            Guard.ArgumentNotNullOrEmptyString(unitName, "unitName");
            Guard.ArgumentNotNullOrEmptyString(dimensionName, "dimensionName");

            if (!DimensionCatalog.Dimensions.ContainsKey(dimensionName))
            {
                throw new ArgumentException(Resources.Arg_DimensionNotFound, "dimensionName");
            }

            IDimension dimension = DimensionCatalog.Dimensions[dimensionName];

            if (!dimension.Units.ContainsKey(unitName))
            {
                // The unit is looked up among the dimension's own units, not any scale's units.
                throw new ArgumentException(Resources.Arg_UnitNotFound, "unitName");
            }

            return dimension.Units[unitName];
        }

        /// <summary>
        /// Finds the specified unit.
        /// </summary>
        /// <param name="unitName">Name of the unit.</param>
        /// <param name="dimensionName">Name of the dimension.</param>
        /// <param name="scaleName">Name of the scale.</param>
        /// <returns>
        /// The matching Unit
        /// </returns>
        /// <exception cref="ArgumentException">generated if the specified unit, dimension and scale combination is not specified</exception>
        public IUnit FindUnit(string unitName, string dimensionName, string scaleName)
        {
            Guard.ArgumentNotNullOrEmptyString(unitName, "unitName");
            Guard.ArgumentNotNullOrEmptyString(dimensionName, "dimensionName");
            Guard.ArgumentNotNullOrEmptyString(scaleName, "scaleName");

            if (!DimensionCatalog.Dimensions.ContainsKey(dimensionName))
            {
                throw new ArgumentException(Resources.Arg_DimensionNotFound, "dimensionName");
            }

            IDimension dimension = DimensionCatalog.Dimensions[dimensionName];

            if (!dimension.Scales.ContainsKey(scaleName))
            {
                throw new ArgumentException(Resources.Arg_ScaleNotFound, "scaleName");
            }

            IScale scale = dimension.Scales[scaleName];

            // A scale may hold fewer units than its dimension, so a unit valid for the dimension
            // can still fail here.
            if (!scale.Units.ContainsKey(unitName))
            {
                throw new ArgumentException(Resources.Arg_UnitNotFound, "unitName");
            }

            return scale.Units[unitName];
        }

        /// <summary>
        /// Saves the unit preferences.
        /// </summary>
        /// <param name="unitPreferences">The unit preferences.</param>
        public void SaveUnitPreferences(IList<IUnit> unitPreferences)
        {
            Guard.ArgumentNotNull(unitPreferences, "unitPreferences");

            foreach (IUnit unit in unitPreferences)
            {
                // The parent scale is updated first so the new unit is live at once, then the same
                // choice is recorded for saving.
                unit.ParentScale.LocaleUnit = unit;
                m_localeSettings.SetLocaleSetting(unit.ParentScale, unit);
            }

            // All preferences are saved in one call after the loop; if a unit in the list throws,
            // none of the choices are saved, though earlier ones are already live.
            m_localeSettings.Save();

            // Subscribers hear of the change only after the settings have been saved.
            OnLocaleUnitChanged();
        }

        #endregion

        /// <summary>
        /// Handles the Buildup event of the MeasurementTypeConverter control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void MeasurementTypeConverter_Buildup(object sender, EventArgs e)
        {
            // The sender must be a MeasurementTypeConverter or a subclass of it.
            Guard.TypeIsAssignableFromType(typeof(MeasurementTypeConverter), sender.GetType(), "sender");

            (sender as MeasurementTypeConverter).UnitService = this;
        }
    }
}
