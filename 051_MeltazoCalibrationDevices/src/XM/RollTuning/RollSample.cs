using System.Runtime.InteropServices;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Represents a roll packet
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack=1)]
    public struct RollSample
    {
        /// <summary>
        /// Gets or sets the counter 1 value.
        /// </summary>
        public ushort I1 { get; set; }

        /// <summary>
        /// Gets or sets the counter 2 value.
        /// </summary>
        public ushort I2 { get; set; }

        /// <summary>
        /// Gets or sets the interferometer phase difference.
        /// </summary>
        public short RollDifference { get; set; }

        /// <summary>
        /// Determines whether the specified <see cref="RollSample" /> is equal to this instance.
        /// </summary>
        /// <param name="obj">The object to compare with the current object.</param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            // A boxed value of another type, or null, is never equal.
            if (!(obj is RollSample))
            {
                return false;
            }
            
            RollSample sample2 = (RollSample) obj;
            return this == sample2;
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table. </returns>
        public override int GetHashCode()
        {
            // XOR makes the hash symmetric in I1 and I2, so swapped values collide; equality is
            // still checked field by field.
            return I1.GetHashCode() ^ I2.GetHashCode() ^ RollDifference.GetHashCode();
        }

        /// <summary>
        /// Implements the == (equality) operator.
        /// </summary>
        /// <param name="sample1">The sample1.</param>
        /// <param name="sample2">The sample2.</param>
        /// <returns></returns>
        public static bool operator ==(RollSample sample1, RollSample sample2)
        {
            return sample1.I1 == sample2.I1 &&
                   sample1.I2 == sample2.I2 &&
                   sample1.RollDifference == sample2.RollDifference;
        }

        /// <summary>
        /// Implements the != (inequality) operator.
        /// </summary>
        /// <param name="sample1">The sample1.</param>
        /// <param name="sample2">The sample2.</param>
        /// <returns></returns>
        public static bool operator !=(RollSample sample1, RollSample sample2)
        {
            return !(sample1 == sample2);
        }
    }
}
