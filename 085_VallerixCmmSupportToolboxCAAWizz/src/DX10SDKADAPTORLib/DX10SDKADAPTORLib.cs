using System;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Security;

namespace DX10SDKADAPTORLib
{
    #region Enums
    /// <summary>
    /// Enumerator that lists the different possible computation modes to be used for calculation.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.AUTO_COMPENSATION_MODES")]
    public enum AUTO_COMPENSATION_MODES
    {
        /// <summary>
        /// No compensation should be used.
        /// </summary>
        AUTO_COMPENSATION_OFF,
        /// <summary>
        /// Only air compensation should be used.
        /// </summary>
        AUTO_COMPENSATION_AIR,
        /// <summary>
        /// Compensation for air and material should be used.
        /// </summary>
        AUTO_COMPENSATION_FULL = 3,
    }
    /// <summary>
    /// Status codes that can indicate the status of the measurement.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.COUNT_STATUS_CODES")]
    public enum COUNT_STATUS_CODES
    {
        /// <summary>
        /// No error has occured at the moment, the counter state is okay.
        /// </summary>
        COUNT_OK,
        /// <summary>
        /// There is a communication issue at the moment.
        /// </summary>
        COUNT_ERROR,
        /// <summary>
        /// A trigger has occured at the moment.
        /// </summary>
        COUNT_TPIN_OCCURRED,
        /// <summary>
        /// A datum has occured at the moment.
        /// </summary>
        COUNT_DATUMED = 4,
    }
    
    /// <summary>
    /// Status codes that indicate the status of the DX10 head.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.DX10_STATUS_CODES")]
    public enum DX10_STATUS_CODES
    {        
        /// <summary>
        /// A connection could be established.
        /// </summary>
        DX10_CONNECTED,
        /// <summary>
        /// No connection could be established.
        /// </summary>
        DX10_NOT_RESPONDING,
    }
    /// <summary>
    /// Status codes that indicate the status of the EC10.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.EC10_STATUS_CODES")]
    public enum EC10_STATUS_CODES
    {
        /// <summary>
        /// The EC10 is connected.
        /// </summary>
        EC10_CONNECTED = 0,
        /// <summary>
        /// The EC10 is not responding.
        /// </summary>
        EC10_NOT_RESPONDING = 65536,
    }
    /// <summary>
    /// Enumerator that lists the different possible measuring modes to be used for calculation.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.MEASUREMENT_MODES")]
    public enum MEASUREMENT_MODES
    {
        /// <summary>
        /// The measuring mode is uninitalized.
        /// </summary>
        MEASUREMENT_INDETERMINATE,
        /// <summary>
        /// Linear distance measuring can be used.
        /// </summary>
        MEASUREMENT_LINEAR_PLANE,
        /// <summary>
        /// Linear distance retrospective measuring can be used.
        /// </summary>
        MEASUREMENT_LINEAR_RETRO,
        /// <summary>
        /// Angular distance measuring can be used.
        /// </summary>
        MEASUREMENT_ANGULAR,
        /// <summary>
        /// Straightness distance measuring using a short range optic with deflection 001 can be used.
        /// </summary>
        MEASUREMENT_STRAIGHTNESS_SHORT,
        /// <summary>
        /// Straightness distance measuring using a the 51mm optic with with deflection 002 can be used.
        /// </summary>
        MEASUREMENT_STRAIGHTNESS_LONG,
        /// <summary>
        /// Velocity distance retrospective measuring can be used.
        /// </summary>
        MEASUREMENT_VELOCITY_RETRO,
    }
    /// <summary>
    /// Status codes that indicate the status of the ML10.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.ML10_STATUS_CODES")]
    public enum ML10_STATUS_CODES
    {
        /// <summary>
        /// Averaging is on.
        /// </summary>
        ML10_AVERAGING_ON = 0x00000001,
        /// <summary>
        /// Trigger mode is selected.
        /// </summary>
        ML10_TPIN_SELECTED = 0x00000004,
        /// <summary>
        /// Low beam error.
        /// </summary>
        ML10_BEAM_LOW = 0x00000040,
        /// <summary>
        /// No beam.
        /// </summary>
        ML10_BEAM_LOSS = 0x00000080,
        /// <summary>
        /// System is unstable error.
        /// </summary>
        ML10_STABILITY_LOSS = 0x00000100,
        /// <summary>
        /// Beam is being preheated.
        /// </summary>
        ML10_PREHEAT = 0x00000800,
        /// <summary>
        /// Laser is too cold.
        /// </summary>
        ML10_LASER_TOO_COLD = 0x00001000,
        /// <summary>
        /// Laser is too warm.
        /// </summary>
        ML10_LASER_TOO_HOT = 0x00002000,
        /// <summary>
        /// Laser is unstable.
        /// </summary>
        ML10_LASER_UNSTABLE = 0x00004000,
        /// <summary>
        /// Laser has failed.
        /// </summary>
        ML10_LASER_FAIL = 0x00008000,
        /// <summary>
        /// ML10 is not responsing.
        /// </summary>
        ML10_NOT_RESPONDING = 0x00010000,
        /// <summary>
        /// Long term averaging is being used (auto long term averaging / manual averaging).
        /// </summary>
        ML10_LONG_TERM_AVERAGING_ON = 0x00080000,
        /// <summary>
        /// (Mask) The current measurement mode.
        /// </summary>
        ML10_MEASUREMENT_MODE = 0x00700000,
        /// <summary>
        /// High speed error.
        /// </summary>
        ML10_HIGH_SPEED_ERROR = 0x00800000,
        /// <summary>
        /// The ML10 is in dynamic mode.
        /// </summary>
        ML10_DYNAMIC_SELECTED = 0x01000000
    }
    /// <summary>
    /// Status codes that indicate the status of a sensor value.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib.SENSOR_STATUS_CODES")]
    public enum SENSOR_STATUS_CODES
    {
        /// <summary>
        /// No error.
        /// </summary>
        SENSOR_OK,
        /// <summary>
        /// Overload error.
        /// </summary>
        SENSOR_BAD_READING,
        /// <summary>
        /// Sensor communication error.
        /// </summary>
        SENSOR_FAILED,
        /// <summary>
        /// No sensor connected.
        /// </summary>
        SENSOR_NOT_CONNECTED = 4
    }

    #endregion

    #region Interfaces
    /// <summary>
    /// COM interop interface; the DispId values must match the dispatch IDs of the COM type, and
    /// property accessors carry their own IDs.
    /// </summary>
    [ComImport]
    [TypeIdentifier]
    [Guid("BF79BDE2-A2D9-42EB-8BA0-26E6FAC383FA")]
    public interface IMeltazoDX10
    {
        /// <summary>
        /// Read only; the value comes back marshalled from a BSTR.
        /// </summary>
        string DX10SerialNumber {  [DispId(4)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// The serial number is passed by reference in both directions, so the COM side may replace
        /// it.
        /// </summary>
        [DispId(5)]
        bool Connect([MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrSerNum);
        [DispId(6)]
        void Disconnect();
        [DispId(7)]
        void ResetDatalink();
        /// <summary>
        /// Compare against EC10_NOT_RESPONDING (65536); 0 means connected.
        /// </summary>
        EC10_STATUS_CODES EC10Status {  [DispId(8)] get; }
        /// <summary>
        /// The getter and setter share DispId 13, as COM property pairs do.
        /// </summary>
        AUTO_COMPENSATION_MODES AutoCompensationMode {  [DispId(13)] get; [DispId(13)] [param: In] set; }
        /// <summary>
        /// Each sensor read gives its value as the return and the sensor status through pStatus;
        /// check pStatus before using the value.
        /// </summary>
        [DispId(15)]
        double GetAirTemp(out SENSOR_STATUS_CODES pStatus);
        [DispId(16)]
        double GetPressure(out SENSOR_STATUS_CODES pStatus);
        [DispId(17)]
        double GetHumidity(out SENSOR_STATUS_CODES pStatus);
        [DispId(22)]
        void ResetCompensation();
        /// <summary>
        /// A bit field: test single flags with AND. The measurement mode is the field under the
        /// ML10_MEASUREMENT_MODE mask.
        /// </summary>
        ML10_STATUS_CODES ML10Status {  [DispId(23)] get; }
        short SignalStrength {  [DispId(25)] get; }
        MEASUREMENT_MODES MeasurementMode {  [DispId(27)] get; [DispId(27)] [param: In] set; }
        /// <summary>
        /// The reading is valid only when pStatus is COUNT_OK; COUNT_TPIN_OCCURRED and
        /// COUNT_DATUMED flag events.
        /// </summary>
        [DispId(28)]
        double GetLaserMeasurement(out COUNT_STATUS_CODES pStatus);
        [DispId(29)]
        void Datum();
        [DispId(30)]
        void ClearErrors();
        [DispId(31)]
        void ToggleAveraging();
        [DispId(32)]
        void SetSlowAveraging();
        [DispId(33)]
        void SetFastAveraging();
        [DispId(35)]
        void SetTPIN();
    }
    #endregion

    #region Delegates
    /// <summary>
    /// Internal event function to handle status changes.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib._IMeltazoDX10Events_DX10StatusChangedEventHandler")]
    public delegate void _IMeltazoDX10Events_DX10StatusChangedEventHandler([MarshalAs(UnmanagedType.IDispatch), In] object obj, [In] DX10_STATUS_CODES newVal);
    /// <summary>
    /// Internal event function to handle status changes.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib._IMeltazoDX10Events_EC10StatusChangedEventHandler")]
    public delegate void _IMeltazoDX10Events_EC10StatusChangedEventHandler([MarshalAs(UnmanagedType.IDispatch), In] object obj, [In] EC10_STATUS_CODES newVal);
    /// <summary>
    /// Internal event function to handle updates.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib._IMeltazoDX10Events_EC10UpdatedEventHandler")]
    public delegate void _IMeltazoDX10Events_EC10UpdatedEventHandler([MarshalAs(UnmanagedType.IDispatch), In] object obj);
    /// <summary>
    /// Internal event function to handle status changes.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib._IMeltazoDX10Events_ML10StatusChangedEventHandler")]
    public delegate void _IMeltazoDX10Events_ML10StatusChangedEventHandler([MarshalAs(UnmanagedType.IDispatch), In] object obj, [In] ML10_STATUS_CODES newVal);
    /// <summary>
    /// Internal event function to handle updates.
    /// </summary>
    [TypeIdentifier("069bc6d9-ec31-4a4f-8037-bba3e0ab0f7b", "DX10SDKADAPTORLib._IMeltazoDX10Events_ML10UpdatedEventHandler")]
    public delegate void _IMeltazoDX10Events_ML10UpdatedEventHandler([MarshalAs(UnmanagedType.IDispatch), In] object obj);
    #endregion
}
