/*
 * Converts primitive values to and from byte arrays with a fixed byte order. The readers take a
 * start index so that fields can be decoded in place from a larger buffer.
 */
namespace Meltazo.IO
{
    public interface IEndianMarshaler
    {
        #region Methods

        byte[] GetBytes(ushort value);

        byte[] GetBytes(short value);

        byte[] GetBytes(int value);

        byte[] GetBytes(uint value);

        byte[] GetBytes(long value);

        byte[] GetBytes(double value);

        ushort ToUInt16(byte[] value, int startIndex);

        uint ToUInt32(byte[] value, int startIndex);

        short ToInt16(byte[] value, int startIndex);

        int ToInt32(byte[] value, int startIndex);

        long ToInt64(byte[] value, int startIndex);

        double ToDouble(byte[] value, int startIndex);

        #endregion
    }
}
