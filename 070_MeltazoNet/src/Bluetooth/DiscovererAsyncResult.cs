using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;

namespace Meltazo.Net.Bluetooth
{
	internal partial class DiscovererAsyncResult : IAsyncResult, IDisposable
	{
		/// <summary>
		/// Set to null once discovery ends; InternalEndDiscovery swaps it out atomically so the
		/// enumerator is disposed at most once.
		/// </summary>
		private IEnumerator<BluetoothDeviceInfo> m_enumerator;
		private AsyncCallback m_userCallback;
		private object m_userState;
		private IList<BluetoothDeviceInfo> m_list;
		private Exception m_exception;

		private ManualResetEvent m_waitHandle;
		private bool m_isCompleted;
		/// <summary>
		/// 0 means idle and 1 means searching; it is changed with Interlocked so only one
		/// BeginDiscovery can start.
		/// </summary>
		private int m_isSearching;


		// Constructors //

		public DiscovererAsyncResult(IEnumerable<BluetoothDeviceInfo> enumerable, AsyncCallback userCallback, object userState)
		{
			if (enumerable == null)
				throw new ArgumentNullException("enumerable");


			m_enumerator = enumerable.GetEnumerator();
			m_userCallback = userCallback;
			m_userState = userState;
			m_waitHandle = new ManualResetEvent(false);
		}


		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				// Stops enumeration before the wait handle is disposed.
				this.InternalEndDiscovery();


				var waitHandle = m_waitHandle;
				if (waitHandle != null)
					waitHandle.Dispose();
			}
		}


		/// <summary>
		/// Initiates an asynchronous bluetooth device discovery.
		/// </summary>
		public void BeginDiscovery()
		{
			// A second call throws even after discovery completes, because the flag is never reset
			// to 0 here.
			if (Interlocked.CompareExchange(ref m_isSearching, 1, 0) != 0)
				throw new InvalidOperationException();


			// DiscoveryWorker runs on the thread pool; it is expected to fill the list, record any
			// exception and signal m_waitHandle.
			ThreadPool.QueueUserWorkItem(DiscoveryWorker);
		}


		/// <summary>
		/// Terminates the asynchronous device discovery started by <see cref="BeginDiscovery()"/>
		/// method and returns <see cref="Exception"/> if one occured.
		/// </summary>
		public void EndDiscovery()
		{
			// Wait for device discovery to complete
			m_waitHandle.WaitOne();


			// Clean up
			InternalEndDiscovery();


			// Check for exceptions that occured during device discovery
			// then throw them but on this thread this time and not where
			// they actually occured
			Exception ex = m_exception;


			if (ex != null)
				throw ex;
		}


		/// <summary>
		/// Cancels asynchronous device discovery. All cached <see cref="BluetoothDeviceInfo"/>s will be lost.
		/// </summary>
		public void CancelDiscovery()
		{
			this.InternalEndDiscovery();


			return;
		}


		/// <summary>
		/// 
		/// </summary>
		public IList<BluetoothDeviceInfo> BluetoothDeviceInfoList
		{
			get
			{
				return m_list;
			}
		}


		/// <summary>
		/// 
		/// </summary>
		public AsyncCallback UserCallback
		{
			get
			{
				return m_userCallback;
			}
		}


		/// <summary>
		/// 
		/// </summary>
		public virtual object AsyncState
		{
			get
			{
				return m_userState;
			}
		}


		/// <summary>
		/// 
		/// </summary>
		public virtual WaitHandle AsyncWaitHandle
		{
			get
			{
				return m_waitHandle;
			}
		}


		/// <summary>
		/// 
		/// </summary>
		public virtual bool CompletedSynchronously
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				// Return false as this implementation is asynchronous
				return false;
			}
		}


		/// <summary>
		/// 
		/// </summary>
		public virtual bool IsCompleted
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return m_isCompleted;
			}
		}



		// Private Methods //


		private void InternalEndDiscovery()
		{
			// Exchange makes repeated or concurrent calls safe: only the first caller gets the
			// enumerator and disposes it.
			var oldEnumerator = Interlocked.Exchange(ref m_enumerator, null);
			if (oldEnumerator != null)
				oldEnumerator.Dispose();


			return;
		}


		#region IDisposable Members

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion
	}
}
