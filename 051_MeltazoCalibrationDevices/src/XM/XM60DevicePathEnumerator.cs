using Meltazo.Net.DeviceIO;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Handles enumeration and the detection of XM60 connections and disconnections.
	/// </summary>
	public class XM60DevicePathEnumerator
	{
		#region private members

		/// <summary>
		/// Guid of the device this instance is trying to enumerate.
		/// </summary>
		public static readonly Guid DriverInterfaceGuid = new Guid("{3EA87D4D-83A8-4150-B9CD-24A59F86C3B5}");

		private BaseDevicePathEnumerator m_enumerator;

		#endregion private members

		#region events

		/// <summary>
		/// Occurs when a device is removed.
		/// </summary>
		public event EventHandler<DeviceChangedEventArgs> DeviceDetached = delegate { };

		/// <summary>
		/// Occurs when a device is attached.
		/// </summary>
		public event EventHandler<DeviceChangedEventArgs> DeviceAttached = delegate { };

		#endregion events

		#region constructors

		/// <summary>
		/// Constructs a <see cref="XM60DevicePathEnumerator"/> instance.
		/// </summary>
		/// <param name="enumerator">Extensions allowing enumeration of devices.</param>
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
		public XM60DevicePathEnumerator(BaseDevicePathEnumerator enumerator)
		{
			Guard.ArgumentNotNull(enumerator, "enumerator");
			m_enumerator = enumerator;
			// The GUID is registered before the handlers are attached.
			m_enumerator.RegisterDevice(DriverInterfaceGuid);
			// The handlers stay attached to the base enumerator for the life of this object, since
			// nothing here removes them.
			m_enumerator.DeviceDetached += HandleDeviceDetached;
			m_enumerator.DeviceAttached += HandleDeviceAttached;
		}

		#endregion constructors

		#region methods

		/// <summary>
		/// Enumerates any attached device and returns a list of device paths.
		/// </summary>
		/// <returns>A list of device paths for each found device.</returns>
		[SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
		public IEnumerable<string> GetAttachedDevices()
		{
			return m_enumerator.GetAttachedDevices(DriverInterfaceGuid);
		}

		#endregion methods

		#region event handlers

		private void HandleDeviceDetached(object sender, DeviceChangedEventArgs e)
		{
			// The base enumerator may report other registered device classes, and those are
			// dropped here.
			if (e.ClassGuid != DriverInterfaceGuid)
				return;
			DeviceDetached(this, e);
		}

		private void HandleDeviceAttached(object sender, DeviceChangedEventArgs e)
		{
			if (e.ClassGuid != DriverInterfaceGuid)
				return;
			DeviceAttached(this, e);
		}

		#endregion event handlers
	}
}
