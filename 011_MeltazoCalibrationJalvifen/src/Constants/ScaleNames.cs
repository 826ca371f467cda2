/*
 * Holds database scale names as compile-time constants. These are copied into calling code, so a
 * changed value needs its callers rebuilt.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Scale names used in Database
    /// </summary>
    public sealed class ScaleNames
    {
        public const String Target = "Target";
        public const String TargetTime = "TargetTime";
        public const String Error = "Error";
        public const String LinearAlignment = "LinearAlignment";
        public const String AngularTarget = "AngularTarget";
        public const String AngularError = "AngularError";

        private ScaleNames() { }
    }
}
