/*
 * Declares a COM interface (ComImport with a fixed Guid) for an external calibration results
 * object. The object exposes fit statistics, a fitted centre and radius, the polynomial order and
 * coefficients, and a point transform. Each getter and setter pair shares one DispId. The CLR does
 * not implement any of these members; every call is forwarded to the COM object behind the
 * interface.
 */
namespace COSCANNING_PROBE_CALIBRATIONLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid must match the interface ID registered by the COM library, or casting a COM object
    /// to this interface fails.
    /// </summary>
    [ComImport, Guid("112AF7B7-7A3F-11D7-81B9-005004ED8B98")]
    public interface IScanning_probe_calibration_results
    {
        double RMSError
        {
            [DispId(1)]
            get;
            [DispId(1)]
            [param: In]
            set;
        }

        double MeanError
        {
            [DispId(2)]
            get;
            [DispId(2)]
            [param: In]
            set;
        }

        double StandardDeviation
        {
            [DispId(3)]
            get;
            [DispId(3)]
            [param: In]
            set;
        }

        double MinimumError
        {
            [DispId(4)]
            get;
            [DispId(4)]
            [param: In]
            set;
        }

        int MinimumErrorPosition
        {
            [DispId(5)]
            get;
            [DispId(5)]
            [param: In]
            set;
        }

        double MaximumError
        {
            [DispId(6)]
            get;
            [DispId(6)]
            [param: In]
            set;
        }

        int MaximumErrorPosition
        {
            [DispId(7)]
            get;
            [DispId(7)]
            [param: In]
            set;
        }

        short NumberOfIterations
        {
            [DispId(8)]
            get;
            [DispId(8)]
            [param: In]
            set;
        }

        /// <summary>
        /// IndexerName gives the indexer the property name FitCentre for interop and other
        /// languages, and its index is a single byte.
        /// </summary>
        [IndexerName("FitCentre")]
        double this[[In] byte index]
        {
            [DispId(9)]
            get;
            [DispId(9)]
            [param: In]
            set;
        }

        double FitRadius
        {
            [DispId(11)]
            get;
            [DispId(11)]
            [param: In]
            set;
        }

        byte Order
        {
            [DispId(12)]
            get;
            [DispId(12)]
            [param: In]
            set;
        }

        /// <summary>
        /// Read-only, unlike the other properties; it has no setter through which a caller could
        /// change the coefficient layout.
        /// </summary>
        int NumberOfCoefficientsPerAxis
        {
            [DispId(13)]
            get;
        }

        /// <summary>
        /// The array is passed by ref in both directions, so the COM side can fill the caller's
        /// array or hand back a different one.
        /// </summary>
        [DispId(14)]
        void GetAllCoefficients([In, Out] ref Array coefficients);
        [DispId(15)]
        void PutAllCoefficients([In] ref Array coefficients);
        /// <summary>
        /// Takes three integer inputs and returns three coordinates through out parameters instead
        /// of a return value.
        /// </summary>
        [DispId(18)]
        void TransformPoint([In] int p, [In] int q, [In] int r, out double x, out double y, out double z);
        /// <summary>
        /// get_NullOffset and set_NullOffset share DispId 20 and form an indexed property by byte,
        /// written as plain methods because C# cannot declare named indexed properties.
        /// </summary>
        [DispId(20)]
        int get_NullOffset([In] byte index);
        [DispId(20)]
        void set_NullOffset([In] byte index, [In] int pVal);
    }
}
