using System;
using System.Collections.Generic;
using System.Threading;
using Meltazo.IO;

namespace Meltazo.IO.Usb
{
	/// <summary>
	/// This class implements the methods for connecting to and disconnecting from a USBTMC USB device.
	/// </summary>
	public class UsbTmcConnector : IDisposable
	{
		private UsbIOConnector m_usbIOConnector;

		/// <summary>
		/// Connects to the USBTMC devices of the interface class <paramref name="guid"/>.
		/// </summary>
		public UsbTmcConnector(Guid guid)
		{
			m_usbIOConnector = new UsbIOConnector(guid, new UsbIODeviceCreator(CreateUsbTmcDevice));
		}

		/// <summary>
		/// Disposes the wrapped connector if one is set; a null connector is skipped.
		/// </summary>
		private void dispose()
		{
			UsbIOConnector connector = m_usbIOConnector;
			object token = m_usbIOConnector;
			if (Interlocked.Exchange(ref token, null) != null)
			{
				IDisposable disposable = connector;
				if (disposable != null)
				{
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// The as cast yields null, not an exception, when the connector returns another device
		/// type or nothing.
		/// </summary>
		public UsbTmcDevice Connect(string serialNumber)
		{
			return m_usbIOConnector.Connect(serialNumber) as UsbTmcDevice;
		}

		public UsbTmcDevice Connect()
		{
			return m_usbIOConnector.Connect() as UsbTmcDevice;
		}

		/// <summary>
		/// Forwards to the wrapped connector; no device tracking happens here.
		/// </summary>
		public void Disconnect(UsbTmcDevice device)
		{
			m_usbIOConnector.Disconnect(device);
		}

		public IEnumerable<string> GetAttachedDevices()
		{
			return m_usbIOConnector.GetAttachedDevices();
		}

		private static UsbIODevice CreateUsbTmcDevice(string devicePath)
		{
			return new UsbTmcDevice(devicePath);
		}

		//======================== HANDLING RESOURCE CLEANUP ========================//

		protected virtual void Dispose(bool disposing)
		{
			// Only an explicit Dispose releases the connector; the finalizer path frees nothing.
			if (disposing)
			{
				dispose();
			}
			else
			{
				// Dispose was not called explicitly (i.e. 'disposing' is False)
				// so this method is being called by the Garbage Collector and
				// only unmanaged resources should be freed.
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		//==========================================================================//
	}
}
