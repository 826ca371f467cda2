/*
 * Static argument checks that throw the matching ArgumentException subtype, so callers can
 * validate a parameter in one line.
 */
using System;

namespace Meltazo.Calibration
{
    public static class Guard
    {
        public static void ArgumentNotNull(object argumentValue, string argumentName)
        {
            if (argumentValue == null)
            {
                throw new ArgumentNullException(argumentName);
            }
        }


        /// <summary>
        /// The exception always names "argumentValue", not the caller's parameter.
        /// </summary>
        public static void ArgumentNotNull(object argumentValue)
        {
            if (argumentValue == null)
            {
                throw new ArgumentNullException("argumentValue");
            }
        }

        /// <summary>
        /// Empty strings also throw ArgumentNullException rather than ArgumentException.
        /// </summary>
        public static void ArgumentNotNullOrEmpty(string argumentValue, string argumentName)
        {
            if (string.IsNullOrEmpty(argumentValue))
            {
                throw new ArgumentNullException(argumentName);
            }
        }

        public static void BufferArgumentInvalid<T>(T[] buffer, int offset, int count)
        {
            if (buffer == null)
            {
                throw new ArgumentNullException("buffer");
            }

            if (offset < 0)
            {
                throw new ArgumentOutOfRangeException("offset");
            }

            if (count < 0)
            {
                throw new ArgumentOutOfRangeException("count");
            }

            // Requires offset + count to fit in the buffer; for example, a length-10 buffer
            // accepts offset 4 with count 6 but rejects count 7.
            if (buffer.Length < offset + count)
            {
                throw new ArgumentOutOfRangeException("buffer");
            }

        }
    }
}
