namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Pipe transfer types.
	/// </summary>
	/// <remarks><p>Reference: <b>USB2.0 Specification</b>, Sections 9.6.6 (Endpoint), 5.3 (Data Flow Types), and 5.4 (Data Transfer Types)</p></remarks>
	/// <seealso cref="U.GetPipeInformation"/>
	public enum UsbIOPipeType
	{
		/// <summary>CONTROL transfer (bi-directional, reliable, guaranteed bandwidth).</summary>
		Control = 0x0,
		/// <summary>ISOCHRONOUS transfer (not included in DLL).</summary>
		Isochronous = 0x1,
		/// <summary>BULK transfer (uni-directional, reliable, <c>U.ReadPipeParameters.MaximumTransferSize</c> optional (not available at full speed), variable and flow-control dependent bandwidth).</summary>
		Bulk = 0x2,
		/// <summary>INTERRUPT transfer (uni-directional, allowed small latency, guaranteed bandwidth).</summary>
		Interrupt = 0x3,
	}
}
