/*
 * Enumerates the devices attached for one interface GUID: each GetEnumerator call asks
 * DevicePathEnumerator for the current device paths and wraps that string enumerator in a
 * UsbTmcDeviceEnumerator, so the result reflects devices at enumeration time, not construction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Meltazo.Net.DeviceIO;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;

namespace Meltazo.IO.Usb
{
	public class UsbTmcDeviceCollection : IEnumerable<UsbTmcDevice>
	{
		private Guid m_guid;
		public UsbTmcDeviceCollection(Guid guid)
		{
			m_guid = guid;
		}

		#region IEnumerable<UsbTmcDevice> Members

		public virtual IEnumerator<UsbTmcDevice> GetEnumerator()
		{
			IEnumerator<string> rawEnummerator = null;
			rawEnummerator = DevicePathEnumerator.GetAttachedDevices(m_guid).GetEnumerator();

			IEnumerator<UsbTmcDevice> typedEnumerator = new UsbTmcDeviceEnumerator(rawEnummerator);

			return typedEnumerator;
		}

		public virtual IEnumerator GetEnumeratorNonGeneric()
		{
			IEnumerator nonGenericEnumerator = GetEnumerator();

			return nonGenericEnumerator;
		}

		#endregion

		#region IEnumerable Members

		/// <summary>
		/// Routes through the virtual GetEnumeratorNonGeneric, so a subclass override also changes
		/// non-generic enumeration.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumeratorNonGeneric();
		}

		#endregion
	}
}
