/*
 * Identifies a standard by organization, number and year, with value equality over all three
 * fields and a text form of organization, space, number, comma, year. A TypeConverter parses that
 * text into a record and turns a record back into its text, so the type can be edited as a string
 * in controls.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Text;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    /// <summary>
    /// Identifies the standard used to gather the calibration result.
    /// </summary>
    [TypeConverterAttribute( typeof( StandardRecordTypeConverter ) )]
    public class StandardRecord : ICloneable
    {
        #region Fields

        private string m_number;
        private string m_organization;

        private string m_year;
        #endregion

        #region Construction and Destruction

        public StandardRecord( string organization, string number, string year ) {
            // Only the organization is required: null, empty or whitespace-only text throws, while
            // number and year may be null or empty.
            if ( string.IsNullOrWhiteSpace( organization ) ) {
                throw new ArgumentNullException( "organization" );
            }

            m_organization = organization;
            m_number = number;
            m_year = year;
        }
        #endregion

        #region Properties

        public string Number {
            get {
                return m_number;
            }
        }

        public string Organization {
            get {
                return m_organization;
            }
        }

        public string Year {
            get {
                return m_year;
            }
        }

        #endregion

        #region Methods

        public object Clone() {
            return MemberwiseClone();
        }

        public override bool Equals( object obj ) {
            StandardRecord record = obj as StandardRecord;
            if ( record == null ) {
                return false;
            }

            // String == compares ordinally and case-sensitively, so two records that differ only
            // in letter case are not equal.
            return Number == record.Number && Organization == record.Organization && Year == record.Year;
        }

        public override int GetHashCode() {
            // XORs the hashes of the non-null fields over the same three fields Equals uses, so
            // equal records share a hash.
            int hashCode = Number != null ? Number.GetHashCode() : 0;
            if ( Organization != null ) {
                hashCode ^= Organization.GetHashCode();
            }

            if ( Year != null ) {
                hashCode ^= Year.GetHashCode();
            }

            return hashCode;
        }

        public override string ToString() {
            // Number and year are appended only when they are non-empty. Organization ABC, number
            // 123 and year 2000 give ABC 123,2000, and with only a year the result is ABC,2000.
            var sb = new StringBuilder( Organization );
            if ( !string.IsNullOrEmpty( Number ) ) {
                sb.AppendFormat( " {0}", Number );
            }

            if ( !string.IsNullOrEmpty( Year ) ) {
                sb.AppendFormat( ",{0}", Year );
            }

            return sb.ToString();
        }

        #endregion
    }

    /// <summary>
    /// A TypeConverter for Standard record so it can be used in controls.
    /// </summary>
    public class StandardRecordTypeConverter : TypeConverter
    {
        public override bool CanConvertFrom( ITypeDescriptorContext context, Type sourceType ) {
            return sourceType == typeof( string ) || base.CanConvertFrom( context, sourceType );
        }

        public override bool CanConvertTo( ITypeDescriptorContext context, Type destinationType ) {
            return destinationType == typeof( StandardRecord ) || base.CanConvertTo( context, destinationType );
        }

        public override object ConvertFrom( ITypeDescriptorContext context, CultureInfo culture, object value ) {
            string s = value as string;
            if ( s == null ) {
                return base.ConvertFrom( context, culture, value );
            }

            // Surrounding spaces are dropped first, and text that is empty after trimming converts
            // to null rather than to a record.
            s = s.Trim();
            if ( s.Length == 0 ) {
                return null;
            }

            // The text after the first comma is the year; the rest splits on spaces, so a number
            // containing a space is split apart. "ABC 123,2000" gives ABC, 123 and 2000.
            int comma = s.IndexOf( ',' );
            string head = comma < 0 ? s : s.Substring( 0, comma );
            var columns = head.Split( new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries );
            string organization = columns.Length > 0 ? columns[0] : string.Empty;
            string number = string.Empty;
            string year = comma < 0 ? string.Empty : s.Substring( comma + 1 ).Trim();
            if ( columns.Length > 1 ) {
                number = columns[1];
            }
            // Without a comma, the third space-separated column is the year, so ABC 123 2000 gives
            // the same record as ABC 123,2000. Columns past the third are ignored.
            if ( columns.Length > 2 && comma < 0 ) {
                year = columns[2];
            }

            // Text with no organization before the comma, such as ,2000, makes the constructor
            // throw ArgumentNullException.
            return new StandardRecord( organization, number, year );
        }

        public override object ConvertTo( ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType ) {
            if ( destinationType == null ) {
                throw new ArgumentNullException( "destinationType" );
            }

            // Only a StandardRecord converted to string is handled here, and every other case
            // falls back to the base converter.
            if ( value is StandardRecord && destinationType == typeof( string ) ) {
                return ( (StandardRecord)value ).ToString();
            }

            return base.ConvertTo( context, culture, value, destinationType );
        }
    }
}
