using System;
using System.Runtime.InteropServices;

using Meltazo.IO;
using Meltazo.Calibration.Instrumentation;

using PropertyId = Meltazo.Calibration.XCalibration.PropertyId;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// Describes the averaging mode applied to the measured value.
    /// </summary>
    public enum AveragingMode 
    {
        None = 0,
        Fast = 1,
        Slow = 2,
    }

	#region ComVisible Public Interface

    /// <summary>
    /// The adaptor through which the laser and weather station are controlled and read.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("9149DEC8-5ACC-48f2-BB4D-CF21EBD0C1E7")]
    [ComVisible(true)]
    public interface IDX10Adaptor
    {
        string ConnectionString { get; }

        AutoCompensationModeKind AutoCompensationMode { get; set; }

        XCStatus XC10Status { get; }

        string XC10Version { get; }

        double ExpansionCoefficient { get; set; }

        double Lambda { get; set; }

        XLStatus XL10Status { get; }

        string XL10Version { get; }

        double MatCompFactor { get; set; }

        MeasurementModeKind MeasurementMode { get; set; }

        double OpticsFactor { get; set; }

        double SignalStrength { get; }

        void CancelPreheat();

        void ClearErrors();

        void ClearTPIn();

        bool ConnectLaser(string serialNumber);

        bool ConnectWeatherStation(string serialNumber);

        double GetAirTemp(out ComSensorStatus status);

        double GetHumidity(out ComSensorStatus status);

        double GetLaserMeasurement(out CountStatus status);

        double GetMatTemp(short index, out ComSensorStatus status);

        double GetPressure(out ComSensorStatus status);

        void Datum();

        void Disconnect();

        void ResetCompensation();

        void ResetDataLink();

        void SetFastAveraging();

        void SetSlowAveraging();

        void SetTPIn();

        void ToggleAveraging();

        void UpdateAirComp();

        void UpdateAirComp2(double airTemp, double pressure, double humidity);

        void UpdateMatComp();

        void UpdateMatComp2(double matTemp);
    }

    /// <summary>
    /// The events that the <see cref="IDX10Adaptor"/> can raise.
    /// </summary>
    [ComVisible(true)]
    [Guid("EE78873E-D89D-4bbb-9E40-AEAD16F4ED39")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IDX10AdaptorEvents
	{
		[DispId(1)]
		void XL10StatusChanged([In, MarshalAs(UnmanagedType.IDispatch)] Object sender, XLStatus status);

		[DispId(2)]
		void XC10Updated([In, MarshalAs(UnmanagedType.IDispatch)] Object sender);

		[DispId(3)]
		void XL10Updated([In, MarshalAs(UnmanagedType.IDispatch)] Object sender);

		[DispId(4)]
		void XC10StatusChanged([In, MarshalAs(UnmanagedType.IDispatch)] Object sender, XCStatus status);
	}

	/// <summary>
	/// The events that the <see cref="IDX10Adaptor"/> when accessed through it's dual (VBA) interface.
	/// </summary>
    [ComVisible(false)]
	public interface IDX10AdaptorEvents_Event
	{
		event IDX10AdaptorEvents_XL10StatusChangedEventHandler XL10StatusChanged;

		event IDX10AdaptorEvents_XC10UpdatedEventHandler       XC10Updated;
		
		event IDX10AdaptorEvents_XL10UpdatedEventHandler       XL10Updated;

		event IDX10AdaptorEvents_XC10StatusChangedEventHandler XC10StatusChanged;
	}

	/// <summary>
	/// Signatures for the various <c>Event</c> <see cref="EventHandler">handlers</see>.
	/// </summary>
	[ComVisible(false)]
	public delegate void IDX10AdaptorEvents_XL10StatusChangedEventHandler([In, MarshalAs(UnmanagedType.IDispatch)] Object sender, XLStatus status);

	/// <summary>
	/// Signatures for the various <c>Event</c> <see cref="EventHandler">handlers</see>.
	/// </summary>
	[ComVisible(false)]
	public delegate void IDX10AdaptorEvents_XC10UpdatedEventHandler([In, MarshalAs(UnmanagedType.IDispatch)] Object sender);
	
	/// <summary>
	/// Signatures for the various <c>Event</c> <see cref="EventHandler">handlers</see>.
	/// </summary>
	[ComVisible(false)]
	public delegate void IDX10AdaptorEvents_XL10UpdatedEventHandler([In, MarshalAs(UnmanagedType.IDispatch)] Object sender);

	/// <summary>
	/// Signatures for the various <c>Event</c> <see cref="EventHandler">handlers</see>.
	/// </summary>
	[ComVisible(false)]
	public delegate void IDX10AdaptorEvents_XC10StatusChangedEventHandler([In, MarshalAs(UnmanagedType.IDispatch)] Object sender, XCStatus status);

    /// <summary>
    /// Describes the measurement mode that the component is operating in.
    /// </summary>
    [ComVisible(true)]
    public enum MeasurementModeKind
    {
        /// <summary>
        /// The order must stay fixed. These ordinals are shifted into bits 20 to 22 of XLStatus, so
        /// no more than eight members fit.
        /// </summary>
        None, 
        LinearPlane, 
        LinearRetro, 
        Angular, 
        StraightnessShort,
        StraightnessLong,
        VelocityRetro
    }

	/// <summary>
	/// Describes the Temperature and Pressure sensor status.
	/// </summary>
	[ComVisible(true)]
	public enum ComSensorStatus : int
	{
		/// <summary>The weather pod is operating normally</summary>
		Ok			  = 0,

		/// <summary>An invalid reading was recorded in the last update.</summary>
		BadReading	  = 1,

		/// <summary>The weather pod is unable to provide readings.</summary>
		Failed		  = 2,

		/// <summary>The weather pod is not connected.</summary>
		NotConnected  = 4
	}

	/// <summary>
	/// Describes the Counting machine status.
	/// </summary>
	[ComVisible(true), Flags()]
	public enum CountStatus : int
	{
		/// <summary>Counting machine is operating normally</summary>
		Ok			= 0x00000000,
		
		/// <summary>Counting machine is not operating normally.</summary>
		Error		= 0x00000001,

		/// <summary>A trigger occured since the counting machine was last synchronised with the host device.</summary>
		TPInOccurred	= 0x00000002,

		/// <summary>The counting machine has been datumed since the last synchronisation with the host device.</summary>
		Datumed		= 0x00000004
	}

	/// <summary>
	/// Describes the estimated instrument temperature compensator status.
	/// </summary>
	[ComVisible(true)]
	public enum XCStatus
	{
		/// <summary>Temperature compensation system is operating normally.</summary>
		Connected	   = 0x0000,

		/// <summary>Temperature compensation is enabled but required inputs have not been provided and temperature and compensation will not be applied.</summary>
		NotResponding  = 0x0001 << 16
	}

	/// <summary>
	/// Describes the Automatic Compensation Mode.
	/// </summary>
	[ComVisible(true)]
	public enum AutoCompensationModeKind
	{
		/// <summary>No auto compensation is applied.</summary>
		Off,

		/// <summary>Auto compensatin will follow the progress of an earlier instance of this component.</summary>
		Air,

		/// <summary>Auto compensation is driven by this instance of the component.</summary>
		Full = (AutoCompensationModeKind.Air | 0x02)
	}

	/// <summary>
	/// Describes the overall status of the XL system.
	/// </summary>
	[ComVisible(true), Flags()]
	public enum XLStatus
	{
        /// <summary>Submitted in response to a raised event.</summary>
        None					= 0x00000000,
        /// <summary>
        /// Reserved, do not use.
        /// </summary>
		AveragingOn				= 0x00000001,

        /// <summary>
        /// The laser is selected in external trigger mode.
        /// </summary>
		TPInSelected			= 0x00000004,

        /// <summary>
        /// One or more of the return paths is impaired.
        /// </summary>
        BeamLow                 = 0x00000040,

        /// <summary>
        /// All return paths are now interrupted.
        /// </summary>
		BeamLoss				= 0x00000080,

        /// <summary>
        /// The measured feature is moving too fast for the instrument to track.
        /// </summary>
		StabilityLoss			= 0x00000100,

        /// <summary>
        /// The laser head is stabilising.
        /// </summary>
		Preheat					= 0x00000800,

        /// <summary>
        /// The laser head is running too cool to operate reliably.
        /// </summary>
		LaserTooCold			= 0x00001000,

        /// <summary>
        /// The laser head is running too hot to operate reliably
        /// </summary>
		LaserTooHot				= 0x00002000,

        /// <summary>
        /// The internal temperature of the laser is unstable.
        /// </summary>
		LaserUnstable			= 0x00004000,

        /// <summary>
        /// The laser has failed and cannot operate nortmally.
        /// </summary>
		LaserFail				= 0x00008000,

        /// <summary>
        /// The measurement device is not responding.
        /// </summary>
		NotResponding			= 0x00010000,

        /// <summary>
        /// Reserved. Do not use.
        /// </summary>
		LongTermAveragingOn		= 0x00080000,
		
        /// <summary>
        /// The laser is in the specified measurement mode.
        /// </summary>
		MeasurementMode			= 0x00700000,

        /// <summary>
        /// The measured feature is moving too fast for the instrument to track.
        /// </summary>
		HighSpeedError			= 0x00800000,

        /// <summary>
        /// Reserved. Do not use.
        /// </summary>
		DynamicSelected			= 0x01000000
	}
	#endregion
}
