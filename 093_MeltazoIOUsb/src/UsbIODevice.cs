/*
 * Wraps one USB device path in a DeviceStream and issues I/O control requests on it. It keeps a
 * 260-byte native buffer that records the chosen configuration and interface settings.
 * SetConfiguration, AddInterface and DeleteInterfaces fill that buffer, and Reopen replays it, so
 * after a detach and reattach the device is unconfigured and then configured again with the same
 * settings. Close and Reopen swap the stream atomically, and each Control overload works on a
 * snapshot of it, failing with InvalidOperationException when it is null. Attached and Detached
 * events are raised from the notifications the connector forwards.
 */
namespace Meltazo.IO.Usb;

using Meltazo.IO;
using System;
using IOException = Meltazo.IO.IOException;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

public partial class UsbIODevice : IDisposable
{
    private EventHandler<EventArgs> attachedHandlers;
    private EventHandler<EventArgs> detachedHandlers;
    private DeviceStream m_devStream;
    /// <summary>
    /// Buffer layout: offset 0 holds the configuration index, offset 2 the interface count, and
    /// from offset 4 up to 32 eight-byte interface settings; 4 + 32 * 8 = 260 = 0x104 bytes.
    /// </summary>
    private unsafe UsbDefs._USBIO_SET_CONFIGURATION* m_pSetConfig;
    private string m_devicePath;
    protected static int DescriptorMaxLength = 0xff;

    public unsafe UsbIODevice(string path)
    {
        this.m_pSetConfig = (UsbDefs._USBIO_SET_CONFIGURATION*) Marshal.AllocHGlobal(0x104);
        this.m_devicePath = path;
        this.m_devStream = CreateDeviceStream(this.m_devicePath);
        // Zeroes the interface count and settings, so the fresh allocation starts with no
        // interfaces.
        this.DeleteInterfaces();
    }

    ~UsbIODevice()
    {
        this.Dispose(false);
    }

    private void Destroy()
    {
        this.Close();
        this.ReleaseNative();
    }

    private unsafe void ReleaseNative()
    {
        // Nulling the pointer turns a repeated call into a no-op instead of a second free.
        if (this.m_pSetConfig != null)
        {
            Marshal.FreeHGlobal((IntPtr) this.m_pSetConfig);
        }
        this.m_pSetConfig = null;
    }

    public virtual void Close()
    {
        DeviceStream dev = null;
        // Exchange takes the stream out and nulls the field in one step, so concurrent Close calls
        // close it only once and IsOpen turns false at once.
        dev = System.Threading.Interlocked.Exchange<DeviceStream>(ref this.m_devStream, null);
        if (dev != null)
        {
            dev.Close();
        }
    }

    public virtual unsafe void Reopen()
    {
        if (this.m_devStream == null)
        {
            // Installs the new stream only if the field is still null. The device is then
            // unconfigured, and the saved configuration is applied again when at least one
            // interface was added, for example configuration 1 with 2 interfaces.
            System.Threading.Interlocked.CompareExchange<DeviceStream>(ref this.m_devStream, CreateDeviceStream(this.m_devicePath), null);
            this.UnconfigureDevice();
            if (*(ushort*) ((byte*) this.m_pSetConfig + 2) != 0)
            {
                this.SetConfiguration(*(ushort*) this.m_pSetConfig);
            }
        }
    }

    public string DevicePathName
    {
        get
        {
            return this.m_devicePath;
        }
    }

    public bool IsOpen
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
            return (this.m_devStream != null);
        }
    }

    /// <summary>
    /// Writes the index into the shared buffer and sends all 260 bytes, so the request carries
    /// whatever interfaces AddInterface has stored.
    /// </summary>
    public unsafe void SetConfiguration(int configurationIndex)
    {
        *(short*) this.m_pSetConfig = (short) configurationIndex;
        IntPtr inBuffer = (IntPtr) this.m_pSetConfig;
        this.Control(-2137776092, inBuffer, 260);
    }

    public void UnconfigureDevice()
    {
        this.Control(-2137776088);
    }

    public unsafe int AddInterface(int interfaceIndex, int alternateIndex, uint maximumTransferSize)
    {
        // At 32 entries the buffer is full, so adding a 33rd interface throws.
        if (*(ushort*) ((byte*) this.m_pSetConfig + 2) >= 0x20)
        {
            throw new InvalidOperationException();
        }
        // The entry address is 4 + count * 8; with 2 interfaces stored, the new one goes to offset
        // 20 and the method returns 3. Within an entry, the interface index is at +0, the
        // alternate at +2 and the maximum transfer size at +4.
        UsbDefs._USBIO_INTERFACE_SETTING* usbio_interface_settingPtr = (UsbDefs._USBIO_INTERFACE_SETTING*) ((byte*) this.m_pSetConfig + 4 + *(ushort*) ((byte*) this.m_pSetConfig + 2) * 8);
        *(short*) ((byte*) usbio_interface_settingPtr + 2) = (short) alternateIndex;
        *(short*) usbio_interface_settingPtr = (short) interfaceIndex;
        *(int*) ((byte*) usbio_interface_settingPtr + 4) = (int) maximumTransferSize;
        *(short*) ((byte*) this.m_pSetConfig + 2) = (short) (*(ushort*) ((byte*) this.m_pSetConfig + 2) + 1);
        return *(ushort*) ((byte*) this.m_pSetConfig + 2);
    }

    public unsafe void DeleteInterfaces()
    {
        *(short*) ((byte*) this.m_pSetConfig + 2) = 0;
        byte* interfaces = (byte*) this.m_pSetConfig + 4;
        // Clearing 0x100 bytes covers all 32 eight-byte entries after the 4-byte header.
        for (int i = 0; i < 0x100; i++)
        {
            interfaces[i] = 0;
        }
    }

    public void AcquireDevice()
    {
        this.Control(-2137775928);
    }

    public void ReleaseDevice()
    {
        this.Control(-2137775924);
    }

    public void ResetDevice()
    {
        this.Control(-2137776044);
    }

    public void CyclePort()
    {
        this.Control(-2137776016);
    }

    public string GetString(int index)
    {
        string emptyString;
        // The language comes from GetLanguageId(0); a non-positive result yields an empty string
        // instead of a string request.
        int languageId = this.GetLanguageId(0);
        if (languageId > 0)
        {
            emptyString = this.GetString(index, languageId);
        }
        else
        {
            emptyString = string.Empty;
        }
        return emptyString;
    }

    public event EventHandler<EventArgs> Attached
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            this.attachedHandlers = (EventHandler<EventArgs>) Delegate.Combine(this.attachedHandlers, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            this.attachedHandlers = (EventHandler<EventArgs>) Delegate.Remove(this.attachedHandlers, value);
        }
    }

    protected void raise_Attached(object value0, EventArgs value1)
    {
        EventHandler<EventArgs> handler = null;
        // Copying the delegate before the null check means a handler removed on another thread
        // cannot leave a null between the check and the call.
        handler = this.attachedHandlers;
        if (handler != null)
        {
            handler(value0, value1);
        }
    }

    public event EventHandler<EventArgs> Detached
    {
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            this.detachedHandlers = (EventHandler<EventArgs>) Delegate.Combine(this.detachedHandlers, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            this.detachedHandlers = (EventHandler<EventArgs>) Delegate.Remove(this.detachedHandlers, value);
        }
    }

    protected void raise_Detached(object value0, EventArgs value1)
    {
        EventHandler<EventArgs> handler = null;
        handler = this.detachedHandlers;
        if (handler != null)
        {
            handler(value0, value1);
        }
    }

    internal void OnDeviceAttached()
    {
        // Reopening first lets Attached handlers use the device straight away.
        this.Reopen();
        this.raise_Attached(this, EventArgs.Empty);
    }

    internal void OnDeviceDetached()
    {
        // Detached handlers run while the stream is still open; Close follows.
        this.raise_Detached(this, EventArgs.Empty);
        this.Close();
    }

    protected int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
    {
        DeviceStream m_devStream = null;
        int bytesReturned;
        IOException ex = null;
        bytesReturned = 0;
        try
        {
            // The field is read once into a local, so a concurrent Close cannot null the stream
            // between the check and the call. The closed case throws InvalidOperationException,
            // and an IOException is rethrown through UsbIOException.ThrowUsbIOError.
            m_devStream = this.m_devStream;
            if (m_devStream == null)
            {
                throw new InvalidOperationException("Device is closed.");
            }
            bytesReturned = m_devStream.Control(ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
        }
        catch (IOException exception2)
        {
            ex = exception2;
            UsbIOException.ThrowUsbIOError(ex);
        }
        return bytesReturned;
    }

    /// <summary>
    /// Same snapshot and error handling as the five-argument overload, as is the one-argument
    /// overload below.
    /// </summary>
    protected int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize)
    {
        DeviceStream m_devStream = null;
        int bytesReturned;
        IOException ex = null;
        bytesReturned = 0;
        try
        {
            m_devStream = this.m_devStream;
            if (m_devStream == null)
            {
                throw new InvalidOperationException("Device is closed.");
            }
            bytesReturned = m_devStream.Control(ioControlCode, inBuffer, inBufferSize);
        }
        catch (IOException exception2)
        {
            ex = exception2;
            UsbIOException.ThrowUsbIOError(ex);
        }
        return bytesReturned;
    }

    protected int Control(int ioControlCode)
    {
        DeviceStream m_devStream = null;
        int bytesReturned;
        IOException ex = null;
        bytesReturned = 0;
        try
        {
            m_devStream = this.m_devStream;
            if (m_devStream == null)
            {
                throw new InvalidOperationException("Device is closed.");
            }
            bytesReturned = m_devStream.Control(ioControlCode);
        }
        catch (IOException exception2)
        {
            ex = exception2;
            UsbIOException.ThrowUsbIOError(ex);
        }
        return bytesReturned;
    }

    private static DeviceStream CreateDeviceStream(string devPath)
    {
        DeviceStream stream;
        IOException ex = null;
        stream = null;
        try
        {
            stream = new DeviceStream(devPath, true);
        }
        catch (IOException exception2)
        {
            ex = exception2;
            UsbIOException.ThrowUsbIOError(ex);
        }
        // The opened stream is returned wrapped by DeviceStream.Synchronized.
        DeviceStream stream2 = DeviceStream.Synchronized(stream);
        return stream2;
    }

    /// <summary>
    /// A finalizer call (disposing false) frees only the native buffer and leaves the managed
    /// stream alone; an explicit Dispose also closes the stream.
    /// </summary>
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        if (disposing)
        {
            this.Destroy();
        }
        else
        {
            this.ReleaseNative();
        }
    }

    public void Dispose()
    {
        this.Dispose(true);
        GC.SuppressFinalize(this);
    }
}
