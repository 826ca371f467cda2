namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// The struct describes a USB device's descriptor.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbDeviceDescriptor {


    /// <summary>
    /// Field order and widths mirror the standard USB device descriptor and must not be reordered,
    /// since the struct is marshalled sequentially. With default packing, bcdUSB and idVendor align
    /// to two-byte boundaries, which the standard layout already satisfies.
    /// </summary>
    private Byte bLength;
    private Byte bDescriptorType;
    private UInt16 bcdUSB;
    private Byte bDeviceClass;
    private Byte bDeviceSubClass;
    private Byte bDeviceProtocol;
    private Byte bMaxPacketSize0;
    private UInt16 idVendor;
    private UInt16 idProduct;
    private UInt16 bcdDevice;
    private Byte iManufacturer;
    private Byte iProduct;
    private Byte iSerialNumber;
    private Byte bNumConfigurations;

    /// <summary>
    /// Gets a value indicating the size of this descriptor (in bytes).
    /// </summary>
    public Byte Length { get { return this.bLength; } }

    /// <summary>
    /// Gets a value indicating the type of this descriptor.
    /// </summary>
    public UsbIODescriptorType DescriptorType { get { return (UsbIODescriptorType)(this.bDescriptorType); } }

    /// <summary>
    /// Gets a value indicating the USB specification release number
    /// in binary-coded decimal (bcd) format.
    /// </summary>
    public UInt16 UsbSpecificationReleaseNumber { get { return this.bcdUSB; } }

    /// <summary>
    /// Gets a value indicating the device class code, as assigned by USB.org
    /// </summary>
    public Byte DeviceClass { get { return this.bDeviceClass; } }

    /// <summary>
    /// Gets a value indicating the device class subclass code, as assigned by USB.org
    /// </summary>
    public Byte DeviceSubclass { get { return this.bDeviceSubClass; } }

    /// <summary>
    /// Gets a value indicating the device class protocol code, as assigned by USB.org
    /// </summary>
    public Byte DeviceProtocol { get { return this.bDeviceProtocol; } }

    /// <summary>
    /// Gets a value indicating the maximum packet size (in bytes) for the default pipe
    /// </summary>
    public Byte MaxPacketSize0 { get { return this.bMaxPacketSize0; } }

    /// <summary>
    /// Gets a value indicating the USB Implementers Forum's vendor (not manufacturer) ID code
    /// </summary>
    public UInt16 IdVendor { get { return this.idVendor; } }

    /// <summary>
    /// Gets a value indicating the USB Implementers Forum's product ID code
    /// </summary>
    public UInt16 IdProduct { get { return this.idProduct; } }

    /// <summary>
    /// Gets a value indicating the device manufacturer's assigned release number of the device in binary-coded decimal (bcd) format
    /// </summary>
    public UInt16 DeviceReleaseNumber { get { return this.bcdDevice; } }

    /// <summary>
    /// Gets a value indicating the manufacturer's string descriptor index (0 if not available)
    /// </summary>
    public Byte ManufacturerIndex { get { return this.iManufacturer; } }

    /// <summary>
    /// Gets a value indicating the product's string descriptor index (0 if not available)
    /// </summary>
    public Byte ProductIndex { get { return this.iProduct; } }

    /// <summary>
    /// Gets a value indicating the serial number's string descriptor index (0 if not available)
    /// </summary>
    public Byte SerialNumberIndex { get { return this.iSerialNumber; } }

    /// <summary>
    /// Gets a value indicating the number of possible device configurations
    /// </summary>
    public Byte NumberOfConfigurations { get { return this.bNumConfigurations; } }

  }


}
