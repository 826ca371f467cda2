/*
 * Holds the region name strings as static read-only fields. Because they are readonly rather than
 * const, callers read each value at run time instead of having it copied in when they compile.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Constants for Prism region names.
    /// </summary>
    public sealed class RegionNames
    {
        public static readonly String MainRegion = "MainRegion";
        public static readonly String StatusRegion = "StatusRegion";
        public static readonly String DroRegion = "DroRegion";
        public static readonly String LandingScreenModeRegion = "LandingScreenModeRegion";
        public static readonly String HamburgerButtonRegion = "HamburgerButtonRegion";
        public static readonly String LandingScreenHamburgerButtonRegion = "LandingScreenHamburgerButtonRegion";
        public static readonly String DataCaptureRegion = "DataCaptureRegion";
        public static readonly String DataCaptureButtonsRegion = "DataCaptureButtonsRegion";
        /// <summary>
        /// The string "TestDefinitionRegion" differs from this field's name, and any registration
        /// or lookup uses the string.
        /// </summary>
        public static readonly String TestDefinitionContentRegion = "TestDefinitionRegion";
        public static readonly String TestFlowRegion = "TestFlowRegion";
        public static readonly String TestFlowContentRegion = "TestFlowContentRegion";
        public static readonly String AlignLaserRegion = "AlignLaserRegion";
        public static readonly String ModifySettingsOtherRegion = "ModifySettingsOtherRegion";
        public static readonly String TamhiniRegion = "TamhiniRegion";

        /// <summary>
        /// The private constructor prevents instances, so the fields are reached only through the
        /// type.
        /// </summary>
        private RegionNames() { }
    }
}
