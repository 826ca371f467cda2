using System;
using System.IO;
using System.Threading;
using Meltazo;
using Meltazo.IO;
using System.Security.Permissions;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Interface that streams bulk-in data in the background into a FIFO receive stream; only one
	/// streaming operation may run at a time.
	/// </summary>
	public partial class UsbTmcStreamInterface : UsbTmcInterface
	{
		private AsyncEndpointReader m_reader;

		// 0 when not streaming, 1 when streaming
		private int m_isStreaming = 0;


		private Stream m_receiveStream;
		private UInt16 m_maximumPacketSize = 0;

		#region constructor
		public UsbTmcStreamInterface(UsbTmcDevice dev, int idxInterface)
			: base(dev, idxInterface)
		{			
			m_receiveStream = new FifoStream();			
		}

		public UsbTmcStreamInterface(UsbTmcDevice dev)
			: base(dev)
		{
			m_receiveStream = new FifoStream();
		}
		#endregion

		/// <summary>
		/// Free the device stream resources.
		/// </summary>
		private void CloseInternal()
		{		
			if (m_reader != null)
			{
				((IDisposable)(m_reader)).Dispose();
			}

			m_reader = null;
			m_receiveStream.Close();
		}
		#region Async API

		#region BeginDevDepMsgSteam
		public IAsyncResult BeginDevDepMsgStreaming(AsyncCallback callback, object state)
		{
			IAsyncResult asyncResult = null;
			// Atomically claims the streaming flag, so a second concurrent Begin call fails
			// instead of starting a second read.
			if (Interlocked.CompareExchange(ref m_isStreaming, 1 , 0) == 1)
			{
				throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_Busy"));
			}

			// Set only once BeginRead has returned; if any earlier step throws, the finally block
			// releases the flag so streaming can be retried.
			bool streamingFlagMayBeReset = false;
			try
			{
				EnsureInitialized();

				// require that the interface isn't listen-only.
				if (this.ListenOnly)
				{
					throw new InvalidOperationException(UsbTmcResourceManager.GetString("InvalidOperation_DeviceListenOnly"));
				}
				// Flushed before the read starts so each streaming session begins from the current
				// state of the FIFO.
				m_receiveStream.Flush();
				asyncResult = m_reader.BeginRead(new TransferCompleteCallback(ReadTransferComplete), callback, state);
				streamingFlagMayBeReset = true;

				return asyncResult;
			}
			finally
			{
				if (!streamingFlagMayBeReset)
				{
					m_isStreaming = 0;
				}
			}
		}
		#endregion

		#region CancelDevDepMsgSteam
		public void CancelDevDepMsgStreaming()
		{
			m_reader.Abort();
		}

		#endregion

		#region EndDevDepMsgStream
		public void EndDevDepMsgStreaming(IAsyncResult asyncResult)
		{
			if (asyncResult == null)
			{
				throw new ArgumentNullException("asyncResult");
			}

			if (m_reader != null)
			{
				m_reader.EndRead(asyncResult);
			}

			// The flag is cleared even when no reader exists, so End always makes Begin callable
			// again.
			m_isStreaming = 0;
		}
		#endregion

		#endregion

		#region Sync API

		#region API related with stream
		/// <summary>
		/// Gets the stream containing the results of the DevDepMsgIn operations.
		/// </summary>
		public Stream ReceiveStream
		{
			get
			{
				return m_receiveStream;
			}
		}
		#endregion

		#endregion

		#region TMC instrument properties
		/// <summary>
		/// Gets a value indicating whether the receive stream is available.
		/// </summary>
		public override bool CanStream
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Gets the current detected errors on the asynchronous reader.
		/// </summary>
		public override int DetectedErrors
		{
			get
			{
				// A missing reader counts as zero errors and is added to the base interface's
				// count.
				int iReaderErrors = (m_reader == null) ? 0 : m_reader.DetectedErrors;
				int iTotalErrors = iReaderErrors + base.DetectedErrors;

				return iTotalErrors;
			}
		}

		/// <summary>
		/// Gets the instance of the USB In endpoint reader used to write asynchronously to the receive queue, or <see langword="null"/> if the interface doesn't support streaming
		/// </summary>
		public virtual EndpointBase StreamInEndpoint
		{
			get
			{
				return (m_reader == null) ? null : m_reader.Endpoint;
			}
		}
		#endregion
	
		/// <summary>
		/// Accepts only a bulk IN pipe, and at most one per interface; the reader is created here.
		/// </summary>
		private void PrepareStreamINEndpoint(UsbIOPipeConfigurationInfo pipeInfo)
		{
			if (pipeInfo.PipeType != UsbIOPipeType.Bulk)
			{
				throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeMustBeBulk"));
			}

			// TMC 1.00 Section 3.2.3.a
			if ((pipeInfo.EndpointAddress & 0x80) == 0)
			{
				throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_PipeDirectionMustBeIN"));
			}

			if (m_reader != null)
			{
				// TMC 1.00 Section 4.2.1.6.1 Note 2
				throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_TooManyBulkINEndpoints"));
			}

			// Example: a transfer size of 4096 with a packet size of 64 passes, while 4000 would
			// be rejected.
			if (pipeInfo.MaximumTransferSize % pipeInfo.MaximumPacketSize != 0)
			{
				// TMC 1.00 Section 4.2.1.6
				throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_MaximumPacketSizeMismatch"));
			}

			m_maximumPacketSize = pipeInfo.MaximumPacketSize;

			m_reader = new UsbTmcAsyncReader(this.Device.DevicePathName, pipeInfo.EndpointAddress, 25, 4096);
		}

		protected override void CheckInterfaceProtocol(int interfaceIndex, UsbIOConfigurationInfo info)
		{
			// *** TMC 1.00 Table 15 Interface table requirements for each supported protocols
			UsbIOInterfaceConfigurationInfo tmcInterfaceInfo = new UsbIOInterfaceConfigurationInfo();

			bool foundInterface = false;
			// Searches by the interface's own number rather than its position, because the two can
			// differ.
			for (uint indexInterface = 0; indexInterface < info.NumberOfInterfaces; ++indexInterface)
			{
				tmcInterfaceInfo = info.get_InterfaceInfo((int)indexInterface);
				if (tmcInterfaceInfo.InterfaceNumber == interfaceIndex)
				{
					foundInterface = true;
					break;
				}
			}

			if (!foundInterface)
			{
				throw new ArgumentOutOfRangeException(UsbTmcResourceManager.GetString("ArgumentOutOfRange_InterfaceNotFound"));
			}


			// A TMC interface must declare between two and four pipes inclusive.
			if (tmcInterfaceInfo.NumberOfPipes < 2 ||
				tmcInterfaceInfo.NumberOfPipes > 4)
			{
				throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_InterfaceHasInsufficientPipes"));
			}
		}

		protected override void PrepareEndpoint(UsbIOPipeConfigurationInfo pipeInfo)
		{				
			// subclasses should check the pipe type here.
			switch (pipeInfo.EndpointAddress)
			{
				case 0x82:
					PrepareStreamINEndpoint(pipeInfo);
					break;

				case 0x08:
					break;

				default:
					base.PrepareEndpoint(pipeInfo);
					break;
			}
		}

		/// <summary>
		/// Closes the underlying stream.
		/// </summary>
		/// <param name="isDisposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
		[SuppressMessage("Microsoft.Reliability", "CA2004:RemoveCallsToGCKeepAlive")]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool isDisposing)
		{			
			if (isDisposing)
			{
				// Release managed resources.
				try
				{
					// handled the stream flush/free
					CloseInternal();
				}
				finally
				{
					base.Dispose(isDisposing);
				}
			}
			else 
			{
				// Release unmanaged resource
				base.Dispose(isDisposing);
			}		
		}
	}
}
