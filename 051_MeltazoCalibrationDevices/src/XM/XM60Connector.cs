using Meltazo.IO;
using Meltazo.IO.Usb;
using Meltazo.Net.DeviceIO;
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using IOException = System.IO.IOException;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM
{
	/// <summary>
	/// Handles enumeration and the detection of XM60 connections and disconnections.
	/// </summary>
	public class XM60Connector : IXM60Connector
	{
		#region private members

		private XM60DevicePathEnumerator m_deviceEnumerator;
		private BasePipeFactory m_pipeFactory;
		private TaskCompletionSource<IXM60Proxy> m_tcs;
		private IReactor m_reactor;

		#endregion private members

		#region constructors

		/// <summary>
		/// Constructs a <see cref="XM60Connector"/> instance.
		/// </summary>
		/// <param name="devicePathEnumerator">Extensions allowing enumeration of devices.</param>
		/// <param name="basePipeFactory">Pipe factory used for creation of IOBlock Pipes.</param>
		public XM60Connector(BaseDevicePathEnumerator devicePathEnumerator, BasePipeFactory basePipeFactory) :
			this(devicePathEnumerator, basePipeFactory, ReactorSingleton.Instance)
		{
		}

		/// <summary>
		/// Constructs a <see cref="XM60Connector"/> instance.
		/// </summary>
		/// <param name="devicePathEnumerator">Extensions allowing enumeration of devices.</param>
		/// <param name="basePipeFactory">Pipe factory used for creation of IOBlock Pipes.</param>
		/// <param name="reactor">A reactor used for asynchronous operations.</param>
		public XM60Connector(BaseDevicePathEnumerator devicePathEnumerator, BasePipeFactory basePipeFactory, IReactor reactor)
		{
			Guard.ArgumentNotNull(devicePathEnumerator, "devicePathEnumerator");
			Guard.ArgumentNotNull(basePipeFactory, "basePipeFactory");
			Guard.ArgumentNotNull(reactor, "reactor");
			// The wrapper registers the interface GUID and passes on only events for that GUID.
			m_deviceEnumerator = new XM60DevicePathEnumerator(devicePathEnumerator);
			m_pipeFactory = basePipeFactory;
			m_reactor = reactor;
		}

		#endregion constructors

		#region private methods

		private void HandleDeviceAttached(object sender, DeviceChangedEventArgs e)
		{
			// Attach events can come on another thread; TrySetResult makes a second success a
			// no-op rather than an error.
			TryCompleteConnection();
		}

		private void TryCompleteConnection()
		{
			IXM60Proxy proxyInstance;
			if (TryConnectInternal(out proxyInstance))
			{
				// Unsubscribe before completing so later attach events do not try to connect
				// again.
				m_deviceEnumerator.DeviceAttached -= HandleDeviceAttached;
				m_tcs.TrySetResult(proxyInstance);
			}
		}

		#endregion private methods

		#region IXM60Connector

		/// <inheritdoc/>
		public Task<IXM60Proxy> ConnectAsync()
		{
			return ConnectAsync(CancellationToken.None);
		}

		/// <inheritdoc/>
		public Task<IXM60Proxy> ConnectAsync(CancellationToken token)
		{
			// Only one connect may be pending at a time; a new one is allowed once the earlier
			// task has completed.
			if (m_tcs != null && !m_tcs.Task.IsCompleted)
				throw new InvalidOperationException();
			m_tcs = new TaskCompletionSource<IXM60Proxy>();
			var tcs = m_tcs;
			m_deviceEnumerator.DeviceAttached += HandleDeviceAttached;
			// The registration is never disposed, so cancelling after success still runs it; it
			// unsubscribes only while this connect is the current one, and its TrySetCanceled on
			// a finished task does nothing.
			token.Register(() =>
			{
				if (m_tcs == tcs)
					m_deviceEnumerator.DeviceAttached -= HandleDeviceAttached;
				tcs.TrySetCanceled();
			});

			// A device already attached connects at once, since no attach event will come for it.
			TryCompleteConnection();
			return m_tcs.Task;
		}

		/// <summary>
		/// Creates a <see cref="XM60Proxy"/> for the device at the given path.
		/// </summary>
		/// <param name="path">Device path.</param>
		/// <param name="pipeFactory">Pipe factory.</param>
		/// <returns>Created proxy.</returns>
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
		protected virtual IXM60Proxy CreateProxy(string path, BasePipeFactory pipeFactory)
		{
			// The pipeFactory argument is not used; the field is passed in its place.
			return new XM60Proxy(path, m_pipeFactory);
		}

		private bool TryConnectInternal(out IXM60Proxy proxy)
		{
			proxy = null;
			// Devices are tried in enumeration order and the first one that initializes wins.
			foreach (var device in m_deviceEnumerator.GetAttachedDevices())
			{
				try
				{
					proxy = CreateProxy(device, m_pipeFactory);
					// The raw proxy is wrapped before Initialize, so the call goes through the
					// wrapper and its reactor.
					proxy = new XM60ThreadSafeProxy(proxy, m_reactor);
					proxy.Initialize();
					return true;
				}
				catch (IOException)
				{
				}
			}
			// No usable device leaves the task pending until an attach event or cancellation.
			return false;
		}

		#endregion IXM60Connector
	}
}
