/*
 * Declares the _DCB structure and the kernel32 serial-port functions that SerialStream calls
 * through raw handle pointers. Each import returns int, and SerialStream treats 0 as failure and
 * then reads the error with Marshal.GetLastWin32Error, which relies on SetLastError = true.
 */
using System.Runtime.InteropServices;
using System.Threading;

namespace Meltazo.Net.SerialPort
{
    /// <summary>
    /// Sequential layout keeps the fields in declaration order and width, so the struct can be
    /// passed by pointer to SetCommState; reordering or resizing a field breaks that.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct _DCB
    {
        public uint DCBlength;
        public uint BaudRate;
        /// <summary>
        /// Packed flag bits. SetDiscardNull, SetDtrEnable, SetHandshake and SetParity each clear
        /// their own mask and then OR in new bits, leaving all other bits as they were.
        /// </summary>
        public int Bits;
        public ushort wReserved;
        public ushort XonLim;
        public ushort XoffLim;
        public byte ByteSize;
        public byte Parity;
        public byte StopBits;
        public byte XonChar;
        public byte XoffChar;
        public byte ErrorChar;
        public byte EofChar;
        public byte EvtChar;
        public ushort wReserved1;
    }

    internal static unsafe partial class NativeMethods
    {
        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int PurgeComm(void* hFile, uint dwFlags);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int SetCommMask(void* hFile, uint dwEvtMask);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int SetCommBreak(void* hFile);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int ClearCommBreak(void* hFile);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int FlushFileBuffers(void* hFile);

        /// <summary>
        /// This is the overlapped form. The mask is written through lpEvtMask when the wait
        /// completes, so that pointer must stay valid until then; SerialStream keeps it in
        /// unmanaged memory.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int WaitCommEvent(void* hFile, uint* lpEvtMask, NativeOverlapped* lpOverlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int SetupComm(void* hFile, uint dwInQueue, uint dwOutQueue);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int SetCommState(void* hFile, _DCB* lpDCB);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int EscapeCommFunction(void* hFile, uint dwFunc);
    }
}
