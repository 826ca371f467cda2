using System;

#pragma warning disable SA1101


namespace Meltazo.Net.Bluetooth
{
    /// <summary>A helper class containing standard bluetooth guids.</summary>
    public static class BluetoothGuids
    {
        /// <summary>A GUID of the browse group or discoverable UUID tag type.</summary>
        public static Guid PublicBrowseGroupServiceClassGuid;

        /// <summary>A GUID which identifies data that is to be accessed using RFCOMM over the Bluetooth radio as a serial stream.</summary>
        public static Guid SerialPortServiceClassGuid;

        static BluetoothGuids()
        {
            // Both GUIDs share every field except the first, so another service class GUID of this
            // form changes only that value.
            PublicBrowseGroupServiceClassGuid = new Guid(unchecked((int)0x00001002), unchecked((short)0x0000), unchecked((short)0x1000), 0x80, 0x00, 0x00, 0x80, 0x5F, 0x9B, 0x34, 0xFB);
            SerialPortServiceClassGuid = new Guid(unchecked((int)0x00001101), unchecked((short)0x0000), unchecked((short)0x1000), 0x80, 0x00, 0x00, 0x80, 0x5F, 0x9B, 0x34, 0xFB);

        }
    }
}
