/*
 * Tells which measurement dimensions allow a change of display unit, and for each one keeps a
 * factory that reads the currently configured unit from SettingsManager. Callers check a
 * Measurement with IsMesurementInUnitChangeSupportedList, then use the dimension name as the key
 * into UnitNameUnitServiceMapping to get that unit.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Services
{
    public class MeasurementUnitChangeService
    {
        #region Fields

        private List<string> m_supportedUnits;

        /// <summary>
        /// Each value is a factory, not a unit, so every call reads SettingsManager.Instance at
        /// that moment and picks up settings changed after construction.
        /// </summary>
        private IDictionary<string, Func<IUnit>> m_unitNameUnitMapping = new Dictionary<string, Func<IUnit>>();

        #endregion Fields

        #region Constructors

        public MeasurementUnitChangeService()
        {
            // The same four names are the keys added in InitializeUnitsMappings, so a new
            // dimension has to be added in both places.
            this.m_supportedUnits = new List<string>() { "UT_PRESSURE", "UT_EXPANSION_COEFF", "UT_TEMPERATURE", "UT_HUMIDITY" };
            this.InitializeUnitsMappings();
        }

        #endregion Constructors

        #region Properties

        public IDictionary<string, Func<IUnit>> UnitNameUnitServiceMapping
        {
            get
            {
                return this.m_unitNameUnitMapping;
            }
        }

        public List<string> SupportedUnits
        {
            get
            {
                return this.m_supportedUnits;
            }
        }

        #endregion Properties

        #region Methods

        public bool IsMesurementInUnitChangeSupportedList(Measurement measuremnt)
        {
            // Matching uses the dimension name of the measurement's unit with case-sensitive
            // string equality. For example, a unit whose parent dimension is UT_PRESSURE gives
            // true.
            return this.m_supportedUnits.Contains(measuremnt.Unit.ParentDimension.Name);
        }

        private void InitializeUnitsMappings()
        {
            // Dictionary.Add throws on a duplicate key, so this method can run only once per
            // instance; the constructor is where it runs.
            m_unitNameUnitMapping.Add("UT_PRESSURE", () => { return SettingsManager.Instance.GetPressureUnit(); });
            m_unitNameUnitMapping.Add("UT_EXPANSION_COEFF", () => { return SettingsManager.Instance.GetCoeffOfExpansionUnit(); });
            m_unitNameUnitMapping.Add("UT_TEMPERATURE", () => { return SettingsManager.Instance.GetTemperatureUnit(); });
            m_unitNameUnitMapping.Add("UT_HUMIDITY", () => { return SettingsManager.Instance.GetHumidtyUnit(); });
        }

        #endregion Methods
    }
}
