/*
 * Pairs a byte array with an offset into it, both set once at construction and only readable
 * afterwards; the offset is never checked against the array length.
 */
using System;
using System.Collections.Concurrent;
using System.Net.Sockets;

namespace c
{
    class LocalState
    {
        readonly byte[] m_buffer;
        readonly int m_offset;

        /// <summary>
        /// Keeps the caller's array by reference, so later writes to it show through Buffer.
        /// </summary>
        public LocalState(byte[] buffer, int offset)
        {
            m_buffer = buffer;
            m_offset = offset;
        }

        public byte[] Buffer
        {
            get
            {
                return m_buffer;
            }
        }

        public int Offset
        {
            get
            {
                return m_offset;
            }
        }
    }
}
