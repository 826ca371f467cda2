using System;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    // Helper class to validate input parameters. This class cannot be inherited.
    internal static class Guard
    {
        /// <summary>
        /// Throws ArgumentNullException with the given name when the value is null.
        /// </summary>
        public static void ArgumentNotNull( object argumentValue, string argumentName ) {
            if ( argumentValue == null ) {
                throw new ArgumentNullException( argumentName );
            }
        }
    }
}
