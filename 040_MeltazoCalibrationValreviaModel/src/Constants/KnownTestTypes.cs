namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The valid TestTypes. 
    /// </summary>
    public class KnownTestTypes
    {
        /// <summary>
        /// Base type for any test that uses a laser interferometer.
        /// </summary>
        public const string Laser = "Laser";

        /// <summary>
        /// Base type for any test that uses a ball bar.
        /// </summary>
        public const string Ballbar = "Ballbar";
    }
}
