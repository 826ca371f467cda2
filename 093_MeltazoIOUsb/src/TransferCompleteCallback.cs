namespace Meltazo.IO.Usb
{
	using System.Runtime.InteropServices;

	/// <summary>
	/// Callback delegate for asynchronous read operations.
	/// </summary>
	/// <param name="buffer">The read buffer.</param>
	/// <param name="count">The number of bytes transferred.</param>
	/// <returns>True to abort, false to continue.</returns>
	/// <remarks>This callback is executed on a different thread to the application.
	/// You must use either <c>Dispatcher</c> or <c>Control.Invoke</c> to marshal 
	/// data transfer to the application's thread.</remarks>
	/// <seealso cref="U.BeginRead" />
	/// <seealso cref="U.ReadAsynchronousErrorCallback" />
	[return: MarshalAs(UnmanagedType.U1)]
	public delegate bool TransferCompleteCallback( byte[] buffer, int count );
}
