/*
 * Defines document tags, plus a comparer that treats two tags as equal when their names match
 * ignoring case and their UserDefined flags match. Each tag keeps its documents in a list created
 * in the constructor and exposed without a setter.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class Tag : Identifiable
    {
        public Tag()
        {
            m_testDocuments = new List<TestDocument>();
            UserDefined = false;
        }

        public string Name { get; set; }
        public bool UserDefined { get; set; }

        public IList<TestDocument> TestDocuments { get { return m_testDocuments; } }

        /// <summary>
        /// Deleted is one instance shared by every caller and is still mutable, so changing its
        /// Name or its documents affects every use.
        /// </summary>
        [SuppressMessage( "Microsoft.Security" , "CA2104:DoNotDeclareReadOnlyMutableReferenceTypes" )]
        public static readonly Tag Deleted = new Tag {
            Name = "Deleted",
            UserDefined = false
        };

        private List<TestDocument> m_testDocuments;
    }

    public class TagComparer : IEqualityComparer<Tag>
    {
        public bool Equals( Tag x , Tag y )
        {
            if ( x == null ) return ( y == null );
            if ( y == null ) return false;

            return string.Compare( x.Name , y.Name , StringComparison.OrdinalIgnoreCase ) == 0 &&
                x.UserDefined == y.UserDefined;
        }

        public int GetHashCode( Tag obj )
        {
            if ( obj == null ) return 0;
            // Hashing with the same case-insensitive comparer keeps equal tags on equal hashes, so
            // Urgent and urgent with the same flag hash alike.
            int nameHash = obj.Name == null ? 0 : StringComparer.OrdinalIgnoreCase.GetHashCode( obj.Name );
            return nameHash ^ obj.UserDefined.GetHashCode();
        }

        public static bool Equals( IEnumerable<Tag> x , IEnumerable<Tag> y )
        {
            if ( x == null ) return ( y == null );

            if ( y == null ) return false;

            // Comparison ignores order: with equal counts, each tag in x must be found in y under
            // this comparer, so [alpha, beta] equals [BETA, Alpha] when the flags match.
            if ( x.Count() != y.Count() ) return false;

            TagComparer c = new TagComparer();
            foreach ( Tag t in x )
            {
                if ( !y.Contains( t , c ) )
                    return false;
            }

            return true;
        }
    }
}
