/*
 * Carries out the UsbIODevice requests that exchange data with the device, all through the private
 * Request helper. Request marshals an optional request structure into unmanaged memory and pins
 * the managed output array. It then issues one Control call with the chosen driver code. The
 * descriptor readers build on GetDescriptor: the device descriptor yields the string indexes,
 * GetIndexedString turns each index into text, and GetLanguageId reads the language table. The
 * class or vendor requests and the configuration queries pass their arguments straight through
 * Request.
 */
namespace Meltazo.IO.Usb;

using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

/// <summary>
/// The device requests that carry data: descriptors and strings, configuration and class or
/// vendor requests.
/// </summary>
public partial class UsbIODevice
{
    /// <summary>
    /// Descriptor types 1 and 3 and the 18-byte device descriptor length come from the USB
    /// specification's standard descriptors.
    /// </summary>
    private const byte DeviceDescriptorType = 1;
    private const byte StringDescriptorType = 3;
    private const int DeviceDescriptorLength = 18;

    /// <summary>Reads a descriptor into <paramref name="descriptor"/>; returns the bytes read.</summary>
    public int GetDescriptor(UsbIODescriptorRequest request, byte[] descriptor)
    {
        return this.Request(Driver.CommandCode.GetDescriptor, request, descriptor);
    }

    /// <summary>Reads the 18-byte device descriptor (fields little-endian).</summary>
    public UsbDeviceDescriptor GetDeviceDescriptor()
    {
        byte[] d = new byte[DeviceDescriptorLength];
        UsbIODescriptorRequest request = new UsbIODescriptorRequest { Recipient = UsbIORequestRecipient.Device, DescriptorType = DeviceDescriptorType };
        // Anything other than the full 18 bytes throws rather than returning a descriptor with
        // trailing fields left zero.
        if (this.GetDescriptor(request, d) != DeviceDescriptorLength)
        {
            throw new InvalidDataException();
        }

        // Each two-byte field is read with BitConverter in the host's byte order, for example
        // idVendor from bytes 8 and 9.
        return new UsbDeviceDescriptor
        {
            bLength = d[0], bDescriptorType = d[1], bcdUSB = BitConverter.ToUInt16(d, 2),
            bDeviceClass = d[4], bDeviceSubClass = d[5], bDeviceProtocol = d[6], bMaxPacketSize0 = d[7],
            idVendor = BitConverter.ToUInt16(d, 8), idProduct = BitConverter.ToUInt16(d, 10), bcdDevice = BitConverter.ToUInt16(d, 12),
            iManufacturer = d[14], iProduct = d[15], iSerialNumber = d[16], bNumConfigurations = d[17],
        };
    }

    /// <summary>Reads string descriptor <paramref name="index"/> in the language given (UTF-16LE after a two-byte header).</summary>
    public string GetString(int index, int languageId)
    {
        byte[] d = new byte[DescriptorMaxLength];
        UsbIODescriptorRequest request = new UsbIODescriptorRequest { Recipient = UsbIORequestRecipient.Device, DescriptorType = StringDescriptorType, DescriptorIndex = (byte)index, LanguageId = (ushort)languageId };
        // Taking the smaller of the bytes returned and the descriptor's own length byte ignores
        // anything past bLength. For example, 20 bytes returned with d[0] = 14 gives 14, which
        // leaves 12 bytes of text, or 6 UTF-16 characters.
        int length = Math.Min(this.GetDescriptor(request, d), d[0]);
        // Below 2 bytes there is not even the length-and-type header, so no string can be read.
        if (length < 2)
        {
            throw new InvalidDataException();
        }

        return Encoding.Unicode.GetString(d, 2, length - 2);
    }

    public string GetSerialNumber()
    {
        // Each call fetches the device descriptor again before reading the string it indexes.
        return this.GetIndexedString(this.GetDeviceDescriptor().iSerialNumber);
    }

    public string GetProductDescription()
    {
        return this.GetIndexedString(this.GetDeviceDescriptor().iProduct);
    }

    public string GetManufacturerDescription()
    {
        return this.GetIndexedString(this.GetDeviceDescriptor().iManufacturer);
    }

    public int GetConfiguration()
    {
        byte[] value = new byte[1];
        // The request takes no input structure; the driver writes the current configuration value
        // into the single output byte.
        this.Request(Driver.CommandCode.GetConfiguration, null, value);
        return value[0];
    }

    public UsbIOConfigurationInfo GetConfigurationInfo()
    {
        byte[] info = new byte[Marshal.SizeOf(typeof(UsbIOConfigurationInfo))];
        this.Request(Driver.CommandCode.GetConfigurationInfo, null, info);
        // The buffer is pinned so that PtrToStructure can read it through a fixed address; the
        // finally block releases the pin even if marshalling throws.
        GCHandle pinned = GCHandle.Alloc(info, GCHandleType.Pinned);
        try
        {
            return (UsbIOConfigurationInfo)Marshal.PtrToStructure(pinned.AddrOfPinnedObject(), typeof(UsbIOConfigurationInfo));
        }
        finally
        {
            pinned.Free();
        }
    }

    public int ClassOrVendorInRequest(UsbIOClassOrVendorRequest request, byte[] buffer)
    {
        // The result is whatever Control returns for this code, and the same holds for the OUT
        // request below; both hand the caller's buffer to Request as its output array.
        return this.Request(Driver.CommandCode.ClassOrVendorInRequest, request, buffer);
    }

    public int ClassOrVendorOutRequest(UsbIOClassOrVendorRequest request, byte[] buffer)
    {
        return this.Request(Driver.CommandCode.ClassOrVendorOutRequest, request, buffer);
    }

    /// <summary>
    /// The first language of the device's language table (string descriptor 0), or 0 when it
    /// lists none.
    /// </summary>
    private int GetLanguageId(int index)
    {
        // The buffer holds the 2-byte header plus entries up to the one wanted. Index 0 gives 4
        // bytes and reads the ID at offset 2; index 1 gives 6 bytes and reads offset 4. A shorter
        // answer returns 0.
        byte[] d = new byte[4 + 2 * index];
        UsbIODescriptorRequest request = new UsbIODescriptorRequest { Recipient = UsbIORequestRecipient.Device, DescriptorType = StringDescriptorType };
        int length = this.GetDescriptor(request, d);
        return length >= d.Length ? BitConverter.ToUInt16(d, 2 + 2 * index) : 0;
    }

    private string GetIndexedString(byte index)
    {
        // Index 0 means the device has no string for this field, so an empty string is returned
        // without any request.
        return index == 0 ? string.Empty : this.GetString(index);
    }

    private int Request(Driver.CommandCode code, object request, byte[] output)
    {
        // A null request sends no input: the size stays 0 and a zero pointer is passed instead of
        // allocated memory.
        int inSize = request == null ? 0 : Marshal.SizeOf(request);
        IntPtr inBuffer = inSize == 0 ? IntPtr.Zero : Marshal.AllocHGlobal(inSize);
        // Pinning an empty array when output is null keeps the finally block uniform; Control
        // still gets a zero pointer and length 0 in that case.
        GCHandle pinned = GCHandle.Alloc(output ?? new byte[0], GCHandleType.Pinned);
        try
        {
            if (inSize != 0)
            {
                // Passing false to StructureToPtr is right here because the memory was just
                // allocated and holds no earlier structure to release.
                Marshal.StructureToPtr(request, inBuffer, false);
            }

            return this.Control((int)code, inBuffer, inSize, output == null ? IntPtr.Zero : pinned.AddrOfPinnedObject(), output == null ? 0 : output.Length);
        }
        finally
        {
            // Both the pin and the unmanaged input are released whether Control returns or throws.
            pinned.Free();
            if (inBuffer != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(inBuffer);
            }
        }
    }
}
