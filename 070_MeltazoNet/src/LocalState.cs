using System;

namespace Meltazo.Net
{
	/// <summary>
	/// Holds the read buffer and offset from BeginRead so EndRead can add noise to the bytes that
	/// were filled.
	/// </summary>
	internal class LocalState
	{
		private byte[] m_buffer;
		private int m_offset;

		/// <summary>
		/// 
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="offset"></param>
		public LocalState(byte[] buffer, int offset)
		{
			m_buffer = buffer;
			m_offset = offset;
		}

		/// <summary>
		/// 
		/// </summary>
		public byte[] Buffer
		{
			get
			{
				return m_buffer;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		public int Offset
		{
			get
			{
				return m_offset;
			}
		}
	}
}
