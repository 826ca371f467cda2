namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// Known machine types.
    /// </summary>
    public static class MachineTypes
    {
        /// <summary>
        /// Horizontal machining centre
        /// </summary>
        public const string HorizontalMachiningCentre = "HorizontalMachiningCentre";

        /// <summary>
        /// Horizontal turning lathe
        /// </summary>
        public const string HorizontalTurningLathe = "HorizontalTurningLathe";

        /// <summary>
        /// Vertical machining centre
        /// </summary>
        public const string VerticalMachiningCentre = "VerticalMachiningCentre";

        /// <summary>
        /// Vertical turning lathe
        /// </summary>
        public const string VerticalTurningLathe = "VerticalTurningLathe";
    }
}
