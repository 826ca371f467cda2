/*
 * Holds two fixed help-page URIs as static read-only fields.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Constants for online help addresses.
    /// </summary>
    public sealed class OnlineHelpAddresses
    {
        public static readonly Uri LiveManual = new Uri("http://www.help.example/CARTO");
        public static readonly Uri Alternative = new Uri("http://www.help.example/calibration");

        /// <summary>
        /// The private constructor stops instances; the class only groups constants.
        /// </summary>
        private OnlineHelpAddresses()
        {
        }
    }
}
