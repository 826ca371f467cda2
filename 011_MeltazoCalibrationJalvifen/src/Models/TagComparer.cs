/*
 * Compares tags by name, ignoring case with ordinal rules, together with their UserDefined flag.
 * The hash code is built on the same two values, so equal tags always hash alike and the comparer
 * works for sets and lookups.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TagComparer : IEqualityComparer<Tag>
    {
        public bool Equals( Tag x, Tag y )
        {
            // Two nulls are equal; a null and a non-null tag are not.
            if ( x == null )
            {
                return ( y == null );
            }

            if ( y == null )
            {
                return false;
            }

            return String.Compare( x.Name, y.Name, StringComparison.OrdinalIgnoreCase ) == 0 &&
                x.UserDefined == y.UserDefined;
        }

        public int GetHashCode( Tag obj )
        {
            if ( obj == null )
            {
                return 0;
            }

            // A null name hashes as 0, and the result is XORed with the flag's hash.
            return ( obj.Name == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode( obj.Name ) ) ^ obj.UserDefined.GetHashCode();
        }

        /// <summary>
        /// Compares two tag lists as unordered collections: both must have the same count, and
        /// every tag in x must appear somewhere in y. Duplicates are not matched one to one, so {a,
        /// a, b} and {a, b, b} compare equal.
        /// </summary>
        public static bool Equals( IEnumerable<Tag> x, IEnumerable<Tag> y )
        {
            if ( x == null )
            {
                return ( y == null );
            }

            if ( y == null )
            {
                return false;
            }

            if ( x.Count() != y.Count() )
            {
                return false;
            }

            var comparer = new TagComparer();

            foreach ( var tag in x )
            {
                if ( !y.Contains( tag, comparer ) )
                {
                    return false;
                }
            }

            return true;
        }
    }
}
