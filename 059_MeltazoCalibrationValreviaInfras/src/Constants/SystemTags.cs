namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    /// <summary>
    /// Contains constants for system names.
    /// </summary>
    public class SystemTags
    {
        /// <summary>
        /// Deleted tag.
        /// </summary>
        public const string Deleted = "[SYS]deleted";

        /// <summary>
        /// Deleted system tag.
        /// </summary>
        public const string DeletedTag = "deleted";

        public const string TestMethodTag = "TestMethod";

        public const string InCompleteTag = "Incomplete";
    }
}
