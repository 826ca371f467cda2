/*
 * Declares the COM interface of a scanning-probe calibration object: Optimise takes a SAFEARRAY of
 * data by reference and returns a results interface.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Security;
using Microsoft.Win32.SafeHandles;
namespace COSCANNING_PROBE_CALIBRATIONLib
{
    [ComImport, Guid("112AF7B2-7A3F-11D7-81B9-005004ED8B98")]
    [TypeIdentifier]
    public interface IScanning_probe_calibration
    {
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Scanning_probe_calibration_results Optimise([In] ref Array data);
    }
}
