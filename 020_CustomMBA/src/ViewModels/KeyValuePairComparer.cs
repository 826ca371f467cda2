using System;
using System.Collections.Generic;

namespace CustomMBA.ViewModels
{
    /// <summary>
    /// Compares key/value pairs by ordinal content so Distinct can drop duplicate countries
    /// produced by several cultures sharing a region.
    /// </summary>
    public class KeyValuePairComparer : IEqualityComparer<KeyValuePair<string, string>>
    {
        public bool Equals(KeyValuePair<string, string> x, KeyValuePair<string, string> y)
        {
            // Two items are equal if their keys and values are equal.
            return x.Key.Equals(y.Key) && x.Value.Equals(y.Value);
        }

        public int GetHashCode(KeyValuePair<string, string> obj)
        {
            int keyHash = obj.Key == null ? 0 : obj.Key.GetHashCode();
            // A null value throws here; only the key is guarded.
            int valueHash = obj.Value.GetHashCode();
            // Compute the hash as XOR of key and values hash codes.
            return keyHash ^ valueHash;
        }
    }
}
