using System;

#pragma warning disable SA1101


/// <summary>Helper methods for converting native structures.</summary>
internal class Utility
{
    /// <summary>Converts a native GUID structure to a <see cref="Guid" />.</summary>
    /// <param name="value">A pointer to the native GUID structure.</param>
    /// <returns>Returns the <see cref="Guid" /> holding the same value.</returns>
    public static unsafe Guid ConvertToGuid(_GUID* value)
    {
        // The 16 bytes are read in native order: bytes 0-3 form the first field, 4-5 and 6-7 the
        // next two, and 8-15 the last eight.
        byte* data = (byte*)value;
        Guid result = new Guid(*(uint*)data, *(ushort*)(data + 4), *(ushort*)(data + 6), data[8], data[9], data[10], data[11], data[12], data[13], data[14], data[15]);
        return result;
    }
}
