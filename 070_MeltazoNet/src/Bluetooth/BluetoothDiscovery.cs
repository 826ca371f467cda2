namespace Meltazo.Net.Bluetooth
{
	using System;

	using System.Collections.Generic;
	
	#pragma warning disable SA1503, SA1101


	/// <summary>Provides methods to discover Bluetooth devices and services.</summary>
	public static partial class BluetoothDiscovery
	{
		/// <summary>Starts an asynchronous search for Bluetooth devices.</summary>
		/// <param name="serviceId">A <see cref="Guid" /> containing the service class ID of the service to discover.</param>
		/// <param name="serviceName">A <see cref="string" /> containing the service name of the service to discover.</param>
		/// <param name="callback">The method to invoke when discovery is complete.</param>
		/// <param name="state">A <see cref="object" /> which can qualify or contain user state information about ayschronous discovery.</param>
		/// <returns>Returns an <see cref="IAsyncResult" /> containing the result of the asynchronous operation.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IAsyncResult BeginFindDevices(Guid serviceId, string serviceName, AsyncCallback callback, object state)
		{
			// BeginDiscovery starts the search. The same result object is later passed to
			// CancelAsync or EndFindDevices.
			DiscovererAsyncResult result = new DiscovererAsyncResult(new BluetoothDeviceDiscoverer(serviceId, serviceName), callback, state);
			result.BeginDiscovery();
			return result;
		}

		/// <summary>Starts an asynchronous search for Bluetooth devices.</summary>
		/// <param name="serviceId">A <see cref="Guid" /> containing the service class ID of the service to discover.</param>
		/// <param name="callback">The method to invoke when discovery is complete.</param>
		/// <param name="state">A <see cref="object" /> which can qualify or contain user state information about ayschronous discovery.</param>
		/// <returns>Returns an <see cref="IAsyncResult" /> containing the result of the asynchronous operation.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IAsyncResult BeginFindDevices(Guid serviceId, AsyncCallback callback, object state)
		{
			// With a non-empty service class, only devices offering that class are returned, each
			// with its port set to the service's port. Guid.Empty returns every device.
			DiscovererAsyncResult result = new DiscovererAsyncResult(new BluetoothDeviceDiscoverer(serviceId), callback, state);
			result.BeginDiscovery();
			return result;
		}

		/// <summary>Starts an asynchronous search for Bluetooth devices.</summary>
		/// <param name="callback">The method to invoke when discovery is complete.</param>
		/// <param name="state">A <see cref="object" /> which can qualify or contain user state information about ayschronous discovery.</param>
		/// <returns>Returns an <see cref="IAsyncResult" /> containing the result of the asynchronous operation.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IAsyncResult BeginFindDevices(AsyncCallback callback, object state)
		{
			// With no service class, every device found is returned without any service lookups.
			DiscovererAsyncResult result = new DiscovererAsyncResult(new BluetoothDeviceDiscoverer(), callback, state);
			result.BeginDiscovery();
			return result;
		}

		/// <summary>Cancels an asynchronous search for Bluetooth devices.</summary>
		/// <param name="result">The <see cref="IAsyncResult" /> returned from the asynchronous operation.</param>
		/// <exception cref="ArgumentNullException">The <paramref name="result" /> parameter is a null reference (Nothing in Visual Basic).</exception>
		/// <exception cref="ArgumentException">The <paramref name="result" /> parameter was not returned by a call to the <see cref="BeginFindDevices(Guid,string,AsyncCallback,Object)" />, <see cref="BeginFindDevices(Guid,AsyncCallback,Object)" />, or <see cref="BeginFindDevices(AsyncCallback,Object)" /> method.</exception>
		public static void CancelAsync(IAsyncResult result)
		{
			if (result == null)
			{
				throw new ArgumentNullException("result");
			}
			DiscovererAsyncResult wrappedResult = result as DiscovererAsyncResult;
			if (wrappedResult == null)
			{
				throw new ArgumentException("Unable to cast argument to expected type.", "result");
			}
			// Works for both device and service searches, because both kinds of search use
			// DiscovererAsyncResult.
			wrappedResult.CancelDiscovery();
		}

		/// <summary>Determines the on which a service is available by the specified service class ID and service name.</summary>
		/// <param name="address">A <see cref="BluetoothAddress" /> of the device to find.</param>
		/// <param name="serviceId">A <see cref="Guid" /> of the service class ID of the service to find.</param>
		/// <param name="serviceName">A <see cref="string" /> of the service name of the service to find.</param>
		/// <returns>Returns a <see cref="BluetoothEndPoint" /> containing the connection endpoint of the service on the device specified in the arguments.</returns>
		public static BluetoothEndPoint DetermineEndPoint(BluetoothAddress address, Guid serviceId, string serviceName)
		{
			// Returns null when the device offers no matching service. A null serviceName accepts
			// the first service of the class.
			return BluetoothServiceDiscoverer.DetermineEndPoint(address, serviceId, serviceName);
		}

		/// <summary>Ends an asynchronous search for Bluetooth devices.</summary>
		/// <param name="result">The <see cref="IAsyncResult" /> returned by the asynchronous operation.</param>
		/// <returns>Returns an collection of <see cref="BluetoothDeviceInfo" /> containing the Bluetooth devices which were discovered.</returns>
		/// <exception cref="ArgumentNullException">The <paramref name="result" /> parameter is a null reference (Nothing in Visual Basic).</exception>
		/// <exception cref="ArgumentException">The <paramref name="result" /> parameter was not returned by a call to the <see cref="BeginFindDevices(Guid,string,AsyncCallback,Object)" />, <see cref="BeginFindDevices(Guid,AsyncCallback,Object)" />, or <see cref="BeginFindDevices(AsyncCallback,Object)" /> method.</exception>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IEnumerable<BluetoothDeviceInfo> EndFindDevices(IAsyncResult result)
		{
			// Shares InternalEndFind with EndFindServices, so either End method accepts a result
			// from any Begin method here.
			return BluetoothDiscovery.InternalEndFind(result);
		}

		/// <summary>Starts an asynchronous search for a Bluetooth services.</summary>
		/// <param name="address">A <see cref="BluetoothAddress" /> of the device to find.</param>
		/// <param name="serviceId">A <see cref="Guid" /> of the service class ID of the service to find.</param>
		/// <param name="callback">The method to invoke when discovery is complete.</param>
		/// <param name="state">A <see cref="object" /> which can qualify or contain user state information about ayschronous discovery.</param>
		/// <returns>Returns an <see cref="IAsyncResult" /> containing the result of the asynchronous operation.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IAsyncResult BeginFindServices(BluetoothAddress address, Guid serviceId, AsyncCallback callback, object state)
		{
			DiscovererAsyncResult result = new DiscovererAsyncResult(new BluetoothServiceDiscoverer(address, serviceId), callback, state);
			result.BeginDiscovery();
			return result;
		}

		/// <summary>Ends an asynchronous search for Bluetooth services.</summary>
		/// <param name="result">The <see cref="IAsyncResult" /> returned by the asynchronous operation.</param>
		/// <returns>Returns an collection of <see cref="BluetoothDeviceInfo" /> containing the Bluetooth services which were discovered.</returns>
		/// <exception cref="ArgumentNullException">The <paramref name="result" /> parameter is a null reference (Nothing in Visual Basic).</exception>
		/// <exception cref="ArgumentException">The <paramref name="result" /> parameter was not returned by a call to the <see cref="BeginFindServices(BluetoothAddress,Guid,AsyncCallback,Object)" /> method.</exception>
		/// <exception cref="NetworkException">An error occurred while discovering the service.</exception>
		public static IEnumerable<BluetoothDeviceInfo> EndFindServices(IAsyncResult result)
		{
			return BluetoothDiscovery.InternalEndFind(result);
		}

		/// <summary>Searches for Bluetooth services.</summary>
		/// <param name="address">A <see cref="BluetoothAddress" /> of the device to find.</param>
		/// <param name="serviceClassId">A <see cref="Guid" /> of the service class ID of the service to find.</param>
		/// <returns>Returns a list containing the services which were found.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the service.</exception>
		public static IEnumerable<BluetoothDeviceInfo> FindServices(BluetoothAddress address, Guid serviceClassId)
		{
			// This call performs no lookup. The enumerable starts a new lookup each time it is
			// enumerated, so errors arise during enumeration, not here.
			return new BluetoothServiceDiscoverer(address, serviceClassId);
		}

		/// <summary>Searches for Bluetooth devices.</summary>
		/// <param name="serviceId">A <see cref="Guid" /> of the service class ID to find.</param>
		/// <param name="serviceName">A <see cref="string" /> of the service name to find.</param>
		/// <returns>Returns a list containing the devices which were found.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IEnumerable<BluetoothDeviceInfo> FindDevices(Guid serviceId, string serviceName)
		{
			// The name is used only with a non-empty service class. With Guid.Empty every device
			// is returned and the name is ignored.
			return new BluetoothDeviceDiscoverer(serviceId, serviceName);
		}

		/// <summary>Searches for Bluetooth devices.</summary>
		/// <param name="serviceId">A <see cref="Guid" /> of the service class ID to find.</param>
		/// <returns>Returns a list containing the devices which were found.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IEnumerable<BluetoothDeviceInfo> FindDevices(Guid serviceId)
		{
			// Each device found is checked with its own service lookup, which adds one query per
			// device.
			return new BluetoothDeviceDiscoverer(serviceId);
		}

		/// <summary>Searches for Bluetooth devices.</summary>
		/// <returns>Returns a list containing the devices which were found.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the device.</exception>
		public static IEnumerable<BluetoothDeviceInfo> FindDevices()
		{
			// Lazy like the other overloads: every enumeration runs a fresh device lookup.
			return new BluetoothDeviceDiscoverer();
		}

		/// <summary>Ends an asynchronous search for Bluetooth devices or services.</summary>
		/// <param name="result">The <see cref="IAsyncResult" /> returned by the asynchronous operation.</param>
		/// <returns>Returns a list containing the devices or services which were found.</returns>
		/// <exception cref="NetworkException">An error occurred while discovering the service.</exception>
		private static IEnumerable<BluetoothDeviceInfo> InternalEndFind(IAsyncResult result)
		{
			if (result == null)
			{
				throw new ArgumentNullException("result");
			}
			DiscovererAsyncResult finder = result as DiscovererAsyncResult;
			if (finder == null)
			{
				throw new ArgumentException("Unable to cast argument to expected type.", "result");
			}
			// The list is read only after EndDiscovery returns.
			finder.EndDiscovery();
			return finder.BluetoothDeviceInfoList;
		}
	}
}
