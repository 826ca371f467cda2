/*
 * Holds a standard USB device descriptor as a mutable value type. Each field is exposed through a
 * property named after the descriptor field. Three extra read-only aliases expose the vendor ID,
 * the product ID and the release number.
 */
using System;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// Because this is a struct, a copy returned from a method is independent, and setting a
    /// property on it leaves the source unchanged.
    /// </summary>
    public struct UsbDeviceDescriptor
    {
        Byte   m_length;
        Byte   m_descriptorType;
        /// <summary>
        /// BCD-coded version, so for example 0x0200 reads as 2.00.
        /// </summary>
        UInt16 m_bcdUsb;
        Byte   m_deviceClass;
        Byte   m_deviceSubClass;
        Byte   m_deviceProtocol;
        Byte   m_maxPacketSize0;
        UInt16 m_idVendor;
        UInt16 m_idProduct;
        UInt16 m_bcdDevice;
        /// <summary>
        /// These three hold string descriptor indexes, not text. Zero means the device has no such
        /// string, and UsbIOInterface tests for that before asking for the string.
        /// </summary>
        Byte   m_manufacturer;
        Byte   m_product;
        Byte   m_serialNumber;
        Byte   m_numConfigurations;

        public Byte   bLength { get { return m_length; } set { m_length = value; } }

        public Byte   bDescriptorType { get { return m_descriptorType; } set { m_descriptorType = value; } }

        public UInt16 bcdUSB { get { return m_bcdUsb; } set { m_bcdUsb = value; } }

        public Byte   bDeviceClass { get { return m_deviceClass; } set { m_deviceClass = value; } }

        public Byte   bDeviceSubClass { get { return m_deviceSubClass; } set { m_deviceSubClass = value; } }

        public Byte   bDeviceProtocol { get { return m_deviceProtocol; } set { m_deviceProtocol = value; } }

        public Byte   bMaxPacketSize0 { get { return m_maxPacketSize0; } set { m_maxPacketSize0 = value; } }

        public UInt16 idVendor { get { return m_idVendor; } set { m_idVendor = value; } }

        public UInt16 idProduct { get { return m_idProduct; } set { m_idProduct = value; } }

        public UInt16 bcdDevice { get { return m_bcdDevice; } set { m_bcdDevice = value; } }

        public Byte   iManufacturer { get { return m_manufacturer; } set { m_manufacturer = value; } }

        public Byte   iProduct { get { return m_product; } set { m_product = value; } }

        public Byte   iSerialNumber { get { return m_serialNumber; } set { m_serialNumber = value; } }

        public Byte   bNumConfigurations { get { return m_numConfigurations; } set { m_numConfigurations = value; } }

        /// <summary>
        /// These aliases read the same fields as idVendor, idProduct and bcdDevice, so a value set
        /// through the lowercase setters shows up here as well.
        /// </summary>
        public UInt16 IdVendor { get { return m_idVendor; } }

        public UInt16 IdProduct { get { return m_idProduct; } }

        public UInt16 DeviceReleaseNumber { get { return m_bcdDevice; } }
    }
}
