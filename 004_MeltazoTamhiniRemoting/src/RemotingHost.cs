using System;
using System.IO;
using System.Reflection;
using System.ServiceModel;
using System.Threading;

using Meltazo.Tamhini.Remoting.v1;

namespace Meltazo.Tamhini.Remoting
{
	/// <summary>
	/// RemotingHost provides a self hosted WCF service host for a SBPP generation WCF service.
	/// </summary>
	public class RemotingHost : ServiceHost, IDisposable
	{
		/// <summary>
		/// Named manual-reset event that other processes can open to wait until the host has
		/// opened; it stays set until closing or abort resets it.
		/// </summary>
		private readonly EventWaitHandle m_hostReady;
		private bool m_disposed;

		/// <summary>
		/// Initializes a new instance of the <see cref="RemotingHost"/> class.
		/// </summary>
		public RemotingHost()
			: base(typeof(WcfCartoGenerateService))
		{
			Assembly assembly = Assembly.GetExecutingAssembly();
			if (assembly != null)
			{
				// Makes relative paths resolve against the assembly folder instead of the
				// launching process's folder.
				Environment.CurrentDirectory = Path.GetDirectoryName(assembly.Location);
			}
			// Created unsignalled, so a waiter never sees a ready host before OnOpened runs.
			m_hostReady = new EventWaitHandle(false, EventResetMode.ManualReset, "ICartoGenerateService");
		}

		/// <summary>
		/// Disposes the ServiceHost instance. 
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Releases unmanaged and - optionally - managed resources
		/// </summary>
		/// <param name="disposing">
		/// True if disposing.
		/// </param>
		protected virtual void Dispose(bool disposing)
		{
			if (m_disposed)
			{
				return;
			}

			m_disposed = true;

			if (disposing)
			{
				// Close on a faulted host throws, so a faulted host is aborted instead.
				if (State == CommunicationState.Faulted)
				{
					Abort();
				}
				else
					if (State != CommunicationState.Closed && State != CommunicationState.Closing)
					{
						Close();
					}
				m_hostReady.Dispose();
			}
		}

		/// <summary>
		/// Clears the ready signal and aborts the host.
		/// </summary>
		protected override void OnAbort()
		{
			// Resetting first means waiters never see a ready signal for a host that is going
			// away.
			m_hostReady.Reset();
			base.OnAbort();
		}

		/// <summary>
		/// Proceeds to close the host.
		/// </summary>
		protected override void OnClosing()
		{ 
			m_hostReady.Reset();
			base.OnClosing();
		}

		/// <summary>
		/// Signals that the host is ready once it has opened.
		/// </summary>
		protected override void OnOpened()
		{
			base.OnOpened();
			// Set only after base.OnOpened, so the signal means the listeners are open.
			m_hostReady.Set();
		}
	}
}
