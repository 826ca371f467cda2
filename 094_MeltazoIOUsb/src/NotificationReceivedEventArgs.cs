/*
 * Event data that splits a received notification buffer into its first byte and a private copy of
 * the remaining msgLen - 1 bytes, which callers read through a bounds-checked indexer.
 */
using System;
using System.Text;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;

namespace Meltazo.IO.Usb
{
	public class NotificationReceivedEventArgs
		: EventArgs
	{
		private byte m_bNotify1;
		private byte[]m_bNotify2;
		public NotificationReceivedEventArgs(byte[] msg, int msgLen)
		{			
			if (msg == null)
			{
				throw new ArgumentNullException("msg");
			}
			
			// Rejecting a zero or negative length, together with the buffer-size check below,
			// guarantees msg[0] exists; msgLen 1 leaves m_bNotify2 null.
			if (msgLen <= 0)
			{
				throw new ArgumentOutOfRangeException("msgLen", UsbTmcResourceManager.GetString("ArgumentOutOfRange_NeedNonNegNum"));
			}
			
			if (msg.Length < msgLen)
			{
				throw new ArgumentException(UsbTmcResourceManager.GetString("Argument_BufferTooSmall"), "msg");
			}						
			
			m_bNotify1 = msg[0];

			if (msgLen > 1)
			{
				// Example: msgLen 5 copies msg[1] through msg[4] into a new 4-byte array.
				int m_len = msgLen - 1;
				m_bNotify2 = new byte[m_len];
				Buffer.BlockCopy(msg, 1, m_bNotify2, 0, m_len);
			}
		}
				
		public byte Notify1
		{
			get
			{
				return m_bNotify1;
			}
		}

		[System.Runtime.CompilerServices.IndexerName("Notify2")]
		public byte this[int index]
		{
			get
			{
				// Checking against LengthOfNotify2 also covers a null array, whose length reads as
				// 0, so every index throws.
				if (index < 0 || index >= LengthOfNotify2)
				{
					throw new ArgumentOutOfRangeException("index");
				}
				return m_bNotify2[index];
			}
		}
		

		#region LengthOfNotify2
		public int LengthOfNotify2
		{
			get
			{
				return (this.m_bNotify2 == null) ? 0 : this.m_bNotify2.Length;
			}
		}
		#endregion
	}
}
