using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Resources;
using System.Xml.Serialization;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.UnitService.Properties;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Defines a gauge dimension and the units of measurement are avaliable.
    /// </summary>
    public sealed class Dimension : IDimension
    {
        /// <summary>
        /// Scales keyed by name. The constructor always adds the default scale first.
        /// </summary>
        private IDictionary<string, IScale> m_scale;
        private IUnit m_primaryUnit;
        private Scale m_defaultScale;

        /// <summary>
        /// Name of the dimension.
        /// </summary>
        private readonly string m_name;

        /// <summary>
        /// Other dimension that is the derivative of this one.
        /// </summary>
        private IDimension m_derivative;

        /// <summary>
        /// Initializes a new instance of the <see cref="Dimension"/> class. 
        /// </summary>
        /// <param name="name">Name of the dimension.</param>
        public Dimension(string name)
        {
            // A non-empty name is required because the default scale name is built from it.
            Guard.ArgumentNotNullOrEmptyString(name, "name");

            m_name = name;

            m_scale = new Dictionary<string, IScale>();

            // add the default scale
            string defaultScaleName = GetDefaultScaleName(name);
            // Every dimension owns exactly one default scale. Units, LocaleUnit and PrimaryUnit
            // all go through it.
            m_defaultScale = new Scale(defaultScaleName, this);
            m_scale.Add(m_defaultScale.Name, m_defaultScale);
        }

        /// <summary>
        /// Gets the name of the dimension.
        /// </summary>
        /// <value>The name of the dimension.</value>
        public string Name
        {
            get
            {
                return m_name;
            }
        }

        /// <summary>
        /// Gets a dictionary containing the available units of the dimension.
        /// </summary>
        /// <value>A dictionary containing the available units of the dimension.</value>
        /// <remarks>Use the name of the unit as the key to access the unit you required.</remarks>
        public IDictionary<string, IUnit> Units
        {
            get
            {
                return this.DefaultScale.Units;
            }
        }

        /// <summary>
        /// Gets a dictionary containing the available scales of the dimension.
        /// </summary>
        /// <value>A dictionary containing the available scales of the dimension.</value>
        /// <remarks>Use the name of the scale as the key to access the scale you required.</remarks>
        public IDictionary<string, IScale> Scales
        {
            get
            {
                return m_scale;
            }
        }

        /// <summary>
        /// Gets/Sets the primary unit of the dimension.
        /// </summary>
        /// <value>The primary unit of the dimension.</value>
        /// <exception cref="System.ArgumentException">Set value is not a valid value for the dimension.</exception>
        public IUnit PrimaryUnit
        {
            get
            {
                return m_primaryUnit;
            }

            internal set
            {
                Guard.ArgumentNotNull(value, "value");

                // check units are complatible
                if ((value.ParentDimension != this) || (!this.Units.ContainsKey(value.Name)))
                {
                    throw new ArgumentException(Resources.Arg_DimensionAndUnitIncompatible, "value");
                }

                m_primaryUnit = value;
            }
        }

        /// <summary>
        /// Gets/Sets the current locale unit of the dimension.
        /// </summary>
        /// <value>The current locale unit of the dimension.</value>
        public IUnit LocaleUnit
        {
            get
            {
                return this.DefaultScale.LocaleUnit;
            }

            set
            {
                Guard.ArgumentNotNull(value, "value");

                // check units are compatible
                if ((value.ParentDimension != this) || !this.DefaultScale.Units.ContainsKey(value.Name))
                {
                    throw new ArgumentException(Resources.Arg_DimensionAndUnitIncompatible, "value");
                }

                this.DefaultScale.LocaleUnit = value;
            }
        }

        /// <summary>
        /// Gets/Sets the dimension that this dimension derives from.
        /// </summary>
        /// <value>The dimension that this dimension derives from.</value>
        public IDimension Derivative
        {
            get
            {
                return m_derivative;
            }

            internal set 
            {
                m_derivative = value;
            }
        }

        internal Scale DefaultScale
        {
            get
            {
                return m_defaultScale;
            }
        }

        private static string GetDefaultScaleName(string name)
        {
            // For example, a dimension named Length gets the scale Length_DefaultScale, formatted
            // with the invariant culture.
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}_{1}", name, "DefaultScale");
        }
    }
}
