/*
 * Takes a monitor on the given token when constructed and releases it on Dispose, so a using block
 * around a Lock runs under that lock.
 */
using System;
using System.Threading;
using Microsoft.Win32.SafeHandles;
using Meltazo.IO;

namespace Meltazo.IO.Usb
{
	internal class Lock : IDisposable
	{
		private object m_token;

		public Lock(object token)
		{
			m_token = token;
			Monitor.Enter(m_token);
		}

		//==========================================================================//

		private void dispose()
		{
			// Must run on the thread that entered, or Monitor.Exit throws.
			Monitor.Exit(m_token);
		}

		#region IDisposable Support

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
				dispose();
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion IDisposable Support
	}
}
