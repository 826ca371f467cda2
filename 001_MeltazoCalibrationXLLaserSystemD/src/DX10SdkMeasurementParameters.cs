/*
 * Builds measurement parameters for one measurement mode, handing the base class a coarser
 * measurement kind and an optical factor. The parameterless constructor chains to LinearRetro, the
 * single-argument one looks up a default factor for the mode, and the two-argument one takes a
 * caller-supplied factor. Both static helpers run inside constructor initialisers, so an
 * unsupported mode throws before the base constructor runs. The mode itself is kept so callers can
 * tell, for example, VelocityRetro apart from plain linear modes.
 */
using System;
using Meltazo.Calibration.Instrumentation;
using Meltazo.Calibration.XLLaserSystem.Laser;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>Properties that affect the display of values taken true from the laser.</summary>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses", Justification = "It is deserialised through interprocess marshalling.")]
	internal class DX10SdkMeasurementParameters : XLMeasurementParameters
    {
		/// <summary>
		/// Default optical factors per mode, used only when no factor is passed in; VelocityRetro
		/// reuses the LinearRetro value.
		/// </summary>
		private const double LinearRetroOpticalFactor		= 1.000000;
		private const double LinearPlaneOpticalFactor		= 0.500000;
		private const double AngularOpticalFactor			= 33.333333333333336;
		private const double StraightnessShortFactor		= 44.464100;
		private const double StraightnessLongFactor			= 444.536000;

		private MeasurementModeKind m_measurementMode;

		public DX10SdkMeasurementParameters()
            : this(MeasurementModeKind.LinearRetro)
		{
        }

		public DX10SdkMeasurementParameters(MeasurementModeKind mode) 
            : this(mode, CalculateDefaultOpticalFactor(mode))
		{
		}

		public DX10SdkMeasurementParameters(MeasurementModeKind mode, double opticalFactor) 
            : base(ConvertMeasurementMode(mode), opticalFactor, false, 0)
		{
			m_measurementMode = mode;
		}

		public MeasurementModeKind MeasurementMode
		{
			get { return m_measurementMode; }
		}

		/// <summary>
		/// Looks up the default factor for a mode; MeasurementModeKind.None, or any value outside
		/// the enum, reaches the default branch and throws an ArgumentException instead of
		/// returning a factor.
		/// </summary>
		private static double CalculateDefaultOpticalFactor(MeasurementModeKind mode)
		{
			double retVal = LinearRetroOpticalFactor;
			switch (mode)
			{
				case MeasurementModeKind.LinearPlane:
					retVal = LinearPlaneOpticalFactor;
					break;
				
				case MeasurementModeKind.LinearRetro:
					retVal = LinearRetroOpticalFactor;
					break;

				case MeasurementModeKind.Angular:
                    retVal = AngularOpticalFactor;
					break;

				case MeasurementModeKind.StraightnessShort:
                    retVal = StraightnessShortFactor;
					break;

				case MeasurementModeKind.StraightnessLong:
                    retVal = StraightnessLongFactor;
					break;

                case MeasurementModeKind.VelocityRetro:
                    retVal = LinearRetroOpticalFactor;
                    break;

				default:
					throw new ArgumentException(ComDX10AdaptorResources.Arg_InvalidMeasurementMode, "mode");
			}
			return retVal;
		}

		/// <summary>
		/// Collapses the six supported modes into three kinds: LinearPlane, LinearRetro and
		/// VelocityRetro become Linear, and both straightness modes become Straightness. None
		/// throws here as it does in the factor lookup.
		/// </summary>
		private static MeasurementKind ConvertMeasurementMode(MeasurementModeKind mode)
		{
			MeasurementKind kind = MeasurementKind.Linear;
			switch (mode)
			{
				case MeasurementModeKind.LinearPlane:
				case MeasurementModeKind.LinearRetro:
                case MeasurementModeKind.VelocityRetro:
					kind = MeasurementKind.Linear;
					break;
				
				case MeasurementModeKind.Angular:
					kind = MeasurementKind.Angular;
					break;

                case MeasurementModeKind.StraightnessShort:
				case MeasurementModeKind.StraightnessLong:
					kind = MeasurementKind.Straightness;
					break;

				default:
					throw new ArgumentException(ComDX10AdaptorResources.Arg_InvalidMeasurementMode, "mode");
			}
			return kind;
		}
    }
}
