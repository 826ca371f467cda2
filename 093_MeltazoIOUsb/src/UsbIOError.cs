namespace Meltazo.IO.Usb
{
	/// <summary>
	/// Errors resulting from Meltazo USB DLL operations.
	/// </summary>
	public enum UsbIOError
	{
		/// <summary>No error.</summary>
		None = 0,

		SystemErrorMask = unchecked( ( int ) 0xE0000000 ),

		/// <summary>(USBD) Canceled request.</summary>
		Canceled = unchecked( ( int ) 0xE0010000 ),
		/// <summary>(USBD) Status not mapped.</summary>
		StatusNotMapped = unchecked( ( int ) 0xE0008000 ),
		/// <summary>(USBD) Device has been removed from the bus.</summary>
		DeviceGone = unchecked( ( int ) 0xE0007000 ),
		/// <summary>(USBD) Timeout of request.</summary>
		UsbdTimeout = unchecked( ( int ) 0xE0006000 ),
		/// <summary>(USBD) Invalid pipe flags passed.</summary>
		InvalidPipeFlags = unchecked( ( int ) 0xE0005000 ),
		/// <summary>(USBD) No such interface.</summary>
		UsbdInterfaceNotFound = unchecked( ( int ) 0xE0004000 ),
		/// <summary>(USBD) A buffer was too small.</summary>
		UsbdBufferTooSmall = unchecked( ( int ) 0xE0003000 ),
		/// <summary>(USBD) Failure to set configuration (open pipes, invalid descriptor).</summary>
		UsbdSetConfigurationFailed = unchecked( ( int ) 0xE0002000 ),
		/// <summary>Insufficient resources to complete operation (such as memory for an internal buffer).</summary>
		InsufficientResources = unchecked( ( int ) 0xE8001000 ),
		/// <summary>Configuration is bad.</summary>
		InvalidConfigurationDescriptor = unchecked( ( int ) 0xE0000F00 ),
		/// <summary>Not supported.</summary>
		NotSupported = unchecked( ( int ) 0xE0000E00 ),
		/// <summary>Frame not owned by enough control transfers.</summary>
		FrameControlNotOwned = unchecked( ( int ) 0xE0000D00 ),
		/// <summary>Frame owned by too many control transfers.</summary>
		FrameControlOwned = unchecked( ( int ) 0xE0000C00 ),
		/// <summary>Isochronous request failed.</summary>
		IsochronousRequestFailed = unchecked( ( int ) 0xE0000B00 ),
		/// <summary>Bad start frame.</summary>
		BadStartFrame = unchecked( ( int ) 0xE0000A00 ),
		/// <summary>Short transfer error.</summary>
		ErrorShortTransfer = unchecked( ( int ) 0xE0000900 ),
		/// <summary>HC error</summary>
		InternalHostControllerError = unchecked( ( int ) 0xE0000800 ),
		/// <summary>No bandwidth available.</summary>
		NoBandwidth = unchecked( ( int ) 0xE0000700 ),
		/// <summary>Invalid pipe handle.</summary>
		InvalidPipeHandle = unchecked( ( int ) 0xE0000600 ),
		/// <summary>Request failed.</summary>
		RequestFailed = unchecked( ( int ) 0xE0000500 ),
		/// <summary>Endpoint is busy.</summary>
		ErrorBusy = unchecked( ( int ) 0xE0000400 ),
		/// <summary>(USBD) Invalid parameter.</summary>
		UsbdInvalidParameter = unchecked( ( int ) 0xE0000300 ),
		/// <summary>(USBD) URB function code is not valid.</summary>
		InvalidUrbFunction = unchecked( ( int ) 0xE0000200 ),
		/// <summary>(USBD) Not enough memory.</summary>
		NoMemory = unchecked( ( int ) 0xE0000100 ),

		/// <summary>HC Error: EndpointHalted.</summary>
		EndpointHalted = unchecked( ( int ) 0xE0000030 ),
		/// <summary>HC Error: DataBufferError.</summary>
		DataBufferError = unchecked( ( int ) 0xE0000013 ),
		/// <summary>HC Error: BabbleDetected.</summary>
		BabbleDetected = unchecked( ( int ) 0xE0000012 ),
		/// <summary>HC Error: XactError.</summary>
		XactError = unchecked( ( int ) 0xE0000011 ),
		/// <summary>HC Error: Fifo.</summary>
		Fifo = unchecked( ( int ) 0xE0000010 ),
		/// <summary>HC Error: NotAccessed.</summary>
		NotAccessed = unchecked( ( int ) 0xE000000F ),
		/// <summary>HC Error: Reserved2.</summary>
		Reserved2 = unchecked( ( int ) 0xE000000B ),
		/// <summary>HC Error: Reserved1.</summary>
		Reserved1 = unchecked( ( int ) 0xE000000A ),
		/// <summary>HC Error: BufferUnderrun.</summary>
		BufferUnderrun = unchecked( ( int ) 0xE000000D ),
		/// <summary>HC Error: BufferOverrun.</summary>
		BufferOverrun = unchecked( ( int ) 0xE000000C ),
		/// <summary>HC Error: DataUnderrun.</summary>
		DataUnderrun = unchecked( ( int ) 0xE0000009 ),
		/// <summary>HC Error: DataOverrun.</summary>
		DataOverrun = unchecked( ( int ) 0xE0000008 ),
		/// <summary>HC Error: UnexpectedPid.</summary>
		UnexpectedPid = unchecked( ( int ) 0xE0000007 ),
		/// <summary>HC Error: PidCheckFailure.</summary>
		PidCheckFailure = unchecked( ( int ) 0xE0000006 ),
		/// <summary>HC Error: DeviceNotResponding.</summary>
		DeviceNotResponding = unchecked( ( int ) 0xE0000005 ),
		/// <summary>HC Error: StallPid.</summary>
		StallPid = unchecked( ( int ) 0xE0000004 ),
		/// <summary>HC Error: DataToggleMismatch.</summary>
		DataToggleMismatch = unchecked( ( int ) 0xE0000003 ),
		/// <summary>HC Error: BitStuff.</summary>
		BitStuff = unchecked( ( int ) 0xE0000002 ),
		/// <summary>HC Error: Crc.</summary>
		Crc = unchecked( ( int ) 0xE0000001 ),

		/// <summary>Isochronous packet not accessed, late.</summary>
		IsochronousNotAccessedLate = unchecked( ( int ) 0xE0050000 ),
		/// <summary>Isochronous packet not accessed, late (USB port).</summary>
		IsochronousNotAccessedLateUsbPort = unchecked( ( int ) 0xE0040000 ),
		/// <summary>Isochronous transfer descriptor error.</summary>
		IsochronousTransferDescriptorError = unchecked( ( int ) 0xE0030000 ),
		/// <summary>Isochronous packet not accessed by the host controller.</summary>
		IsochronousNotAccessedByHostController = unchecked( ( int ) 0xE0020000 ),

		/// <summary>Attempt to access device after open but before driver has been bound (by calling <see cref="U.Attach"/>).</summary>
		NotBound = unchecked( ( int ) 0xE0001009 ),
		/// <summary>Attempt to bind an already bound driver -- use <see cref="U.Detach"/> first.</summary>
		AlreadyBound = unchecked( ( int ) 0xE0001008 ),
		/// <summary>Attempt to get an already opened device.</summary>
		DeviceOpened = unchecked( ( int ) 0xE0001021 ),
		/// <summary>Attempt to get a device already opened by another application.</summary>
		DeviceAcquired = unchecked( ( int ) 0xE0001020 ),
		/// <summary>Attempt to access a device opened in another process.</summary>
		InvalidProcess = unchecked( ( int ) 0xE000101F ),
		/// <summary>Attempt to wait while other threads are already waiting on something (for example two <c>[UsbIO]</c> objects using the same Meltazo USB device).</summary>
		AdditionalEventSignaled = unchecked( ( int ) 0xE000101E ),
		/// <summary>Failure to set index and/or alternate settings</summary>
		SetConfigurationFailed = unchecked( ( int ) 0xE000101D ),
		/// <summary>Attempt to use a mismatched version of the <b>Window Driver Model</b> driver.</summary>
		VersionMismatch = unchecked( ( int ) 0xE000101C ),
		/// <summary>Driver preparing to power down -- general shutdown.</summary>
		PowerDown = unchecked( ( int ) 0xE000101B ),
		/// <summary>Unhandled power state.</summary>
		InvalidPowerState = unchecked( ( int ) 0xE000101A ),
		/// <summary>Demo expired.</summary>
		DemoExpired = unchecked( ( int ) 0xE0001019 ),
		/// <summary>Invalid parameter (other <b>U.UsbIOError.Usb</b> codes are more specific).</summary>
		UsbIOInvalidParameter = unchecked( ( int ) 0xE0001018 ),
		/// <summary>Internal device state error.</summary>
		InvalidDeviceState = unchecked( ( int ) 0xE0001017 ),
		/// <summary>No such interface.</summary>
		InterfaceNotFound = unchecked( ( int ) 0xE0001016 ),
		/// <summary>VirtualAlloc returned zero.</summary>
		OutOfAddressSpace = unchecked( ( int ) 0xE0001015 ),
		/// <summary>Processing error on isochronous URB.</summary>
		InvalidIsochronousPacket = unchecked( ( int ) 0xE0001014 ),
		/// <summary>Requested pipe not found.</summary>
		PipeNotFound = unchecked( ( int ) 0xE0001013 ),
		/// <summary>Commonly occurs if no device is attached.</summary>
		PoolEmpty = unchecked( ( int ) 0xE0001012 ),
		/// <summary>Number of packets exceeds system limit.</summary>
		TooManyIsochronousPackets = unchecked( ( int ) 0xE0001011 ),
		/// <summary>Invalid direction flag.</summary>
		InvalidDirection = unchecked( ( int ) 0xE0001010 ),
		/// <summary>Invalid IO control specified.</summary>
		InvalidIoctl = unchecked( ( int ) 0xE000100F ),
		/// <summary>Invalid request type.</summary>
		InvalidType = unchecked( ( int ) 0xE000100E ),
		/// <summary>Invalid request recipient.</summary>
		InvalidRecipient = unchecked( ( int ) 0xE000100D ),
		/// <summary>Timeout.</summary>
		Timeout = unchecked( ( int ) 0xE000100C ),
		/// <summary>MCS8xx endpoint not currently supported.</summary>
		ControlNotSupported = unchecked( ( int ) 0xE000100B ),
		/// <summary>Device no longer connected (for example, user has physically disconnected it).</summary>
		DeviceNotPresent = unchecked( ( int ) 0xE000100A ),
		/// <summary>Attempt to change pipe while pipes are open (associated <b>Read, Write, SynchronousRead, SynchronousWrite</b> calls are pending).</summary>
		OpenPipes = unchecked( ( int ) 0xE0001007 ),
		/// <summary>Expected to be configured.</summary>
		NotConfigured = unchecked( ( int ) 0xE0001006 ),
		/// <summary>Attempt to set an already set configuration.</summary>
		AlreadyConfigured = unchecked( ( int ) 0xE0001005 ),
		/// <summary>Attempt to return device with pending requests.</summary>
		PendingRequests = unchecked( ( int ) 0xE0001004 ),

		/// <summary>Insufficient memory (this will only occur if there is a severe memory shortage).</summary>
		OutOfMemory = unchecked( ( int ) 0xE0001003 ),
		/// <summary>Invalid output buffer.</summary>
		InvalidOutBuffer = unchecked( ( int ) 0xE0001002 ),
		/// <summary>Invalid input buffer.</summary>
		InvalidInBuffer = unchecked( ( int ) 0xE0001001 ),
		/// <summary>Fail, for example, in an Extended I/O control code.</summary>
		Failed = unchecked( ( int ) 0xE0001000 ),

		/// <summary>Vendor ID restriction.</summary>
		VidRestriction = unchecked( ( int ) 0xE0001080 ),
		/// <summary>Isochronous transfer restriction.</summary>
		IsochronousRestriction = unchecked( ( int ) 0xE0001081 ),
		/// <summary>Bulk transfer restriction.</summary>
		BulkRestriction = unchecked( ( int ) 0xE0001082 ),
		/// <summary>Endpoint zero restriction.</summary>
		EP0Restriction = unchecked( ( int ) 0xE0001083 ),
		/// <summary>Pipe restriction.</summary>
		PipeRestriction = unchecked( ( int ) 0xE0001084 ),
		/// <summary>Pipe size restriction.</summary>
		PipeSizeRestriction = unchecked( ( int ) 0xE0001085 ),
		/// <summary>Control transfer restriction.</summary>
		ControlRestriction = unchecked( ( int ) 0xE0001086 ),
		/// <summary>Interrupt transfer restriction.</summary>
		InterruptRestriction = unchecked( ( int ) 0xE0001087 ),
	}
}
