/*
 * Plain value types that describe USB requests and configuration data, with every field exposed
 * through accessors except reserved bytes and arrays. The array fields are marked ByValArray with
 * 32 slots, so marshaling lays them out inline as fixed-length blocks rather than as pointers.
 * Array-backed structs need their arrays created before indexing, because a default value holds
 * null arrays and any indexer call on it throws. Because these are structs, copies share the same
 * array reference, so an element set through one copy is visible through every copy.
 */
using System;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// A descriptor request, made of the recipient, the descriptor type and index, and a 16-bit
    /// language id.
    /// </summary>
    public struct UsbIODescriptorRequest
    {
        private UsbIORequestRecipient m_recipient;
        public UsbIORequestRecipient Recipient
        {
            get { return m_recipient; }
            set { m_recipient = value; }
        }

        private byte m_descriptorType;
        public byte DescriptorType
        {
            get { return m_descriptorType; }
            set { m_descriptorType = value; }
        }

        private byte m_descriptorIndex;
        public byte DescriptorIndex
        {
            get { return m_descriptorIndex; }
            set { m_descriptorIndex = value; }
        }

        private ushort m_languageId;
        public ushort LanguageId
        {
            get { return m_languageId; }
            set { m_languageId = value; }
        }
    }

    /// <summary>
    /// A single interface selection: which interface, which alternate setting, and a transfer size
    /// limit.
    /// </summary>
    public struct UsbIOInterfaceSetting
    {
        private ushort m_interfaceIndex;
        public ushort InterfaceIndex
        {
            get { return m_interfaceIndex; }
            set { m_interfaceIndex = value; }
        }

        private ushort m_alternateSettingIndex;
        public ushort AlternateSettingIndex
        {
            get { return m_alternateSettingIndex; }
            set { m_alternateSettingIndex = value; }
        }

        private uint m_maximumTransferSize;
        public uint MaximumTransferSize
        {
            get { return m_maximumTransferSize; }
            set { m_maximumTransferSize = value; }
        }
    }

    public struct UsbIOConfigurationRequest
    {
        public static int MaxInterfaces = 32;

        private ushort m_configurationIndex;
        public ushort ConfigurationIndex
        {
            get { return m_configurationIndex; }
            set { m_configurationIndex = value; }
        }

        private ushort m_nbOfInterfaces;
        public ushort NbOfInterfaces
        {
            get { return m_nbOfInterfaces; }
            set { m_nbOfInterfaces = value; }
        }


        /// <summary>
        /// When marshaled, this array occupies exactly 32 inline elements regardless of how many
        /// NbOfInterfaces reports.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst = 32)]
        private Meltazo.IO.Usb.UsbIOInterfaceSetting[] m_interfaceList;

        /// <summary>
        /// The `: this()` call zeroes every field first so the struct is fully assigned, then the
        /// list gets maxInterfaces slots. For example, new UsbIOConfigurationRequest(4) allows
        /// indices 0 to 3. NbOfInterfaces is left at zero and must be set separately.
        /// </summary>
        public UsbIOConfigurationRequest(int maxInterfaces)
            : this()
        {
            m_interfaceList = new Meltazo.IO.Usb.UsbIOInterfaceSetting[maxInterfaces];
        }

        /// <summary>
        /// IndexerName makes this indexer appear as InterfaceList to other .NET languages. Bounds
        /// are checked by the array itself, so an index at or above the size passed to the
        /// constructor throws.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("InterfaceList")]
        public Meltazo.IO.Usb.UsbIOInterfaceSetting this[int index]
        {
            get
            {
                return m_interfaceList[index];
            }

            set
            {
                m_interfaceList[index] = value;
            }
        }
    }

    /// <summary>
    /// Identification bytes for one interface. The two reserved bytes have no accessors and stay
    /// zero unless filled by marshaling.
    /// </summary>
    public struct UsbIOInterfaceConfigurationInfo
    {
        private byte m_interfaceNumber;
        public byte InterfaceNumber
        {
            get { return m_interfaceNumber; }
            set { m_interfaceNumber = value; }
        }

        private byte m_alternateSetting;
        public byte AlternateSetting
        {
            get { return m_alternateSetting; }
            set { m_alternateSetting = value; }
        }

        private byte m_class;
        public byte Class
        {
            get { return m_class; }
            set { m_class = value; }
        }

        private byte m_subclass;
        public byte Subclass
        {
            get { return m_subclass; }
            set { m_subclass = value; }
        }

        private byte m_protocol;
        public byte Protocol
        {
            get { return m_protocol; }
            set { m_protocol = value; }
        }

        private byte m_numberOfPipes;
        public byte NumberOfPipes
        {
            get { return m_numberOfPipes; }
            set { m_numberOfPipes = value; }
        }

        private byte reserved1;

        private byte reserved2;
    }

    /// <summary>
    /// Describes one pipe; as above, the three reserved bytes have no accessors.
    /// </summary>
    public struct UsbIOPipeConfigurationInfo
    {
        private Meltazo.IO.Usb.UsbIOPipeType m_pipeType;
        public Meltazo.IO.Usb.UsbIOPipeType PipeType
        {
            get { return m_pipeType; }
            set { m_pipeType = value; }
        }

        private uint m_maximumTransferSize;
        public uint MaximumTransferSize
        {
            get { return m_maximumTransferSize; }
            set { m_maximumTransferSize = value; }
        }

        private ushort m_maximumPacketSize;
        public ushort MaximumPacketSize
        {
            get { return m_maximumPacketSize; }
            set { m_maximumPacketSize = value; }
        }

        private byte m_endpointAddress;
        public byte EndpointAddress
        {
            get { return m_endpointAddress; }
            set { m_endpointAddress = value; }
        }

        private byte m_interval;
        public byte Interval
        {
            get { return m_interval; }
            set { m_interval = value; }
        }

        private byte m_interfaceNumber;
        public byte InterfaceNumber
        {
            get { return m_interfaceNumber; }
            set { m_interfaceNumber = value; }
        }

        private byte reserved1;

        private byte reserved2;

        private byte reserved3;
    }

    /// <summary>
    /// Read-only from managed code. It has no constructor and no setters for its arrays, so both
    /// arrays are filled only when the struct is marshaled in, and a default value holds null for
    /// each.
    /// </summary>
    public struct UsbIOConfigurationInfo
    {
        private uint m_numberOfInterfaces;
        public uint NumberOfInterfaces
        {
            get { return m_numberOfInterfaces; }
            set { m_numberOfInterfaces = value; }
        }

        private uint m_numberOfPipes;
        public uint NumberOfPipes
        {
            get { return m_numberOfPipes; }
            set { m_numberOfPipes = value; }
        }


        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst=32)]
        private Meltazo.IO.Usb.UsbIOInterfaceConfigurationInfo[] m_interfaceInfo;


        [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst=32)]
        private Meltazo.IO.Usb.UsbIOPipeConfigurationInfo[] m_pipeInfo;

        
        /// <summary>
        /// A C# type cannot declare two indexers that both take a single int, so interface entries
        /// are read through this method while the indexer serves pipes.
        /// </summary>
        public Meltazo.IO.Usb.UsbIOInterfaceConfigurationInfo get_InterfaceInfo(int index)
        {
            return m_interfaceInfo[index];
        }

        /// <summary>
        /// Getter only, so callers can read pipe entries but cannot replace them through the
        /// struct.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("PipeInfo")]
        public Meltazo.IO.Usb.UsbIOPipeConfigurationInfo this[int index]
        {
            get
            {
                return m_pipeInfo[index];
            }
        }
    }

    /// <summary>
    /// A class or vendor request with value equality: two requests are equal only when all seven
    /// fields match.
    /// </summary>
    public struct UsbIOClassOrVendorRequest
    {
        private uint m_flags;
        public uint Flags
        {
            get { return m_flags; }
            set { m_flags = value; }
        }

        private Meltazo.IO.Usb.UsbIORequestType m_type;
        public Meltazo.IO.Usb.UsbIORequestType Type
        {
            get { return m_type; }
            set { m_type = value; }
        }

        private Meltazo.IO.Usb.UsbIORequestRecipient m_recipient;
        public Meltazo.IO.Usb.UsbIORequestRecipient Recipient
        {
            get { return m_recipient; }
            set { m_recipient = value; }
        }

        private byte m_requestTypeReservedBits;
        public byte RequestTypeReservedBits
        {
            get { return m_requestTypeReservedBits; }
            set { m_requestTypeReservedBits = value; }
        }

        private byte m_request;
        public byte Request
        {
            get { return m_request; }
            set { m_request = value; }
        }

        private ushort m_value;
        public ushort Value
        {
            get { return m_value; }
            set { m_value = value; }
        }

        private ushort m_index;
        public ushort Index
        {
            get { return m_index; }
            set { m_index = value; }
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Equals(object other)
        {
            // A null argument, or a boxed reference that is null, is never equal to a struct
            // value.
            if (other == null)
            {
                return false;
            }

            // Any other boxed type, such as a UsbIODescriptorRequest, returns false here, before
            // the unboxing cast below could throw InvalidCastException.
            if (!this.GetType().Equals(other.GetType()))
            {
                return false;
            }

            return this.Equals((UsbIOClassOrVendorRequest)other);
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public bool Equals(UsbIOClassOrVendorRequest other)
        {
            // Compares field by field with short-circuiting; this is the single comparison that
            // both operators and the object overload rely on.
            return (((((((this.m_flags == other.m_flags) && (this.m_type == other.m_type)) && (this.m_recipient == other.m_recipient)) && (this.m_requestTypeReservedBits == other.m_requestTypeReservedBits)) && (this.m_request == other.m_request)) && (this.m_value == other.m_value)) && (this.m_index == other.m_index));
        }

        public override int GetHashCode()
        {
            // XORs every field so that equal requests always hash alike. Worked example: with
            // Request 1 and reserved bits 3, (byte)(1^3) gives 2; with Index 4 and Value 0 that
            // becomes 2^4^0 = 6; with recipient, type and flags all 0, the hash is 6. The uint
            // flags cast to int wraps in the default unchecked context rather than throwing.
            return (byte)(this.m_request ^ this.m_requestTypeReservedBits) ^ this.m_index ^ this.m_value ^ (int)this.m_recipient ^ (int)this.m_type ^ (int)this.m_flags;
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public static bool operator ==(UsbIOClassOrVendorRequest lhs, UsbIOClassOrVendorRequest rhs)
        {
            // Both operators call the typed Equals overload, so comparing with == or != involves
            // no boxing.
            return lhs.Equals(rhs);
        }

        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
        public static bool operator !=(UsbIOClassOrVendorRequest lhs, UsbIOClassOrVendorRequest rhs)
        {
            return !lhs.Equals(rhs);
        }

    }
}
