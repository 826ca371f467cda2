/*
 * Declares a P/Invoke binding to the Windows shell's SHGetFolderPath, which writes a
 * special-folder path into a caller-supplied StringBuilder and returns an HRESULT.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;

namespace Meltazo.Calibration
{
	[SuppressUnmanagedCodeSecurity]
	static class NativeMethods
	{
		/// <summary>
		/// The Unicode charset selects the wide-character entry point, and lpszPath must already
		/// have room for MAX_PATH characters before the call.
		/// </summary>
		[DllImport("shfolder.dll", CharSet = CharSet.Unicode)]
		internal static extern int SHGetFolderPath(
			IntPtr hwndOwner,
			int nFolder,
			IntPtr hToken,
			int dwFlags,
			StringBuilder lpszPath);
	}
}
