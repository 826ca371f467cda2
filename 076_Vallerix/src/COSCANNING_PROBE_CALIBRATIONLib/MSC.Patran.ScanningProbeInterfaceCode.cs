/*
 * Embeds three COM enumerations for the calibration library: shape type, probe type and
 * convergence-detection method. Each TypeIdentifier gives the type-library GUID and the full type
 * name, so the numeric values must match the library's own.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Security;
using Microsoft.Win32.SafeHandles;
namespace COSCANNING_PROBE_CALIBRATIONLib
{
    /// <summary>
    /// The interop runtime matches this enum by the GUID and name given here, not by the CLR
    /// assembly.
    /// </summary>
    [TypeIdentifier("368860d0-7a25-11d7-81b9-005004ed8b98", "COSCANNING_PROBE_CALIBRATIONLib.ESPCShapeType")]
    public enum ESPCShapeType
    {
        E_SPCST_SPHERE = 0,
        E_SPCST_CIRCLE = 1,
        E_SPCST_CYLINDER = 2,
        E_SPCST_DISC_ON_SPHERE = 3,
        E_SPCST_2D_PLUS_1D_ON_SPHERE = 4,
    }

	[TypeIdentifier("368860d0-7a25-11d7-81b9-005004ed8b98", "COSCANNING_PROBE_CALIBRATIONLib.ESPCProbeType")]
	public enum ESPCProbeType
	{
		E_SPCPT_2D = 0x00000000,
		E_SPCPT_3D = 0x00000001,
	}

	[TypeIdentifier("368860d0-7a25-11d7-81b9-005004ed8b98", "COSCANNING_PROBE_CALIBRATIONLib.ESPCConvergenceDetectionMethod")]
	public enum ESPCConvergenceDetectionMethod
	{
		E_SPCCDM_LIMIT_ON_GRADIENT = 0x00000000,
		E_SPCCDM_LIMIT_ON_STEP = 0x00000001,
		E_SPCCDM_BOTH_CRITERIA = 0x00000002,
	}
}
