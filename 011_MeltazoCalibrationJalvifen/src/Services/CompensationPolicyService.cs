using System;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Class representing a compensation policy service.
    /// </summary>
    public class CompensationPolicyService
    {
        /// <summary>
        /// Our event to notify that compensation value changed
        /// </summary>
        public event EventHandler<CompensationUpdatedEventArgs> CompensationUpdated = (a, b) => { };

        //---------------------------------------------------
        // Member variables
        //---------------------------------------------------
        private double m_airTemperature;
        /// <summary>
        /// Material temperature starts at 20.0, the same value as the air temperature.
        /// </summary>
        private double m_materialTemperature;
        private double m_partialPressureOfWaterVapor;
        private double m_airPressure;

        //---------------------------------------------------
        // Compensation policies
        //---------------------------------------------------
        private ICompensationPolicy m_airTemperaturePolicy;
        private ICompensationPolicy m_materialTemperaturePolicy;
        private ICompensationPolicy m_partialPressureOfWaterVaporPolicy;
        private ICompensationPolicy m_airPressurePolicy;

        /// <summary>
        /// Constructor used to set up default parameter values
        /// </summary>
        public CompensationPolicyService()
        {
            // Defaults are 20.0 for both temperatures, 101325.0 for air pressure, and a vapour
            // pressure derived from 50.0 and 20.0, so the effective values are defined before any
            // measurement arrives.
            m_airTemperature = 20.0;
            m_materialTemperature = 20.0;
            m_partialPressureOfWaterVapor = Meltazo.Calibration.Compensation.Edlen.GetPartialPressureOfWaterVapor(50.0, 20.0);
            m_airPressure = 101325.0;

            // Each quantity starts with a pass-through policy, so an effective value equals its
            // actual value until a different policy is assigned.
            m_airTemperaturePolicy = new PassThroughCompensationPolicy();
            m_materialTemperaturePolicy = new PassThroughCompensationPolicy();
            m_partialPressureOfWaterVaporPolicy = new PassThroughCompensationPolicy();
            m_airPressurePolicy = new PassThroughCompensationPolicy();
        }

        //---------------------------------------------------
        // Policies
        //---------------------------------------------------

        /// <summary>
        /// Gets or sets the AirTemperaturePolicy
        /// </summary>
        public ICompensationPolicy AirTemperaturePolicy
        {
            get { return m_airTemperaturePolicy; }
            set
            {
                // Replacing a policy always raises the event, even when the effective value does
                // not change, because the policy alone can change what the effective value would
                // be.
                m_airTemperaturePolicy = value;
                CompensationUpdated(this, new CompensationUpdatedEventArgs("AirTemperature"));
            }
        }

        /// <summary>
        /// Gets or sets the MaterialTemperaturePolicy
        /// </summary>
        public ICompensationPolicy MaterialTemperaturePolicy
        {
            get { return m_materialTemperaturePolicy; }
            set
            {
                m_materialTemperaturePolicy = value;
                CompensationUpdated(this, new CompensationUpdatedEventArgs("MaterialTemperature"));
            }
        }

        /// <summary>
        /// Gets or sets the PartialPressureOfWaterVaporPolicy
        /// </summary>
        public ICompensationPolicy PartialPressureOfWaterVaporPolicy
        {
            get { return m_partialPressureOfWaterVaporPolicy; }
            set
            {
                m_partialPressureOfWaterVaporPolicy = value;
                CompensationUpdated(this, new CompensationUpdatedEventArgs("PartialPressureOfWaterVapor"));
            }
        }

        /// <summary>
        /// Gets or sets the AirPressurePolicy
        /// </summary>
        public ICompensationPolicy AirPressurePolicy
        {
            get { return m_airPressurePolicy; }
            set
            {
                m_airPressurePolicy = value;
                CompensationUpdated(this, new CompensationUpdatedEventArgs("AirPressure"));
            }
        }

        //---------------------------------------------------
        // Actual measurements for air temperature
        //---------------------------------------------------

        /// <summary>
        /// Gets or sets the actual air temperature
        /// </summary>
        public double ActualAirTemperature
        {
            get { return m_airTemperature; }
            set
            {
                // The comparison must run before the field is written: it sets the current
                // effective value against the effective value of the new input, so the event fires
                // only when the compensated result changes. For example, a policy that fixes the
                // output at 20.0 turns 21.3 into 20.0 and raises nothing.
                var hasChanged = EffectiveAirTemperature != AirTemperaturePolicy.ApplyPolicy(value);

                m_airTemperature = value;

                if (hasChanged)
                {
                    CompensationUpdated(this, new CompensationUpdatedEventArgs("AirTemperature"));
                }
            }
        }

        /// <summary>
        /// Gets the effective air temperature
        /// </summary>
        public double EffectiveAirTemperature
        {
            // Every read applies the current policy again, so swapping a policy changes this value
            // without any new measurement.
            get { return AirTemperaturePolicy.ApplyPolicy(m_airTemperature); }
        }

        //---------------------------------------------------
        // Measurements for material temperature
        //---------------------------------------------------

        /// <summary>
        /// Gets or sets the actual material temperature
        /// </summary>
        public double ActualMaterialTemperature
        {
            get { return m_materialTemperature; }
            set
            {
                // As with air temperature, the change check runs before the store, and the event
                // fires only when the compensated value would differ.
                var hasChanged = EffectiveMaterialTemperature != MaterialTemperaturePolicy.ApplyPolicy(value);

                m_materialTemperature = value;

                if (hasChanged)
                {
                    CompensationUpdated(this, new CompensationUpdatedEventArgs("MaterialTemperature"));
                }
            }
        }

        /// <summary>
        /// Gets the effective material temperature
        /// </summary>
        public double EffectiveMaterialTemperature
        {
            get { return MaterialTemperaturePolicy.ApplyPolicy(m_materialTemperature); }
        }

        //---------------------------------------------------
        // Measurements for partial pressure of water vapor
        //---------------------------------------------------

        /// <summary>
        /// Gets or sets the actual partial pressure of water vapor
        /// </summary>
        public double ActualPartialPressureOfWaterVapor
        {
            get { return m_partialPressureOfWaterVapor; }
            set
            {
                // The change test uses the policy output rather than the raw value, so a new raw
                // reading that maps to the same effective value stays silent.
                var hasChanged = EffectivePartialPressureOfWaterVapor !=
                                 PartialPressureOfWaterVaporPolicy.ApplyPolicy(value);

                m_partialPressureOfWaterVapor = value;

                if (hasChanged)
                {
                    CompensationUpdated(this, new CompensationUpdatedEventArgs("PartialPressureOfWaterVapor"));
                }
            }
        }

        /// <summary>
        /// Gets the effective partial pressure of water vapor
        /// </summary>
        public double EffectivePartialPressureOfWaterVapor
        {
            get { return PartialPressureOfWaterVaporPolicy.ApplyPolicy(m_partialPressureOfWaterVapor); }
        }

        //---------------------------------------------------
        // Measurements for air pressure
        //---------------------------------------------------

        /// <summary>
        /// Gets or sets the actual air pressure
        /// </summary>
        public double ActualAirPressure
        {
            get { return m_airPressure; }
            set
            {
                // The change check must come before the assignment, because EffectiveAirPressure
                // reads the stored field.
                var hasChanged = EffectiveAirPressure != AirPressurePolicy.ApplyPolicy(value);

                m_airPressure = value;

                if (hasChanged)
                {
                    CompensationUpdated(this, new CompensationUpdatedEventArgs("AirPressure"));
                }
            }
        }

        /// <summary>
        /// Gets the effective air pressure
        /// </summary>
        public double EffectiveAirPressure
        {
            get { return AirPressurePolicy.ApplyPolicy(m_airPressure); }
        }
    }
}
