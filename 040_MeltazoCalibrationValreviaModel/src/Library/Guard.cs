/*
 * Argument checks that throw the standard exceptions when a parameter is missing or empty.
 */
using System;
using System.Globalization;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    // Helper class to validate input parameters. This class cannot be inherited.
    internal static class Guard
    {
        public static void ArgumentNotNull( object argumentValue, string argumentName ) {
            if ( argumentValue == null ) {
                throw new ArgumentNullException( argumentName );
            }
        }

        /// <summary>
        /// A null value throws ArgumentNullException through the first check, and a zero-length
        /// string throws ArgumentException. Whitespace-only text passes both checks.
        /// </summary>
        public static void ArgumentNotNullOrEmptyString( string argumentValue, string argumentName ) {
            ArgumentNotNull( argumentValue, argumentName );
            if ( argumentValue.Length == 0 ) {
                throw new ArgumentException( string.Format( CultureInfo.CurrentCulture, "The provided String argument {0} must not be empty.", new object[] { argumentName } ) );
            }
        }
    }
}
