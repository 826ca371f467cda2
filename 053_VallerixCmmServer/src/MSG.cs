/*
 * Sequential layout keeps the fields in declared order for marshalling to native code.
 */
using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server
{
		[StructLayout(LayoutKind.Sequential)]
		internal struct MSG 
		{
			public IntPtr	hWnd;
			public uint		message;
			public IntPtr	wParam;
			public IntPtr	lParam;
			public uint		time;
			public POINT	pt;
		}
}
