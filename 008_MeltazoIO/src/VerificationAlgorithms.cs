using System;

namespace Meltazo.IO
{
    /// <summary>
    /// Provides integrity verification algorithms.
    /// </summary>
    [CLSCompliant(false)]
    public static class VerificationAlgorithms
    {
        /// <summary>
        /// Computes the fletcher16 checksum.
        /// </summary>
        /// <param name="data">
        /// The data to compute the checksum one.
        /// </param>
        /// <param name="offset">
        /// The index at which to begin computation.
        /// </param>
        /// <param name="count">
        /// The number of bytes that should be used to compute the checksum.
        /// </param>
        /// <returns>
        /// The lower two bytes are the high and low sum bytes of the checksum.
        /// </returns>
        public static UInt16 Fletcher16Algorithm(Byte[] data, Int32 offset, Int32 count)
        {
            if (data == null)
                throw new ArgumentNullException("data");

            if (offset < 0)
                throw new ArgumentOutOfRangeException("offset", Meltazo.IO.Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);

            // A zero count throws, so an empty range never reaches the loop.
            if (count <= 0)
                throw new ArgumentOutOfRangeException("count", Meltazo.IO.Properties.Resources.ArgumentOutOfRange_NeedStrictlyPosNum);

            // With very large offset and count this sum can overflow into a negative value and
            // pass the check.
            if (offset + count > data.Length)
                throw new ArgumentException(Meltazo.IO.Properties.Resources.Argument_InvalidOffLen);

            // check information from http://en.wikipedia.org/wiki/Fletcher's_checksum
            Int32 sum1 = 0xff;
            // Both sums start at 0xFF instead of zero, so an all-zero input does not give a zero
            // checksum.
            Int32 sum2 = 0xff;

            // the maximum number of bytes that can be processed before the sum
            // bytes must be reduced back to a maximum of 0xFF is 21
            while (count > 0)
            {
                // At 21 bytes of 0xFF each, sum2 stays below the Int32 limit before it is folded
                // back.
                Int32 blockLength = count > 21 ? 21 : count;

                for (Int32 i = 0; i < blockLength; i++)
                {
                    sum1 += data[offset];
                    sum2 += sum1;
                    ++offset;
                }

                // reduce the sums to a maximum of 0xFF by adding the high byte to the low byte 
                sum1 = (sum1 & 0xFF) + (sum1 >> 8);
                // One fold can leave a value just over 0xFF, for example 0x1FE becomes 0xFF + 0x01
                // = 0x100.
                sum2 = (sum2 & 0xFF) + (sum2 >> 8);
                count -= blockLength;
            }

            // reduce the sums down one last time
            sum1 = (sum1 & 0xFF) + (sum1 >> 8);
            // The second fold brings a value such as 0x100 back to 0x01, in the 0x01 to 0xFF
            // range.
            sum2 = (sum2 & 0xFF) + (sum2 >> 8);

            // sum2 goes in the high byte and sum1 in the low byte; with sum1 = 0x12 and sum2 =
            // 0x34 the result is 0x3412.
            return (UInt16)((sum1 & 0xFF) + ((sum2 & 0xFF) << 8));
        }
    }
}
