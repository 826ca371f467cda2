/*
 * Declares the COM parameter interface for scanning-probe calibration. Plain settings are ordinary
 * properties, and each accessor shares its property's DispId. The indexed COM properties cannot
 * all be C# indexers, so InitialCentre is the type's single indexer, renamed through IndexerName.
 * InitialDirection and NullOffset are instead get_/set_ method pairs that share one DispId each.
 * Probe type, shape type and convergence method use the enums declared alongside.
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
    [ComImport]
    [Guid("112AF7B5-7A3F-11D7-81B9-005004ED8B98")]
    [TypeIdentifier]
    public interface IScanning_probe_calibration_parameters
    {
        /// <summary>
        /// Byte-indexed double property, seen from COM as InitialCentre, with one DispId covering
        /// both get and set.
        /// </summary>
        [DispId(1)]
        [IndexerName("InitialCentre")]
        double this[[In] byte index] { get; [param: In] set; }
        /// <summary>
        /// This pair and its set_ partner both carry DispId 3, so COM sees them as one indexed
        /// property.
        /// </summary>
        [DispId(3)]
        double get_InitialDirection([In] byte index);
        [DispId(3)]
        void set_InitialDirection([In] byte index, [In] double pVal);
        double InitialRadius
        {
            [DispId(5)]
            get;
            [param: In]
            [DispId(5)]
            set;
        }
        byte Order
        {
            [DispId(7)]
            get;
            [param: In]
            [DispId(7)]
            set;
        }
        /// <summary>
        /// The enum values name a gradient limit, a step limit or both criteria.
        /// </summary>
        ESPCConvergenceDetectionMethod ConvergenceDetectionMethod
        {
            [DispId(10)]
            get;
            [param: In]
            [DispId(10)]
            set;
        }
        double GradientLimit
        {
            [DispId(11)]
            get;
            [param: In]
            [DispId(11)]
            set;
        }
        double PolynomialStepLimit
        {
            [DispId(12)]
            get;
            [param: In]
            [DispId(12)]
            set;
        }
        double ShapeStepLimit
        {
            [DispId(13)]
            get;
            [param: In]
            [DispId(13)]
            set;
        }
        short MaximumNumberOfIterations
        {
            [DispId(14)]
            get;
            [param: In]
            [DispId(14)]
            set;
        }
        ESPCProbeType ProbeType
        {
            [DispId(15)]
            get;
            [param: In]
            [DispId(15)]
            set;
        }
        ESPCShapeType ShapeType
        {
            [DispId(16)]
            get;
            [param: In]
            [DispId(16)]
            set;
        }
        /// <summary>
        /// Indexed like InitialDirection but holds int values, with DispId 18 shared by get and
        /// set.
        /// </summary>
        [DispId(18)]
        int get_NullOffset([In] byte index);
        [DispId(18)]
        void set_NullOffset([In] byte index, [In] int pVal);
    }
}
