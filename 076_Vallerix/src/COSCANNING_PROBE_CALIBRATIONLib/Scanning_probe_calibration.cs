using System.Runtime.InteropServices;

namespace COSCANNING_PROBE_CALIBRATIONLib
{
    /// <summary>
    /// Creatable classes of the outside calibration component (a COM device library, not part of this
    /// program). The class ids below are placeholders: the component registers its own, and without it
    /// creating them throws, which MeltazoDLL reports as a COM error.
    /// </summary>
    [ComImport, Guid("112AF7B2-7A3F-11D7-81B9-005004ED8B98"), CoClass(typeof(Scanning_probe_calibrationClass))]
    public interface Scanning_probe_calibration : IScanning_probe_calibration
    { }

    [ComImport, Guid("112AF7B7-7A3F-11D7-81B9-005004ED8B98"), CoClass(typeof(Scanning_probe_calibration_resultsClass))]
    public interface Scanning_probe_calibration_results : IScanning_probe_calibration_results
    { }

    [ComImport, Guid("CE262384-2F0C-44D1-9890-DACD7402120C")]
    public class Scanning_probe_calibrationClass
    { }

    [ComImport, Guid("58BE7DC3-B324-47EF-B265-A0C3916D325B")]
    public class Scanning_probe_calibration_resultsClass
    { }
}
