namespace Meltazo.Calibration
{
	/// <summary>
	/// Interface for device information
	/// </summary>
	public interface IDeviceInfoProvider
	{
		/// <summary>
		/// Gets device information
		/// </summary>
		/// <returns>Device information</returns>
		DeviceInfo DeviceInfo { get; }

		/// <summary>
		/// Version Information
		/// </summary>
		VersionInfoDictionary VersionInfo { get; }

		/// <summary>
		/// Gets whether hub has calibration details
		/// </summary>
		bool HasCalibrationDetails { get; }

		/// <summary>
		/// Gets hub calibration information.
		/// ICalibrate.Calibrate method can be called to download calibration data.
		/// </summary>
		/// <returns>Calibration information</returns>
		/// <remarks>Calibration data might be an empty string</remarks>
		CalibrationInfo CalibrationInfo { get; }
	}
}
