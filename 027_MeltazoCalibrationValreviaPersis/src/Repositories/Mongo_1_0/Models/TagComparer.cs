namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Collections.Generic;
    using System.Linq;


    /// <summary>
    /// Compares two instances of <see cref="Tag" />. 
    /// </summary>
    public class TagComparer : IEqualityComparer<Tag> {
        /// <summary>
        /// Compares a sequence of tag instances for equality.
        /// </summary>
        /// <param name="x">
        /// Sequence one.
        /// </param>
        /// <param name="y">
        /// Sequence two.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the sequences are equal; otherwise <see langword="false" />.
        /// </returns>
        public static bool Equals(IEnumerable<Tag> x, IEnumerable<Tag> y) {
            if (x == null) {
                return y == null;
            }

            if (y == null) {
                return false;
            }

            // Counts must match and every tag in x must be found in y. Duplicates are not matched
            // one-to-one, so {A,A,B} equals {A,B,B}.
            if (x.Count() != y.Count()) {
                return false;
            }

            TagComparer comparer = new TagComparer();
            foreach (Tag tag in x) {
                if (!y.Contains(tag, comparer)) {
                    return false;
                }
            }

            return true;
        }

        #region IEqualityComparer<Tag> Members

        /// <summary>
        /// Determines whether the first <see cref="Tag" /> object is equal to the second.
        /// </summary>
        /// <param name="x">The first object to compare.</param>
        /// <param name="y">The second object to compare.</param>
        /// <returns>
        /// <see langword="true" /> if the objects are considered equal; otherwise, <see langword="false" />. If both
        /// <paramref name="x" /> and <paramref name="y" /> are <see langword="null" />, the method returns
        /// <see langword="true" />.
        /// </returns>
        public bool Equals(Tag x, Tag y) {
            if (x == null) {
                return y == null;
            }

            if (y == null) {
                return false;
            }

            // Names are compared ignoring case, but a user tag and a system tag with the same name
            // are still different.
            return String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase) == 0 && x.UserDefined == y.UserDefined;
        }

        /// <summary>
        /// Gets the hash code for the specified object.
        /// </summary>
        /// <param name="obj">The object to retreive the hascode for.</param>
        /// <returns>
        /// The hash code for the applicable object.
        /// </returns>
        public int GetHashCode(Tag obj) {
            if (obj == null) {
                return 0;
            }

            // The name hash also ignores case, matching Equals. A null Name hashes through
            // StringComparer, whose behaviour with null decides whether this throws.
            return StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Name) ^ obj.UserDefined.GetHashCode();
        }
        #endregion
   }
}
