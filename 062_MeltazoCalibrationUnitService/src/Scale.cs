using System;
using System.Collections.Generic;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Holds the units of one dimension under a name. Each unit keeps a link back to its scale.
    /// </summary>
    public class Scale : IScale
    {
        /// <summary>
        /// Name of the scale
        /// </summary>
        private readonly string m_name;

        /// <summary>
        /// Dimension the current scale is of.
        /// </summary>
        private readonly IDimension m_dimension;

        /// <summary>
        /// Dictionary of all the IUnits in the dimension indexed by unit name.
        /// </summary>
        private IDictionary<string, IUnit> m_units;

        /// <summary>
        /// The units to be shown in the locale.
        /// </summary>
        private IUnit m_localeUnit;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="Scale"/> class.
        /// </summary>
        /// <param name="name">The name of the scale</param>
        /// <param name="scaleDimension">The dimension the scale is for.</param>
        public Scale(string name, IDimension scaleDimension)
        {
            Guard.ArgumentNotNullOrEmptyString(name, "name");
            Guard.ArgumentNotNull(scaleDimension, "scaleDimension");

            m_name = name;
            m_dimension = scaleDimension;
            m_units = new Dictionary<string, IUnit>();
        }

        public IDimension ScaleDimension
        {
            get
            {
                return m_dimension;
            }
        }

        public IUnit LocaleUnit
        {
            get
            {
                return m_localeUnit;
            }

            set
            {
                Guard.ArgumentNotNull(value, "value");

                // check units are compatible
                if (value.ParentScale != this)
                {
                    throw new ArgumentException("value");
                }

                m_localeUnit = value;
            }
        }

        public string Name
        {
            get
            {
                return m_name;
            }
        }

        public IDictionary<string, IUnit> Units
        {
            get
            {
                return m_units;
            }
        }
    }
}
